Partial Public Class frmXMLRead
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtLat As System.Windows.Forms.Label
    Friend WithEvents txtLng As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbxStates As System.Windows.Forms.ListBox
    Friend WithEvents lbxTowns As System.Windows.Forms.ListBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lbxStates = New System.Windows.Forms.ListBox
        Me.lbxTowns = New System.Windows.Forms.ListBox
        Me.txtLat = New System.Windows.Forms.Label
        Me.txtLng = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        '
        'lbxStates
        '
        Me.lbxStates.Location = New System.Drawing.Point(16, 32)
        Me.lbxStates.Size = New System.Drawing.Size(100, 128)
        '
        'lbxTowns
        '
        Me.lbxTowns.Location = New System.Drawing.Point(120, 32)
        Me.lbxTowns.Size = New System.Drawing.Size(100, 128)

        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(8, 160)
        Me.txtLat.Text = "Lat"
        '
        'txtLng
        '
        Me.txtLng.Location = New System.Drawing.Point(112, 160)
        Me.txtLng.Text = "Lng"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtLat)
        Me.Panel1.Controls.Add(Me.txtLng)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Size = New System.Drawing.Size(224, 184)

        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Text = "Location:"
        '
        'frmXMLRead
        '
        Me.Controls.Add(Me.lbxTowns)
        Me.Controls.Add(Me.lbxStates)
        Me.Controls.Add(Me.Panel1)
        Me.Menu = Me.MainMenu1
        Me.Text = "XML In .NET CF"

    End Sub
End Class
