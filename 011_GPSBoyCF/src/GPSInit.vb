Option Strict On
Option Explicit On 

Imports System.Data
Imports System.IO
Imports System.Xml
''' <summary>
''' Keeps the parsed location file in xd for the form's whole life. List positions map straight to
''' XML positions: the Nth state item is the Nth child of the root, and the Nth town item is the Nth
''' child of that state element.
''' </summary>
Public Class GPSInit

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

    ''' <summary>
    ''' Runs this form as the main window, so closing the dialog ends the program.
    ''' </summary>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New GPSInit)
    End Sub

    ''' <summary>
    ''' If Lat fails to parse, Lng is never tried and both stay 0. If only Lng fails, the parsed Lat
    ''' is kept. After Cancel both come back as 999.
    ''' </summary>
    Public ReadOnly Property Coords() As LatLong
        Get
            Dim myCoords As LatLong = New LatLong
            Try
                myCoords.Lat = CDbl(Me.txtLat.Text)
                myCoords.Lng = CDbl(Me.txtLng.Text)
            Catch
            End Try
            Return myCoords
        End Get
    End Property

    Public Class LatLong
        ' A structure to hold a latitude/longitude pair
        Public Lat, Lng As Double
    End Class

    Private Sub GPSInit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FName = GPSBoyCF.AppPath + "latlong.xml"
        ' The whole file is loaded into xd, then the stream is closed in Finally, so later
        ' handlers use only xd. Any error is swallowed, so a missing or bad file shows no message.
        Try
            fs = New System.IO.FileStream(FName, System.IO.FileMode.Open)
            'Create A reader & Open files
            x = New System.Xml.XmlTextReader(fs)
            xd = New System.Xml.XmlDocument()

            xd.Load(x)

            Dim aState As String
            Dim aStates() As String
            lbxStates.Items.Clear()

            aStates = PopulateStates()
            For Each aState In aStates
                lbxStates.Items.Add(aState)
            Next

        Catch ex As Exception

        Finally
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try


    End Sub


    Private Sub lbxStates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxStates.SelectedIndexChanged
        ' The towns list is rebuilt from the XML children at the same index as the selected state.
        State = lbxStates.Text
        Try
            Dim aTown As String
            Dim aTowns() As String
            lbxTowns.Items.Clear()
            aTowns = PopulateTowns(lbxStates.SelectedIndex)
            For Each aTown In aTowns
                lbxTowns.Items.Add(aTown)
            Next
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Private Sub lbxTowns_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxTowns.SelectedIndexChanged
        GetLatLng()
    End Sub


    Dim FName As String
    Dim x As XmlTextReader
    Dim fs As FileStream

    Dim ds As New DataSet
    Dim xd As XmlDocument
    Dim State As String
    Dim Town As String
    ''' <summary>
    ''' Each root child's Name is taken in document order, which fixes the index mapping. A child
    ''' without a Name attribute throws, and the Load handler swallows that.
    ''' </summary>
    Private Function PopulateStates() As String()
        Dim i As Integer

        Dim root As XmlElement = xd.DocumentElement()

        'Create an array of size root.ChildNodes.Count
        Dim stateNode As XmlNode
        Dim st(root.ChildNodes.Count - 1) As String

        'Now Repeat the operation for ever child until done
        i = 0
        For Each stateNode In root.ChildNodes
            st(i) = stateNode.Attributes("Name").Value
            i += 1
        Next
        Return st
    End Function

    ''' <summary>
    ''' i is a position in root.ChildNodes, passed from lbxStates.SelectedIndex.
    ''' </summary>
    Private Function PopulateTowns(ByVal i As Integer) As String()
        Dim j As Integer

        Dim root As XmlElement = xd.DocumentElement()

        'Create an array of size root.ChildNodes(i).ChildNodes.Count
        Dim townNode As XmlNode
        Dim st(root.ChildNodes(i).ChildNodes.Count - 1) As String

        'Now Repeat the operation for ever child until done
        j = 0
        For Each townNode In root.ChildNodes(i).ChildNodes
            st(j) = townNode.Attributes("Name").Value
            j += 1
        Next
        Return st
    End Function
    Sub GetLatLng()
        ' Either list can have no selection, for example just after the towns are cleared. Then
        ' nothing is read and the labels keep their text.
        If Me.lbxStates.SelectedIndex < 0 OrElse Me.lbxTowns.SelectedIndex < 0 Then
            Return
        End If
        Dim root As XmlElement = xd.DocumentElement()
        Dim townNode As XmlNode
        ' For example, the third state and first town select root.ChildNodes(2).ChildNodes(0),
        ' whose Lat and Lng attributes are copied as text.
        townNode = root.ChildNodes(Me.lbxStates.SelectedIndex).ChildNodes(Me.lbxTowns.SelectedIndex)
        Me.txtLat.Text = townNode.Attributes("Lat").Value
        Me.txtLng.Text = townNode.Attributes("Lng").Value
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OK runs the same ApplySettings as Apply, then closes the form.
        ApplySettings()
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ApplySettings()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Coords parses these labels, so it returns 999 for each value after Cancel.
        Me.txtLat.Text = "999"
        Me.txtLng.Text = "999"
        Me.Close()
    End Sub

    Private Sub ApplySettings()
    End Sub


End Class
