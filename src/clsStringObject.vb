' Draws a string centered in a circle of diameter side at offset (x, y), and returns a new bitmap
' that the caller owns.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class clsStringObject
    Private x As Integer
    Private y As Integer
    Private side As Integer

    Private objectString As String
    Private objectBackColor As Color = Color.Transparent
    Private stringColor As SolidBrush = New SolidBrush(Color.Black)


    Public Sub New(x As Integer, y As Integer, side As Integer, objectString As String)
        'コンストラクタ
        Me.x = x
        Me.y = y
        Me.side = side

        Me.objectString = objectString
    End Sub

    Public Function getStringObject() As Bitmap
        ' The bitmap is sized x+side by y+side so the circle fits exactly at its offset.
        Dim objectBitmap As Bitmap = New Bitmap(x + side, y + side)
        Dim overlayGraphics As Graphics = Graphics.FromImage(objectBitmap)
        ' Both gradient stops share one color, so the fill is solid, and it is Transparent by
        ' default.
        Dim overlayGradBrush As New LinearGradientBrush(New Point(x, y), New Point(x + side, y + side), Me.objectBackColor, Me.objectBackColor)
        overlayGraphics.FillEllipse(overlayGradBrush, x, y, side, side)
        overlayGradBrush.Dispose()

        Dim fontName As String = "HG創英角ﾎﾟｯﾌﾟ体"

        Dim sf As StringFormat = New StringFormat()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        overlayGraphics.SmoothingMode = SmoothingMode.AntiAlias
        overlayGraphics.TextRenderingHint = TextRenderingHint.AntiAlias
        ' Font size is half the diameter, e.g. side 60 gives 30.
        Dim stringFont As Font = New Font(fontName, CInt(Me.side * 0.5), FontStyle.Bold)
        ' Text becomes full-width, and its vertical center is y+side/1.7, e.g. side 100 gives
        ' y+58.8, below the circle's center.
        overlayGraphics.DrawString(StrConv(Me.objectString, VbStrConv.Wide), stringFont, Me.stringColor, Me.x + Me.side / 2, Me.y + Me.side / 1.7, sf)
        stringFont.Dispose()
        sf.Dispose()

        overlayGraphics.Dispose()
        Return objectBitmap

    End Function
End Class
