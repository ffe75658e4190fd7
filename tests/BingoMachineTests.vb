''' <summary>
''' Tests the form against Bingo log files in the assembly folder. newGame deletes them and can seed
''' Bingo.log with an earlier game's draws. logLines reads back the lines of every Bingo_*.log file.
''' assertBall compares one board pixel with a freshly rendered ball of the expected state. Each
''' form test shows a form, drives draws or resizes, and checks counters, history, log lines and
''' ball colours, while drawRuleTests exercises the colour, layout, history and frame-rate helpers
''' directly.
''' </summary>
Public Class frmBingoTests
    Private ReadOnly logDirectory As String = Path.GetDirectoryName(GetType(frmBingo).Assembly.Location)

    Private Function logLines() As String()
        Return Directory.GetFiles(logDirectory, "Bingo_*.log").SelectMany(Function(f) File.ReadAllLines(f)).ToArray()
    End Function

    Private Sub newGame(ParamArray bingoLog As Integer())
        ' "Bingo*.log" matches both Bingo.log and the Bingo_*.log files, so no earlier run's draws
        ' carry over.
        For Each f In Directory.GetFiles(logDirectory, "Bingo*.log") : File.Delete(f) : Next
        ' With no arguments no Bingo.log is written, so the form starts with nothing drawn.
        If bingoLog.Length > 0 Then File.WriteAllLines(Path.Combine(logDirectory, "Bingo.log"), bingoLog.Select(Function(n) n.ToString()))
    End Sub

    '盤面のボールの一点が、clsNumberObject がその場所に描く色と同じであること
    Private Sub assertBall(frm As frmBingo, number As Integer, enabled As Boolean)
        Dim board As Bitmap = frm.picBingo.BackgroundImage
        ' The layout is rebuilt from the board bitmap's size, which equals the client size when
        ' drawBoard ran.
        Dim parameter As New clsObjectParameter(board.Height, board.Width)
        parameter.calcObjectNumberStringParameter(number)
        Dim p As Point = parameter.fixedPicturePosition
        Dim side As Integer = parameter.fixedPictureSize
        Using ball As Bitmap = New clsNumberObject(p.X, p.Y, side, number, clsObjectParameter.maxAlpha, enabled).getNumberPicture()
            ' Samples the point 20% across and 30% down the ball. Both bitmaps place the ball at
            ' the same coordinates, so one point indexes both.
            Assert.Equal(ball.GetPixel(p.X + side * 0.2, p.Y + side * 0.3), board.GetPixel(p.X + side * 0.2, p.Y + side * 0.3))
        End Using
    End Sub

    <Fact>
    Public Sub opensWithGreyBoard()
        newGame()
        Using frm As New frmBingo
            frm.Show()
            ' 930 x 511 is the starting client size, the same one boardPlaces uses.
            Assert.Equal(New Size(930, 511), frm.ClientSize)
            Assert.Equal(0, frm.randomNumber.nowCounter)
            Assert.Equal(75, frm.randomNumber.maxNumber)
            assertBall(frm, 1, False)
            assertBall(frm, 75, False)
        End Using
    End Sub

    <Fact>
    Public Sub drawLogsAndShowsNumber()
        newGame()
        Using frm As New frmBingo
            frm.Show()
            frm.drawNumber()
            Dim number As Integer = frm.randomNumber.nowNumber
            Assert.Equal({number.ToString()}, logLines())
            Assert.Equal(1, frm.randomNumber.nowCounter)
            Assert.Equal(number, frm.historyList.value(0))
            assertBall(frm, number, True)
        End Using
    End Sub

    <Fact>
    Public Sub resumesFromBingoLogAndStopsWhenAllDrawn()
        ' Seeds 1 to 75 without 37. That gives 74 drawn numbers, with 75, the last logged, as the
        ' newest history entry.
        newGame(Enumerable.Range(1, 75).Where(Function(n) n <> 37).ToArray())
        Using frm As New frmBingo
            frm.Show()
            Assert.Equal(74, frm.randomNumber.nowCounter)
            Assert.Equal(75, frm.historyList.value(0))
            assertBall(frm, 1, True)
            assertBall(frm, 37, False)
            frm.drawNumber()
            ' nowCounter already equals maxNumber here, so this second draw returns at once and
            ' logs nothing.
            frm.drawNumber()
            ' Only Bingo_*.log lines are read, so the seeded Bingo.log is excluded and just the
            ' new draw appears.
            Assert.Equal({"37"}, logLines())
            Assert.Equal(75, frm.randomNumber.nowCounter)
            assertBall(frm, 37, True)
        End Using
        ' Removes the full-game log so it cannot affect other tests.
        newGame()
    End Sub

    <Fact>
    Public Sub resizeScalesBoard()
        newGame()
        Using frm As New frmBingo
            frm.Show()
            ' Setting the size raises Resize, which rebuilds the layout and the board at the new
            ' width.
            frm.ClientSize = New Size(1860, 1022)
            Assert.Equal(1860, frm.picBingo.BackgroundImage.Width)
            assertBall(frm, 75, False)
            ' Runs Resize with an empty client area before the form is disposed.
            frm.ClientSize = New Size(0, 0)
        End Using
    End Sub
End Class

Public Class drawRuleTests
    '数値の範囲で文字と色が決まる: 15 は B(ピンク), 16 は I(赤), 抽選前は灰色
    <Fact>
    Public Sub colourByRange()
        Dim colourOf = Function(number As Integer, enabled As Boolean)
                           ' A 100-pixel ball at alpha 100, sampled at (20, 30), the same 20% /
                           ' 30% point assertBall uses.
                           Using ball As Bitmap = New clsNumberObject(0, 0, 100, number, 100, enabled).getNumberPicture()
                               Return ball.GetPixel(20, 30)
                           End Using
                       End Function
        Dim b As Color = colourOf(15, True), i As Color = colourOf(16, True), grey As Color = colourOf(15, False)
        Assert.True(b.B > b.G + 50, b.ToString())
        Assert.True(i.G > i.B + 10, i.ToString())
        Assert.True(Math.Abs(CInt(grey.R) - grey.B) < 10 AndAlso Math.Abs(CInt(grey.G) - grey.B) < 10, grey.ToString())
    End Sub

    <Fact>
    Public Sub boardPlaces()
        Dim parameter As New clsObjectParameter(511, 930)
        parameter.calcObjectNumberStringParameter(15)
        ' At 930 x 511, 15 lies at the right end of the top row and 16 starts the next row down at
        ' y 75.
        Assert.Equal(New Point(845, 20), parameter.fixedPicturePosition)
        parameter.calcObjectNumberStringParameter(16)
        Assert.Equal(New Point(75, 75), parameter.fixedPicturePosition)
        parameter.calcObjectStringParameter("O")
        Assert.Equal(New Point(20, 240), parameter.fixedPicturePosition)
    End Sub

    <Fact>
    Public Sub historyDropsOldest()
        Dim history As New clsNumberList(2)
        ' A capacity of 2 with three adds drops 1, leaving the newest value at index 0.
        history.add(1) : history.add(2) : history.add(3)
        Assert.Equal(2, history.count())
        Assert.Equal(3, history.value(0))
        Assert.Equal(2, history.value(1))
    End Sub

    <Fact>
    Public Sub fpsSkipsFramesWhenBehind()
        Dim fps As New clsFPS
        fps.startFpsLimit(100)
        ' Called right after start, so nothing is behind and the frame index comes back unchanged.
        Assert.Equal(0, fps.endFpsLimit(0))
        Threading.Thread.Sleep(200)
        fps.startFpsLimit(100)
        ' After sleeping 200 ms the limiter is behind and returns a frame index jumped ahead but
        ' short of the end.
        Assert.InRange(fps.endFpsLimit(1), 5, 98)
        '遅れていても最後のフレームは飛ばさない
        Threading.Thread.Sleep(200)
        fps.startFpsLimit(100)
        ' Returns 99 rather than 100, so the loop's own increment still lands on the final frame.
        Assert.Equal(99, fps.endFpsLimit(95))
        Assert.Equal(100, fps.endFpsLimit(100))
    End Sub
End Class
