Imports System.IO
Imports System.Xml
Imports System.Data
Partial Public Class frmXMLRead

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Starts the message loop with this form as the main window, so the app exits when the form
    ''' closes.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New frmXMLRead)
    End Sub

    ' Global Values 
    Private FName As String
    Private x As XmlTextReader
    Private fs As FileStream
    Private ds As New DataSet()
    ''' <summary>
    ''' Holds the whole XML file in memory once the form loads. PopulateStates, PopulateTowns and
    ''' GetLatLng all read it, and it stays Nothing if the file could not be opened.
    ''' </summary>
    Private xd As XmlDocument

    Private State, Town As String

    ' LatLong class
    Public Class LatLong
        Public Lat, Lng As Double
    End Class

    ' Get lat/lng
    Public ReadOnly Property Coords() As LatLong
        Get
            ' Returns a new object each time. If a label does not parse, the Catch swallows the
            ' error and that field stays 0. Before any town is picked, the labels read "Lat" and
            ' "Lng", so the result is 0, 0.
            Dim ll As LatLong = New LatLong

            Try
                ll.Lat = CType(txtLat.Text, Double)
                ll.Lng = CType(txtLng.Text, Double)
            Catch
            End Try

            Return ll
        End Get
    End Property


    Private Sub frmXMLRead_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As String
        Dim s As String()

        ' Absolute device path, so the file must sit in that folder on the handheld.
        FName = "\Program Files\XML-CF\latlong.xml"

        ' Any failure to open or parse the file is shown in a message, which leaves the states list
        ' empty and the form usable.
        Try
            fs = New FileStream(FName, FileMode.Open)

            ' Create an XML reader for this file.
            x = New XmlTextReader(fs)

            ' Create an XML document
            xd = New XmlDocument()

            ' Load the XML document
            xd.Load(x)

            ' Clear the states listbox contents
            lbxStates.Items.Clear()

            ' Get the states array
            s = PopulateStates()
            For Each i In s
                lbxStates.Items.Add(i)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Closing the stream here is fine because xd.Load has already read the whole file into
            ' memory. It also runs when Load throws.
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try

    End Sub

    Private Sub lbxStates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxStates.SelectedIndexChanged

        State = lbxStates.Text

        Dim i As String
        Dim s As String()

        Try
            ' Flush the town listbox
            lbxTowns.Items.Clear()

            ' Get the towns array
            s = PopulateTowns(lbxStates.SelectedIndex)
            ' Town entries keep the document order, so lbxTowns.SelectedIndex equals the child
            ' index used by GetLatLng.
            For Each i In s
                lbxTowns.Items.Add(i)
            Next
        Catch ex As Exception
            ' Do nothing
        Finally

        End Try
    End Sub

    Private Sub lbxTowns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxTowns.SelectedIndexChanged

        GetLatLng()

    End Sub

    Private Function PopulateStates() As String()
        Dim xr As XmlElement
        Dim xm As XmlNode
        Dim s As String()
        Dim i As Integer

        ' Get the document root node
        xr = xd.DocumentElement

        ' Store values in the array
        ReDim s(xr.ChildNodes.Count - 1)
        i = 0
        For Each xm In xr.ChildNodes
            ' Read in the value of state
            s(i) = xm.Attributes("Name").Value

            i = i + 1
        Next

        Return s
    End Function

    Private Function PopulateTowns(ByVal i As Integer) As String()
        Dim xr As XmlElement
        Dim xm As XmlNode
        Dim s As String()
        Dim j As Integer

        xr = xd.DocumentElement

        ' Go to the state of interest
        ReDim s(xr.ChildNodes(i).ChildNodes.Count - 1)
        j = 0
        For Each xm In xr.ChildNodes(i).ChildNodes
            s(j) = xm.Attributes("Name").Value
            j = j + 1
        Next

        Return s
    End Function

    Public Sub GetLatLng()

        Dim xr As XmlElement
        Dim xm As XmlNode

        ' Clearing the town list raises this with no town selected: then there is nothing to show.
        If lbxStates.SelectedIndex < 0 OrElse lbxTowns.SelectedIndex < 0 Then
            Exit Sub
        End If

        ' Get the document root node
        xr = xd.DocumentElement

        ' Get information about the selected state/town
        xm = xr.ChildNodes(lbxStates.SelectedIndex).ChildNodes(lbxTowns.SelectedIndex)

        ' Populate the textfields
        txtLat.Text = xm.Attributes("Lat").Value
        txtLng.Text = xm.Attributes("Lng").Value

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Accept the settings
        ApplySettings()

        ' Close the settings form
        Me.Close()

    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Accept the settings
        ApplySettings()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Cancel button was pressed
        ' Settings are turned off by default
        txtLat.Text = "999"
        txtLng.Text = "999"

        ' Close the settings Form
        Me.Close()
    End Sub

    Private Sub ApplySettings()


    End Sub
End Class
