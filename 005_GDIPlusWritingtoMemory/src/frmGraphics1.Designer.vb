Partial Class frmGraphics1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents cmdCreateText As System.Windows.Forms.Button
    Friend WithEvents txtGraphicText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents picMyText As System.Windows.Forms.PictureBox
    Friend WithEvents txtY As System.Windows.Forms.TextBox
    Friend WithEvents txtX As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdShowText As System.Windows.Forms.Button
    Friend WithEvents cmdShowText2 As System.Windows.Forms.Button
    Friend WithEvents picMyText2 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdCreateText = New System.Windows.Forms.Button
        Me.txtGraphicText = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.picMyText = New System.Windows.Forms.PictureBox
        Me.cmdShowText = New System.Windows.Forms.Button
        Me.txtX = New System.Windows.Forms.TextBox
        Me.txtY = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdShowText2 = New System.Windows.Forms.Button
        Me.picMyText2 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'cmdCreateText
        '
        Me.cmdCreateText.Location = New System.Drawing.Point(504, 8)
        Me.cmdCreateText.Name = "cmdCreateText"
        Me.cmdCreateText.TabIndex = 0
        Me.cmdCreateText.Text = "Create Text"
        '
        'txtGraphicText
        '
        Me.txtGraphicText.Location = New System.Drawing.Point(272, 24)
        Me.txtGraphicText.Name = "txtGraphicText"
        Me.txtGraphicText.Size = New System.Drawing.Size(200, 20)
        Me.txtGraphicText.TabIndex = 1
        Me.txtGraphicText.Text = "My name is Sam"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(272, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Graphic Text"
        '
        'picMyText
        '
        Me.picMyText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMyText.Location = New System.Drawing.Point(24, 64)
        Me.picMyText.Name = "picMyText"
        Me.picMyText.Size = New System.Drawing.Size(368, 88)
        Me.picMyText.TabIndex = 3
        Me.picMyText.TabStop = False
        '
        'cmdShowText
        '
        Me.cmdShowText.Enabled = False
        Me.cmdShowText.Location = New System.Drawing.Point(504, 48)
        Me.cmdShowText.Name = "cmdShowText"
        Me.cmdShowText.Size = New System.Drawing.Size(80, 23)
        Me.cmdShowText.TabIndex = 4
        Me.cmdShowText.Text = "Show Text"
        '
        'txtX
        '
        Me.txtX.Location = New System.Drawing.Point(640, 8)
        Me.txtX.Name = "txtX"
        Me.txtX.Size = New System.Drawing.Size(40, 20)
        Me.txtX.TabIndex = 6
        Me.txtX.Text = "0"
        '
        'txtY
        '
        Me.txtY.Location = New System.Drawing.Point(704, 8)
        Me.txtY.Name = "txtY"
        Me.txtY.Size = New System.Drawing.Size(24, 20)
        Me.txtY.TabIndex = 7
        Me.txtY.Text = "0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(624, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "X"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(688, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(12, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Y"
        '
        'cmdShowText2
        '
        Me.cmdShowText2.Enabled = False
        Me.cmdShowText2.Location = New System.Drawing.Point(504, 88)
        Me.cmdShowText2.Name = "cmdShowText2"
        Me.cmdShowText2.Size = New System.Drawing.Size(80, 23)
        Me.cmdShowText2.TabIndex = 16
        Me.cmdShowText2.Text = "Show Text 2"
        '
        'picMyText2
        '
        Me.picMyText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMyText2.Location = New System.Drawing.Point(24, 168)
        Me.picMyText2.Name = "picMyText2"
        Me.picMyText2.Size = New System.Drawing.Size(368, 88)
        Me.picMyText2.TabIndex = 17
        Me.picMyText2.TabStop = False
        '
        'frmGraphics1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(744, 510)
        Me.Controls.Add(Me.picMyText2)
        Me.Controls.Add(Me.cmdShowText2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtY)
        Me.Controls.Add(Me.txtX)
        Me.Controls.Add(Me.cmdShowText)
        Me.Controls.Add(Me.picMyText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtGraphicText)
        Me.Controls.Add(Me.cmdCreateText)
        Me.Name = "frmGraphics1"
        Me.Text = "frmGraphics1"
        Me.ResumeLayout(False)

    End Sub

End Class
