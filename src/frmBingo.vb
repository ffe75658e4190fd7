''' <summary>
''' Runs a 75-number bingo draw. On load, every number recorded by the previous game's log is marked
''' as drawn. After that, each click or Space press draws a fresh number, passes it to log.writeLog,
''' and animates its ball from the initial spot to the centre and then to its board place. The board
''' is then repainted as one background bitmap. drawBoard reads objectParameter, drawnList,
''' historyList and randomNumber, so each draw updates those before calling it, and Resize replaces
''' objectParameter before redrawing.
''' </summary>
Public Class frmBingo
    ''' <summary>
    ''' Capacity of historyList, so the history row shows at most this many recent draws.
    ''' </summary>
    Private Const historyCount As Integer = 10

    Private objectParameter As clsObjectParameter
    Friend randomNumber As clsRandomNumber
    Private log As clsLog
    Friend historyList As clsNumberList
    '抽選済みの数値(盤面の色付け用)
    Private drawnList As New ArrayList

    Private Sub frmBingo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The 75 becomes randomNumber.maxNumber, which bounds the board loop, the draw guard and
        ' the "n / 75" text.
        randomNumber = New clsRandomNumber(75)
        log = New clsLog()
        historyList = New clsNumberList(historyCount)
        '前回の抽選履歴(Bingo.log)の数値を抽選済みにする
        For Each number As Integer In log.pBingoList
            ' Removing each logged number from the pool stops it being drawn again, and adding it
            ' to both lists makes the board show it as drawn.
            randomNumber.deleteNumber(number)
            drawnList.Add(number)
            historyList.add(number)
        Next
        ' Resize can fire before Load, when randomNumber is still Nothing and the handler returns
        ' early, so the first layout and board are built by this explicit call.
        frmBingo_Resize(sender, e)
    End Sub

    'ウィンドウの大きさに合わせてレイアウトを作り直す
    Private Sub frmBingo_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Guards against Resize events raised before Load has created the fields drawBoard depends
        ' on.
        If randomNumber Is Nothing Then Return
        Dim parameter As New clsObjectParameter(ClientSize.Height, ClientSize.Width)
        '最小化などでボールの辺が3未満になる時は描き直さない
        If parameter.historyObjectSize < 3 Then Return
        ' objectParameter is only replaced when the size is usable, so after a minimise the last
        ' good layout stays in place.
        objectParameter = parameter
        drawBoard()
    End Sub

    Private Sub picBingo_Click(sender As Object, e As EventArgs) Handles picBingo.Click
        drawNumber()
    End Sub

    Private Sub frmBingo_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Space Then drawNumber()
    End Sub

    '数値を抽選し、ボールを中央で大きくしてから盤面の位置へ移す
    Friend Sub drawNumber()
        '全数値を抽選済みならば何もしない
        If randomNumber.nowCounter = randomNumber.maxNumber Then Return
        Dim number As Integer = randomNumber.getRandomNumber()
        log.writeLog(number)
        With objectParameter
            ' Sets the positions for this number. Both animations read them: first initial to
            ' centre with fade-in, then centre to board place at full opacity.
            .calcObjectNumberStringParameter(number)
            animateBall(number, .initialPicturePosition, .initialPictureSize, .centerPicturePosition, .centerPictureSize, True)
            animateBall(number, .centerPicturePosition, .centerPictureSize, .fixedPicturePosition, .fixedPictureSize, False)
        End With
        ' The lists change only after both animations, and drawBoard then paints the ball at its
        ' place and clears the overlay.
        drawnList.Add(number)
        historyList.add(number)
        drawBoard()
    End Sub

    'ボールを移動・拡大縮小する(fadeIn の時は透明度も上げる)
    Private Sub animateBall(number As Integer, fromPosition As Point, fromSize As Integer, toPosition As Point, toSize As Integer, fadeIn As Boolean)
        Dim fps As New clsFPS
        ' alpha doubles as the frame index, and rate = alpha / maxAlpha runs from 0 to 1. For
        ' example, at alpha = maxAlpha / 2 the ball sits midway between the two points with the
        ' mean of the two sizes.
        For alpha As Integer = 0 To clsObjectParameter.maxAlpha
            fps.startFpsLimit(clsObjectParameter.maxAlpha)
            Dim rate As Single = alpha / clsObjectParameter.maxAlpha
            Dim ball As New clsNumberObject(fromPosition.X + (toPosition.X - fromPosition.X) * rate,
                                            fromPosition.Y + (toPosition.Y - fromPosition.Y) * rate,
                                            fromSize + (toSize - fromSize) * rate, number,
                                            If(fadeIn, alpha, clsObjectParameter.maxAlpha), True)
            ' The previous frame is disposed only after the PictureBox holds and has repainted the
            ' new one.
            Dim oldPicture As Image = picBingo.Image
            picBingo.Image = ball.getNumberPicture()
            picBingo.Refresh()
            If oldPicture IsNot Nothing Then oldPicture.Dispose()
            ' endFpsLimit may return a later alpha to skip frames when running behind. Next then
            ' adds one, so a return of maxAlpha - 1 still draws the final frame.
            alpha = fps.endFpsLimit(alpha)
        Next
    End Sub

    '盤面(文字, 全ボール, 最新の数値, 履歴, ゲーム情報)を描く
    Private Sub drawBoard()
        ' Each object picture is a full client-sized bitmap with the object already at its own
        ' position, hence the shared size.
        Dim board As New Bitmap(ClientSize.Width, ClientSize.Height)
        Dim maxAlpha As Integer = clsObjectParameter.maxAlpha
        Using g As Graphics = Graphics.FromImage(board)
            With objectParameter
                For Each bingoString As String In {"B", "I", "N", "G", "O"}
                    .calcObjectStringParameter(bingoString)
                    drawObject(g, New clsStringObject(.fixedPicturePosition.X, .fixedPicturePosition.Y, .fixedPictureSize, bingoString).getStringObject())
                Next
                For number As Integer = 1 To randomNumber.maxNumber
                    .calcObjectNumberStringParameter(number)
                    ' Membership in drawnList chooses between the coloured and the grey ball.
                    drawObject(g, New clsNumberObject(.fixedPicturePosition.X, .fixedPicturePosition.Y, .fixedPictureSize, number, maxAlpha, drawnList.Contains(number)).getNumberPicture())
                Next
                ' The big ball shows nowNumber and is drawn enabled only once at least one number
                ' has been drawn.
                drawObject(g, New clsNumberObject(.initialPicturePosition.X, .initialPicturePosition.Y, .initialPictureSize, randomNumber.nowNumber, maxAlpha, randomNumber.nowCounter > 0).getNumberPicture())
                For index As Integer = 0 To historyList.count() - 1
                    ' History balls sit side by side from historyStartPosition, each
                    ' historyObjectSize wide, with value(0) leftmost.
                    drawObject(g, New clsNumberObject(.historyStartPosition.X + index * .historyObjectSize, .historyStartPosition.Y, .historyObjectSize, historyList.value(index), maxAlpha, True).getNumberPicture())
                Next
                .calcObjectGameInfoStringParameter()
                ' The font size scales with minRatio so the text follows the window size.
                Using sf As New StringFormat(), infoFont As New Font("Plantagenet Cherokee", 20 * .minRatio, FontStyle.Bold)
                    sf.Alignment = StringAlignment.Center
                    g.DrawString(randomNumber.nowCounter & " / " & randomNumber.maxNumber, infoFont, Brushes.Black, .gameInformationStringObjectPosition, sf)
                End Using
            End With
        End Using
        Dim oldPicture As Image = picBingo.BackgroundImage
        picBingo.BackgroundImage = board
        If oldPicture IsNot Nothing Then oldPicture.Dispose()
        ' Clears the animation overlay so only the new background remains visible.
        If picBingo.Image IsNot Nothing Then picBingo.Image.Dispose()
        picBingo.Image = Nothing
    End Sub

    'オブジェクトのイメージ(自身の位置に描かれている)を重ねて破棄する
    Private Sub drawObject(g As Graphics, objectPicture As Bitmap)
        ' Drawn at the origin because the picture already holds the object at its own position. It
        ' is disposed here, so callers must pass a fresh bitmap.
        g.DrawImage(objectPicture, 0, 0)
        objectPicture.Dispose()
    End Sub
End Class
