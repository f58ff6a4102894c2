''' <summary>
''' Keeps the same layout and state as ctrlCheckImages, but the name is shown by the lblText label
''' instead of being drawn, while each paint still fills the white strip and resizes the control.
''' </summary>
Public Class ctrlCheckImages2
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Declarations and control Base Properties"
    ''' <summary>
    ''' Stays Nothing until the box is ticked or Checked is set; after that it holds the text form
    ''' of a Boolean that CBool turns back.
    ''' </summary>
    Public pvtChecked As String
    Public pvtName As String

#End Region

#Region "Graphics Declarations and Properties"
    Dim drawBrush As New SolidBrush(Color.Black)
    Dim fillBrush As New SolidBrush(Color.White)
    Dim drawFont As New Font("Arial", 16)
    Dim MySize As SizeF
    Private pvtRectangleWidth As Integer 'controls width

#End Region

#Region "Control Properties"
    Public Property ItemName() As String
        Get
            Return pvtName
        End Get
        Set(ByVal Value As String)
            pvtName = Value
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            ' A control that was never ticked reads as unticked rather than failing in CBool.
            If pvtChecked Is Nothing Then Return False
            Return CBool(pvtChecked)
        End Get
        Set(ByVal Value As Boolean)
            pvtChecked = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' A positive value fixes the strip width; zero lets the first paint measure the name and store
    ''' its rounded width, with the 26 pixels before the name, here.
    ''' </summary>
    Public Property TextWidth() As Integer
        Get
            Return pvtRectangleWidth
        End Get
        Set(ByVal Value As Integer)
            pvtRectangleWidth = Value
        End Set
    End Property

#End Region

#Region "Control Events"
    Private Sub chkIndicator_CheckedChanged( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles chkIndicator.CheckedChanged

        'This event changes the public checked varialbe on any of the 
        'Items on this check control. It can be access with a 
        'Ctype(Control.findControl(ItemName),ctrlCheckImages).Checked, or 
        'by looping through a collection and checking the pvtchecked 
        'variable (.Checked)
        pvtChecked = CStr(Me.chkIndicator.Checked)

    End Sub

    Private Sub CreateImage(ByVal e As PaintEventArgs)
        ' Full alpha keeps the label opaque white, matching the fill brush so the label blends
        ' with the strip behind it.
        Dim BackColor As Color = Color.FromArgb(255, Color.White)
        Dim MGraphic As Graphics = e.Graphics
        Dim MString As String = pvtName
        MySize = MGraphic.MeasureString(MString, drawFont)
        If pvtRectangleWidth > 0 Then
            'this example allows you to set a minimum rectangle fields 
            'width (i.e. a minimum size)
            MGraphic.FillRectangle(fillBrush, _
            New Rectangle(0, 0, pvtRectangleWidth, CInt(MySize.Height)))
        Else
            pvtRectangleWidth = CInt(MySize.Width) + 26
            'if you set the Width to be displayed the width has to 
            'be calculated as the Rectangle is Drawn
            MGraphic.FillRectangle(fillBrush, _
            New Rectangle(0, 0, pvtRectangleWidth, CInt(MySize.Height)))
        End If
        Me.lblText.BackColor = BackColor
        ' The label renders the name over the strip, but the size was measured with drawFont, so
        ' that measurement drives only the strip and the control size, not the label's own font.
        Me.lblText.Text = MString
        Me.Size = New Size(pvtRectangleWidth + 2, CInt(MySize.Height))

    End Sub

    Private Sub ctrlCheckImages_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Me.CreateImage(e)
    End Sub

#End Region


End Class
