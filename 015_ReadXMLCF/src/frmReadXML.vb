Partial Public Class frmReadXML

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Const FName As String = "\windows\latlong.xml"
    Private x As Xml.XmlTextReader
    Private fs As System.IO.FileStream
    Private ds As New DataSet
    Private xd As Xml.XmlDocument
    Private State, Town As String
    Public Shared Sub Main()
        Application.Run(New frmReadXML)
    End Sub

    ''' <summary>
    ''' Reads the whole file into xd once, then fills the state list in document order, so each list
    ''' index equals the index of that state's element under the root. Any exception is shown in a
    ''' message, which leaves the list empty or partly filled. The stream is closed in Finally because
    ''' xd.Load has already read everything.
    ''' </summary>
    Private Sub frmReadXML_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sState As String
        Dim asState As String()
        Try
            fs = New System.IO.FileStream(FName, IO.FileMode.Open)
            x = New Xml.XmlTextReader(fs)
            ' With no resolver, external DTDs and entities referenced by the file are not fetched.
            x.XmlResolver = Nothing
            xd = New Xml.XmlDocument
            xd.Load(x)
            lbxStates.Items.Clear()
            asState = PopulateStates()
            For Each sState In asState
                lbxStates.Items.Add(sState)
            Next
        Catch exp As Exception
            MessageBox.Show(exp.Message)
        Finally
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the town list for the selected state and stores the state's name in State.
    ''' </summary>
    Private Sub lbxStates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxStates.SelectedIndexChanged
        Dim sTown As String
        Dim asTown As String()
        State = lbxStates.Text
        Try
            lbxTowns.Items.Clear()
            asTown = PopulateTowns(lbxStates.SelectedIndex)
            For Each sTown In asTown
                lbxTowns.Items.Add(sTown)
            Next
        Catch exp As Exception
        Finally
        End Try
    End Sub

    Private Sub lbxTowns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxTowns.SelectedIndexChanged
        GetLatLng()
    End Sub

    ''' <summary>
    ''' Treats every child of the root as a state element with a Name attribute. The array is sized
    ''' to the child count, so 3 children fill slots 0 to 2.
    ''' </summary>
    Private Function PopulateStates() As String()
        Dim n As Integer
        Dim rootXML As Xml.XmlElement = xd.DocumentElement
        Dim hNode As Xml.XmlNode
        Dim rg_sState(rootXML.ChildNodes.Count - 1) As String
        n = 0
        For Each hNode In rootXML.ChildNodes
            rg_sState(n) = hNode.Attributes("Name").Value()
            n = n + 1
        Next
        Return rg_sState
    End Function

    ''' <summary>
    ''' The index i must be the state list's index. It works only because that list keeps document
    ''' order.
    ''' </summary>
    Private Function PopulateTowns(ByVal i As Integer) As String()
        Dim n As Integer
        Dim rootXML As Xml.XmlElement = xd.DocumentElement
        Dim hNode As Xml.XmlNode
        Dim rg_sTown(rootXML.ChildNodes(i).ChildNodes.Count - 1) As String

        n = 0
        For Each hNode In rootXML.ChildNodes(i).ChildNodes
            rg_sTown(n) = hNode.Attributes("Name").Value
            n = n + 1
        Next
        Return rg_sTown
    End Function

    ''' <summary>
    ''' Runs only when both lists have a selection. It reads the town element at [state index][town
    ''' index] and shows its Lat and Lng attributes as raw text.
    ''' </summary>
    Public Sub GetLatLng()
        Dim LNode As Xml.XmlNode
        Dim rootXML As Xml.XmlElement
        If lbxStates.SelectedIndex < 0 OrElse lbxTowns.SelectedIndex < 0 Then
            Exit Sub
        End If
        rootXML = xd.DocumentElement
        LNode = rootXML.ChildNodes(lbxStates.SelectedIndex).ChildNodes(lbxTowns.SelectedIndex)
        txtLat.Text = LNode.Attributes("Lat").Value
        txtLng.Text = LNode.Attributes("Lng").Value
    End Sub
End Class
