' Supports a bingo draw screen. clsRandomNumber draws 1 to N without repeats, and clsLog reads
' earlier draws from Bingo.log and appends each new draw to a log stamped with the start time.
' clsNumberList keeps the latest few draws newest first, and clsNumberObject paints one ball as a
' bitmap. clsObjectParameter scales a layout designed for 930 × 511 to the current form, and
' clsFPS paces a frame-counted animation at 60 frames per second. The classes do not reference
' each other, so the caller passes values between them.
Imports System.IO

''' <summary>
''' Draws integers from 1 to number without repetition by removing each picked value from a pool;
''' counter always equals how many values have left the pool.
''' </summary>
Public Class clsRandomNumber

    Private randomizer As Random
    Private number As Integer
    Private counter As Integer
    Private numberList As ArrayList
    Private extractNumber As Integer

    Public Sub New(ByVal number As Integer)
        Me.number = number
        counter = 0
        extractNumber = 0

        createNumberList()
        randomizer = New Random()
    End Sub
    '数値リストの作成
    Private Sub createNumberList()
        numberList = New ArrayList
        ' For number 75 the pool holds 1 to 75; for 0 or less the loop does not run and the pool
        ' starts empty.
        For each_number As Integer = 1 To number
            numberList.Add(each_number)
        Next

    End Sub
    'ランダムな数値を取得する
    Public Function getRandomNumber() As Integer
        ' Random.Next(Count) yields 0 to Count - 1, so every remaining value is equally likely;
        ' the pool must not be empty, since with Count 0 the index is 0 and reading element 0
        ' throws.
        Dim index As Integer = randomizer.Next(numberList.Count)
        extractNumber = numberList(index)
        numberList.RemoveAt(index)
        ' Derived from the pool size rather than incremented: with number 75 and 70 values left,
        ' counter becomes 5.
        counter = number - numberList.Count
        Return extractNumber
    End Function
    '数値リストから指定された数値を削除する
    Public Sub deleteNumber(ByVal number As Integer)
        ' Removes a value drawn earlier, given from outside; ArrayList.Remove does nothing when
        ' the value is absent, so counter stays the same while nowNumber still reports the value.
        numberList.Remove(number)
        extractNumber = number
        counter = Me.number - numberList.Count
    End Sub
    '全数値の取得
    Public ReadOnly Property maxNumber As Integer
        Get
            Return number
        End Get
    End Property
    '抽選した数値の個数を取得する
    Public ReadOnly Property nowCounter As Integer
        Get
            Return counter
        End Get
    End Property
    '抽選した数値を取得する
    Public ReadOnly Property nowNumber As Integer
        Get
            Return extractNumber
        End Get
    End Property

End Class

''' <summary>
''' Paces a counted animation at 60 frames per second against elapsed ticks, sleeping when ahead and
''' skipping frames when behind; call startFpsLimit and then endFpsLimit once per frame.
''' </summary>
Public Class clsFPS
    Private Const FPS As Integer = 60
    ''' <summary>
    ''' lastTime is set only on the first start and never reset, so progress is milliseconds since
    ''' that first call, and frame counts frames over the same span.
    ''' </summary>
    Private nowTime, lastTime, progress, ideal, frame, maxFrame As Integer

    Public Sub New()
    End Sub
    'FPS制御の開始
    Public Sub startFpsLimit(ByVal maxFrame As Integer)
        Me.maxFrame = maxFrame
        nowTime = Environment.TickCount
        If lastTime = 0 Then lastTime = nowTime
        progress = nowTime - lastTime
        ' Target time of the current frame: frame 3 gives 3 × 16.67 = 50 ms.
        ideal = CInt(frame * CSng(1000 / FPS))
    End Sub

    Public Function endFpsLimit(ByVal alphaAmount As Integer) As Integer

        ' Reaching maxFrame returns at once, without sleeping or advancing frame.
        If alphaAmount = maxFrame Then
            Return alphaAmount
        End If

        Dim nextFrame As Integer = frame

        ' Ahead of schedule: sleep off the gap so the frame is not shown early; frame then
        ' advances by one.
        If ideal > progress Then
            System.Threading.Thread.Sleep(ideal - progress)
        End If
        If ideal < progress Then
            ' Behind schedule: jump by the missed frames, using a 17 ms frame from CInt(16.67).
            ' With ideal 50, progress 90 and alphaAmount 10, 40 / 17 rounds up to 3, giving 13.
            nextFrame = alphaAmount + Math.Ceiling((progress - ideal) / CInt(1000 / FPS))
            If nextFrame >= maxFrame Then
                ' Capped one below maxFrame, so a skip alone never reaches or passes maxFrame.
                nextFrame = maxFrame - 1
            End If
            alphaAmount = nextFrame
        End If

        ' The next ideal time is computed from frame, so after a skip the schedule moves on to the
        ' skipped-to frame.
        frame = nextFrame + 1

        Return alphaAmount
    End Function

End Class
''' <summary>
''' Loads earlier draws from Bingo.log beside the executable and appends this run's draws to a
''' separate file; both files use Shift_JIS.
''' </summary>
Public Class clsLog
    Private fileName, extension, logFileName As String
    Private bingoList As ArrayList

    Public Sub New()
        fileName = "Bingo"
        extension = ".log"
        bingoList = New ArrayList
        ' One log per instance, named from the construction time to the second, so two instances
        ' created in the same second share a file.
        logFileName = fileName & "_" & Date.Now.ToString("yyyyMMddHHmmss") & extension
        Dim filePath As String = My.Application.Info.DirectoryPath & "\" & fileName & extension

        If File.Exists(filePath) Then
            Using sr As New StreamReader(filePath, System.Text.Encoding.GetEncoding("Shift_JIS"))
                Dim line As String = sr.ReadLine()
                Do While line IsNot Nothing
                    ' Each line must be an integer; CInt throws on any other text, a blank line
                    ' included.
                    bingoList.Add(CInt(line))
                    line = sr.ReadLine()
                Loop
            End Using
        End If
    End Sub
    Public Sub writeLog(ByVal Number As Integer)
        ' Append mode creates the file on the first write and adds to it afterwards; opening and
        ' closing per number puts each draw on disk right away.
        Using sw As New StreamWriter(My.Application.Info.DirectoryPath & "\" & logFileName, True, System.Text.Encoding.GetEncoding("shift_jis"))
            sw.Write(Number & System.Environment.NewLine)
            sw.Close()
        End Using
    End Sub
    '過去の抽選履歴を取得するリスト
    Public ReadOnly Property pBingoList As ArrayList
        Get
            ' Returns the list object itself, so changes made by the caller affect it.
            Return bingoList
        End Get
    End Property
End Class

'数値を保存するリスト
Public Class clsNumberList
    ''' <summary>
    ''' Newest value sits at index 0, and the list never holds more than maxValue items.
    ''' </summary>
    Private list As ArrayList
    Private maxValue As Integer
    Public Sub New(ByVal maxValue As Integer)
        list = New ArrayList
        Me.maxValue = maxValue
    End Sub
    '先頭に数値を追加,リストが最大の場合は末尾を削除
    Public Sub add(ByVal value As Integer)
        If list.Count < maxValue Then
            list.Insert(0, value)
            Return
        Else
            ' When full, the oldest (last) item is dropped before inserting: with maxValue 3,
            ' [3,2,1] plus 4 gives [4,3,2]. A maxValue of 0 or less makes RemoveAt throw.
            list.RemoveAt(maxValue - 1)
            list.Insert(0, value)
        End If
    End Sub
    'リストに存在する要素の数を取得する
    Public Function count() As Integer
        Return list.Count
    End Function
    '先頭から数えて指定された数の要素を取得する
    Public Function value(ByVal index As Integer) As Integer
        ' Index 0 is the most recent value; index must be below count().
        Return list(index)
    End Function
End Class
''' <summary>
''' Paints one bingo ball: a diagonal gradient disc with its column letter above the number, faded
''' by an alpha of 0 to 100; disabled balls are gray with no letter.
''' </summary>
Public Class clsNumberObject

    Private x, y, side As Integer
    Private bingoString As String
    Private numberString As String
    Private thinColor As Color
    Private objectColor As Color
    ''' <summary>
    ''' Percentage from 0 to 100, scaled by 2.55 to the 0 to 255 range when painting.
    ''' </summary>
    Private alpha As Integer
    Private _enabled As Boolean
    Private stringColor As SolidBrush
    
    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal side As Integer, ByVal number As Integer, ByVal alpha As Integer, ByVal enabled As Boolean)

        Me.x = x
        Me.y = y
        Me.side = side
        ' Stored as text for drawing; setBingoString reads it back as an integer.
        Me.numberString = number
        Me.alpha = alpha
        _enabled = enabled
        ' Order matters: the color depends on the letter, and the letter depends on _enabled.
        setBingoString()
        setObjectColor()
        setStringColor()

    End Sub
    'オブジェクトのイメージを取得する
    Public Function getNumberPicture() As Bitmap

        ' The bitmap reaches from the origin to the ball's far corner, so the ball sits at (x, y)
        ' inside its own image and the area above and to the left stays transparent.
        Dim returnPicture As Bitmap = New Bitmap(x + side, y + side)
        Dim g As Graphics = Graphics.FromImage(returnPicture)

        '円グラデーションブラシの作成
        Dim gradationBrush As New _
             Drawing2D.LinearGradientBrush(New Point(x, y), _
                     New Point(x + side, y + side), _
                     Color.FromArgb(alpha * 2.55, thinColor), _
                     Color.FromArgb(alpha * 2.55, objectColor))
        ' Both gradient ends take alpha × 2.55 here, replacing the alpha stored in the colors; the
        ' fill runs from the light color at top left to the full color at bottom right.
        g.FillEllipse(gradationBrush, x, y, side, side)
        gradationBrush.Dispose()

        '描画する文字列,フォント,書式を指定する
        Dim fontName As String = "Plantagenet Cherokee"
        Dim sf As New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        '文字列を描画する
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' Sizes follow the ball: with side 100 the letter is 20 pt centered 18 px from the top,
        ' and the number is 50 pt centered at about 59 px.
        Dim bingoFont As New Font(fontName, CInt(side * 0.2), FontStyle.Bold)
        Dim numberFont As New Font(fontName, CInt(side * 0.5), FontStyle.Bold)
        g.DrawString(Me.bingoString, bingoFont, Me.stringColor, x + side / 2, y + side / 5.5, sf)
        g.DrawString(Me.numberString, numberFont, Me.stringColor, x + side / 2, y + side / 1.7, sf)
        bingoFont.Dispose()
        numberFont.Dispose()
        sf.Dispose()

        g.Dispose()

        Return returnPicture
    End Function
    
    '抽選されたボールから対象の文字列を取得する
    Private Sub setBingoString()

        ' Disabled balls show a blank letter whatever their number.
        If Not _enabled Then
            Me.bingoString = " "
            Return
        End If

        Dim number As Integer = numberString
        If number >= 1 AndAlso number <= 15 Then       '[B1-B15]
            Me.bingoString = "B"
        ElseIf number >= 16 AndAlso number <= 30 Then  '[I16-I30]
            Me.bingoString = "I"
        ElseIf number >= 31 AndAlso number <= 45 Then  '[N31-N45]
            Me.bingoString = "N"
        ElseIf number >= 46 AndAlso number <= 60 Then  '[G46-G60]
            Me.bingoString = "G"
        ElseIf number >= 61 AndAlso number <= 75 Then  '[O61-O75]
            Me.bingoString = "O"
        Else
            ' Outside 1 to 75 the letter is blank, and setObjectColor then falls through to black.
            Me.bingoString = " "
        End If

    End Sub
    'オブジェクトの色の設定
    Private Sub setObjectColor()
        If Not _enabled Then

            ' The alpha set here is dropped, since getThinColor returns an opaque color and
            ' getNumberPicture reapplies alpha to both colors.
            objectColor = Color.FromArgb(alpha, Color.FromArgb(&HE0, &HDA, &HE4))
            thinColor = getThinColor(objectColor)
            Return

        End If

        Select Case bingoString
            Case "B"
                objectColor = Color.FromArgb(alpha, &HFF, &H0, &H99)
            Case "I"
                objectColor = Color.FromArgb(alpha, &HFF, &H33, &H19)
            Case "N"
                objectColor = Color.FromArgb(alpha, &HFF, &H99, &H0)
            Case "G"
                objectColor = Color.FromArgb(alpha, &H66, &HCC, &H0)
            Case "O"
                objectColor = Color.FromArgb(alpha, &H0, &HCC, &HFF)
            Case Else
                objectColor = Color.FromArgb(alpha, Color.Black)
        End Select
        thinColor = getThinColor(objectColor)
    End Sub
    '数値の色の設定
    Private Sub setStringColor()
        Dim sColor As Color
        If _enabled Then
            sColor = Color.Black
        Else
            sColor = Color.DimGray
        End If
        ' Text fades with the ball; alpha 100 gives full opacity, 255.
        Me.stringColor = New SolidBrush(Color.FromArgb(alpha * 2.55, sColor))
    End Sub
    '上記の各オブジェクトより明るい色の取得
    Private Function getThinColor(ByVal fromColor As Color) As Color
        ' Lightens by adding 150 to each channel, capped at 255, and drops alpha: G's 102, 204, 0
        ' becomes 252, 255, 150.
        Dim colorArgb As Integer = fromColor.ToArgb()
        Dim red As Integer = (colorArgb And &HFF0000) >> 16
        Dim green As Integer = (colorArgb And &HFF00) >> 8
        Dim blue As Integer = (colorArgb And &HFF)
        Dim brightenAmount As Integer = 150

        red = If((red + brightenAmount) > 255, 255, (red + brightenAmount))
        green = If((green + brightenAmount) > 255, 255, (green + brightenAmount))
        blue = If((blue + brightenAmount) > 255, 255, (blue + brightenAmount))

        Return Color.FromArgb(red, green, blue)
    End Function

End Class
''' <summary>
''' Holds layout positions and sizes designed for a 930 × 511 form, scaled uniformly to the current
''' size; each calc method resets the layout with init and then moves fixedPicturePosition to one
''' slot.
''' </summary>
Public Class clsObjectParameter
    Private formNewHeight As Integer
    Private formNewWidth As Integer
    Public Const formOldHeight As Integer = 511
    Public Const formOldWidth As Integer = 930
    Private xRatio As Single
    Private yRatio As Single
    Public minRatio As Single

    Public Const maxAlpha As Integer = 100

    '初期値ボールについてのパラメータ
    Public initialPictureSize As Integer
    Public initialPicturePosition As Point
    '中央のボールについてのパラメータ
    Public centerPictureSize As Integer
    Public centerPicturePosition As Point
    'その他のボールについてのパラメータ
    Public fixedPictureSize As Integer
    Public fixedPicturePosition As Point
    Public distanceInitialToCenter As Integer
    Public distanceCenterToFixed As Integer
    '歴史のボールについてのパラメータ 
    Public historyObjectSize As Integer
    Public historyStartPosition As Point

    'ゲームの情報を表示する文字列
    Public gameInformationStringObjectPosition As Point

    'ポジション間隔
    Dim interval As Integer

    Const columnCount As Integer = 15

    Public Sub New(ByVal height As Integer, ByVal width As Integer)
        Me.formNewHeight = height
        Me.formNewWidth = width

        xRatio = formNewWidth / formOldWidth
        yRatio = formNewHeight / formOldHeight

        ' The constructor takes height first. Using the smaller ratio keeps proportions and fits
        ' both axes: 1860 × 1022 gives 2, while 930 × 1022 gives 1 because the width did not grow.
        minRatio = Math.Min(xRatio, yRatio)
        init()
    End Sub
    Private Sub init()
        '初期値のボール
        initialPictureSize = 150 * minRatio
        initialPicturePosition = New Point(60 * minRatio, 310 * minRatio)
        '中央のボール
        centerPictureSize = 470 * minRatio
        centerPicturePosition = New Point(230.0 * minRatio, 20 * minRatio)
        ' Straight-line distance stored as an integer; at minRatio 1 it is sqrt(170² + 290²) ≈
        ' 336.
        distanceInitialToCenter = Math.Sqrt((centerPicturePosition.X - initialPicturePosition.X) ^ 2 + (centerPicturePosition.Y - initialPicturePosition.Y) ^ 2)
        'その他のボール
        fixedPictureSize = 50 * minRatio
        fixedPicturePosition = New Point(20 * minRatio, 20 * minRatio)
        ' At minRatio 1, fixed (20, 20) to center (230, 20) gives 210.
        distanceCenterToFixed = Math.Sqrt((fixedPicturePosition.X - centerPicturePosition.X) ^ 2 + (fixedPicturePosition.Y - centerPicturePosition.Y) ^ 2)

        'ナンバーオブジェクトの間隔
        interval = 55 * minRatio

        '歴史のボール
        historyObjectSize = 35 * minRatio
        historyStartPosition = New Point(250 * minRatio, 310 * minRatio)

    End Sub
    'ゲームの情報を表示する文字列のパラメータを計算する
    Public Sub calcObjectGameInfoStringParameter()
        ' init runs first so positions from an earlier calc call do not carry over.
        init()
        gameInformationStringObjectPosition = initialPicturePosition
        ' Places the text below the initial ball, centered on it; at minRatio 1 the point is (135,
        ' 470).
        gameInformationStringObjectPosition.Offset(initialPictureSize / 2, initialPictureSize + 10 * minRatio)
    End Sub

    '指定された数値のボールのパラメータを計算する
    Public Sub calcObjectNumberStringParameter(ByVal number As Integer)

        init()
        ' Grid of 15 columns with one row per letter; numbers start one interval right of the
        ' base, leaving the base column for the letter balls placed by calcObjectStringParameter.
        Dim px As Integer = number Mod columnCount
        Dim py As Integer = number \ columnCount

        ' Multiples of 15 give px 0, so they go to column 15 of the previous row. At ratio 1, 15
        ' lands at X 20 + 825, Y 20, while 16 lands at (75, 75).
        fixedPicturePosition.X += IIf(px = 0, interval * columnCount, px * interval)
        fixedPicturePosition.Y += IIf(px = 0, (py - 1) * interval, py * interval)

        distanceCenterToFixed = Math.Sqrt((fixedPicturePosition.X - centerPicturePosition.X) ^ 2 + (fixedPicturePosition.Y - centerPicturePosition.Y) ^ 2)

    End Sub

    '対象の文字列を指定しパラメータを計算する
    Public Sub calcObjectStringParameter(ByVal objectString As String)
        init()
        ' Rows run B, I, N, G, O from top to bottom at the base X; any other string leaves the
        ' base position.
        Select Case objectString
            Case "B"
                fixedPicturePosition.Y += interval * 0
            Case "I"
                fixedPicturePosition.Y += interval * 1
            Case "N"
                fixedPicturePosition.Y += interval * 2
            Case "G"
                fixedPicturePosition.Y += interval * 3
            Case "O"
                fixedPicturePosition.Y += interval * 4
        End Select
        distanceCenterToFixed = Math.Sqrt((fixedPicturePosition.X - centerPicturePosition.X) ^ 2 + (fixedPicturePosition.Y - centerPicturePosition.Y) ^ 2)
    End Sub

End Class
