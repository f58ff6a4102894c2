Partial Public Class frmReadXML
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents txtLng As System.Windows.Forms.Label
    Friend WithEvents txtLat As System.Windows.Forms.Label
    Friend WithEvents lbxStates As System.Windows.Forms.ListBox
    Friend WithEvents lbxTowns As System.Windows.Forms.ListBox
    Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lbxStates = New System.Windows.Forms.ListBox
        Me.lbxTowns = New System.Windows.Forms.ListBox
        Me.txtLat = New System.Windows.Forms.Label
        Me.txtLng = New System.Windows.Forms.Label
        '
        'lbxStates
        '
        Me.lbxStates.Location = New System.Drawing.Point(8, 48)
        Me.lbxStates.Size = New System.Drawing.Size(100, 145)
        '
        'lbxTowns
        '
        Me.lbxTowns.Location = New System.Drawing.Point(120, 48)
        Me.lbxTowns.Size = New System.Drawing.Size(100, 145)
        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(120, 200)
        Me.txtLat.Text = "Lat"
        '
        'txtLng
        '
        Me.txtLng.Location = New System.Drawing.Point(120, 216)
        Me.txtLng.Text = "Lng"
        '
        'frmReadXML
        '
        Me.ClientSize = New System.Drawing.Size(240, 270)
        Me.Controls.Add(Me.txtLng)
        Me.Controls.Add(Me.txtLat)
        Me.Controls.Add(Me.lbxTowns)
        Me.Controls.Add(Me.lbxStates)
        Me.Menu = Me.MainMenu1
        Me.Text = "Simple XML Reader"

    End Sub

End Class
