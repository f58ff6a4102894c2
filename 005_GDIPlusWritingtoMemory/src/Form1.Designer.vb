Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    Friend WithEvents cmdMemGraphicOne As System.Windows.Forms.Button
    Friend WithEvents cmdTextFromDB As System.Windows.Forms.Button
    Friend WithEvents cmdDBText2 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdMemGraphicOne = New System.Windows.Forms.Button
        Me.cmdTextFromDB = New System.Windows.Forms.Button
        Me.cmdDBText2 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdMemGraphicOne
        '
        Me.cmdMemGraphicOne.Location = New System.Drawing.Point(56, 40)
        Me.cmdMemGraphicOne.Name = "cmdMemGraphicOne"
        Me.cmdMemGraphicOne.Size = New System.Drawing.Size(128, 23)
        Me.cmdMemGraphicOne.TabIndex = 0
        Me.cmdMemGraphicOne.Text = "Memory Graphic 1"
        '
        'cmdTextFromDB
        '
        Me.cmdTextFromDB.Location = New System.Drawing.Point(56, 80)
        Me.cmdTextFromDB.Name = "cmdTextFromDB"
        Me.cmdTextFromDB.Size = New System.Drawing.Size(128, 23)
        Me.cmdTextFromDB.TabIndex = 1
        Me.cmdTextFromDB.Text = "Text From DB"
        '
        'cmdDBText2
        '
        Me.cmdDBText2.Location = New System.Drawing.Point(56, 112)
        Me.cmdDBText2.Name = "cmdDBText2"
        Me.cmdDBText2.Size = New System.Drawing.Size(128, 23)
        Me.cmdDBText2.TabIndex = 2
        Me.cmdDBText2.Text = "Text From DB2"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 318)
        Me.Controls.Add(Me.cmdDBText2)
        Me.Controls.Add(Me.cmdTextFromDB)
        Me.Controls.Add(Me.cmdMemGraphicOne)
        Me.Name = "Form1"
        Me.Text = "Graphics Samples"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
