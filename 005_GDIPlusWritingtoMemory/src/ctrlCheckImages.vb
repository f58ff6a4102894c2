''' <summary>
''' Paints the item name on a white strip beside a check box each time the control repaints, then
''' sizes the control to fit that strip; the tick state is kept in pvtChecked as a string and read
''' back through Checked.
''' </summary>
Public Class ctrlCheckImages
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Declarations and control Base Properties"
    ''' <summary>
    ''' Holds "True" or "False" once the check box or the Checked setter has changed it, and stays
    ''' Nothing until then, which Checked reports as False.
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
            If pvtChecked Is Nothing Then Return False
            Return CBool(pvtChecked)
        End Get
        Set(ByVal Value As Boolean)
            ' Writing Checked updates only the stored string; the tick shown by chkIndicator is
            ' not changed by this setter.
            pvtChecked = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Zero means the strip is sized to the measured text; CreateImage then stores that measured
    ''' width here, so later paints keep it even if ItemName changes.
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
        Dim MGraphic As Graphics = e.Graphics
        Dim MString As String = pvtName
        MySize = MGraphic.MeasureString(MString, drawFont)
        ' Example: with TextWidth 0 and a name measuring 120.4 by 24.6, the stored width is 146
        ' (the name after the 26 pixels left for the check box), the strip is 146 by 25 and the
        ' control becomes 148 by 25.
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
        ' The text starts at x 26 so it clears the 16-pixel-wide check box placed at the left
        ' edge.
        MGraphic.DrawString( _
        MString, drawFont, drawBrush, 26, 0)
        Me.Size = New Size(pvtRectangleWidth + 2, CInt(MySize.Height))

    End Sub

    Private Sub ctrlCheckImages_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Me.CreateImage(e)
    End Sub

#End Region


End Class
