<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBingo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picBingo = New System.Windows.Forms.PictureBox()
        CType(Me.picBingo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBingo
        '
        Me.picBingo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBingo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picBingo.Location = New System.Drawing.Point(0, 0)
        Me.picBingo.Name = "picBingo"
        Me.picBingo.Size = New System.Drawing.Size(930, 511)
        Me.picBingo.TabIndex = 0
        Me.picBingo.TabStop = False
        '
        'frmBingo
        '
        Me.ClientSize = New System.Drawing.Size(930, 511)
        Me.Controls.Add(Me.picBingo)
        Me.Name = "frmBingo"
        Me.Text = "BingoMachine"
        CType(Me.picBingo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picBingo As System.Windows.Forms.PictureBox
End Class
