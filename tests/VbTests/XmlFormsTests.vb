' Checks that two sample forms read latlong.xml from the absolute folder each uses, list its
' states, rebuild the town list for each state picked and show a town's position. It also checks
' that a missing file brings one message and leaves both lists empty.
Imports System.IO

''' <summary>
''' 004_XMLCF and 015_ReadXMLCF: states and towns from latlong.xml at the device path each names.
''' </summary>
<TestFixture>
Public Class XmlFormsTests

    Private Shared Sub Place(ByVal folder As String)
        Directory.CreateDirectory(folder)
        ' Overwrite is on, so rerunning the tests does not fail on an existing copy.
        File.Copy(Path.Combine(Root(), "004_XMLCF/src/latlong.xml"), Path.Combine(folder, "latlong.xml"), True)
    End Sub

    ''' <summary>
    ''' Picks New York's second town, then Florida: Florida's towns are listed and a town's position
    ''' shows.
    ''' </summary>
    Private Shared Sub PickTowns(ByVal form As Form)
        form.Show()
        Dim states As ListBox = Member(form, "lbxStates")
        Dim towns As ListBox = Member(form, "lbxTowns")
        Assert.AreEqual(New String() {"Florida", "New York"}, states.Items.Cast(Of String).ToArray())
        states.SelectedIndex = 1
        towns.SelectedIndex = 1
        Assert.AreEqual("40.917", CType(Member(form, "txtLat"), Label).Text)
        states.SelectedIndex = 0
        ' Three towns after picking Florida shows the list was replaced, not added to New York's
        ' towns.
        Assert.AreEqual(3, towns.Items.Count)
        towns.SelectedIndex = 1
        Assert.AreEqual("28.382", CType(Member(form, "txtLat"), Label).Text)
        Assert.AreEqual("-81.509", CType(Member(form, "txtLng"), Label).Text)
        form.Close()
    End Sub

    <Test>
    Public Sub XmlCfListsTownsOfEachPickedState()
        Place("/Program Files/XML-CF")
        PickTowns(New XML_CF.frmXMLRead)
    End Sub

    <Test>
    Public Sub ReadXmlCfListsTownsOfEachPickedState()
        Place("/windows")
        PickTowns(New ReadXML_CF.frmReadXML)
    End Sub

    <Test>
    Public Sub MissingFileLeavesBothListsEmpty()
        ' Delete does nothing if the file is absent, so this test does not depend on the order the
        ' others run in.
        File.Delete("/windows/latlong.xml")
        Dim form As New ReadXML_CF.frmReadXML
        Assert.AreEqual(1, MessageBoxesShownBy(AddressOf form.Show))
        Assert.AreEqual(0, CType(Member(form, "lbxStates"), ListBox).Items.Count)
        Assert.AreEqual(0, CType(Member(form, "lbxTowns"), ListBox).Items.Count)
        form.Close()
    End Sub

End Class
