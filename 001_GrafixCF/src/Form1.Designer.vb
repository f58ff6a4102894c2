Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnMove As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents btnWork As System.Windows.Forms.Button
    Friend WithEvents btnWrong As System.Windows.Forms.Button
    Friend WithEvents btnBMP As System.Windows.Forms.Button
    Friend WithEvents PBox As System.Windows.Forms.PictureBox
    Friend WithEvents btnDraw As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.PBox = New System.Windows.Forms.PictureBox
        Me.btnWork = New System.Windows.Forms.Button
        Me.btnWrong = New System.Windows.Forms.Button
        Me.btnBMP = New System.Windows.Forms.Button
        Me.btnDraw = New System.Windows.Forms.Button
        Me.btnMove = New System.Windows.Forms.Button
        '
        'PBox
        '
        Me.PBox.Location = New System.Drawing.Point(16, 48)
        Me.PBox.Size = New System.Drawing.Size(200, 200)
        '
        'btnWork
        '
        Me.btnWork.Location = New System.Drawing.Point(48, 8)
        Me.btnWork.Size = New System.Drawing.Size(32, 20)
        Me.btnWork.Text = "OK"
        '
        'btnWrong
        '
        Me.btnWrong.Location = New System.Drawing.Point(8, 8)
        Me.btnWrong.Size = New System.Drawing.Size(32, 20)
        Me.btnWrong.Text = "X"
        '
        'btnBMP
        '
        Me.btnBMP.Location = New System.Drawing.Point(88, 8)
        Me.btnBMP.Size = New System.Drawing.Size(40, 20)
        Me.btnBMP.Text = "BMP"
        '
        'btnDraw
        '
        Me.btnDraw.Location = New System.Drawing.Point(136, 8)
        Me.btnDraw.Size = New System.Drawing.Size(48, 20)
        Me.btnDraw.Text = "Draw"
        '
        'btnMove
        '
        Me.btnMove.Location = New System.Drawing.Point(192, 8)
        Me.btnMove.Size = New System.Drawing.Size(40, 20)
        Me.btnMove.Text = "Mov"
        '
        'Form1
        '
        Me.Controls.Add(Me.btnMove)
        Me.Controls.Add(Me.btnDraw)
        Me.Controls.Add(Me.btnBMP)
        Me.Controls.Add(Me.btnWrong)
        Me.Controls.Add(Me.btnWork)
        Me.Controls.Add(Me.PBox)
        Me.Menu = Me.MainMenu1
        Me.Text = "Form1"

    End Sub

End Class
