Partial Class frmGraphicsStringFromDB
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
    Friend WithEvents cmdGo As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdGo = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdGo
        '
        Me.cmdGo.Location = New System.Drawing.Point(568, 16)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.TabIndex = 0
        Me.cmdGo.Text = "Go"
        '
        'frmGraphicsStringFromDB
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(680, 518)
        Me.Controls.Add(Me.cmdGo)
        Me.Name = "frmGraphicsStringFromDB"
        Me.Text = "frmGraphicsStringFromDB"
        Me.ResumeLayout(False)

    End Sub

End Class
