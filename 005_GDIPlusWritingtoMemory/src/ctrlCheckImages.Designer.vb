Partial Class ctrlCheckImages
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents chkIndicator As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkIndicator = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkIndicator
        '
        Me.chkIndicator.Location = New System.Drawing.Point(0, 0)
        Me.chkIndicator.Name = "chkIndicator"
        Me.chkIndicator.Size = New System.Drawing.Size(16, 24)
        Me.chkIndicator.TabIndex = 0
        '
        'ctrlCheckImages
        '
        Me.Controls.Add(Me.chkIndicator)
        Me.Name = "ctrlCheckImages"
        Me.Size = New System.Drawing.Size(408, 40)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
