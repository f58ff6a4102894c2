Option Strict On
''' <summary>
''' Loads customers whose company name contains "an" from a local Northwind database and lists up to
''' sixteen of them as ctrlCheckImages controls stacked down the form. A click on Go runs the query
''' through RunSQLWithDataSet, keeps the result in dsCustomer, then calls ShowData, which reads that
''' field, so ShowData needs a loaded dataset first.
''' </summary>
Public Class frmGraphicsStringFromDB

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    '*** set up reusable code here

    'standard connection string
    Const ConnectionString As String = "Data Source=localhost;Integrated Security=SSPI;Initial Catalog=northwind"

    Dim NoOfItemsPerForm As Integer = 16
    Dim dsCustomer As DataSet

    ''' <summary>
    ''' The adapter opens and closes the connection itself, and any failure is rethrown wrapped,
    ''' with the original as the inner exception.
    ''' </summary>
    Function RunSQLWithDataSet(ByVal sSQL As String) As DataSet
        Dim objDataSet As New DataSet
        Try
            'create a data adapter and use it to fill the dataset
            Dim objDataAdapter As New System.Data.SqlClient.SqlDataAdapter( _
                                        sSQL, ConnectionString)
            objDataAdapter.Fill(objDataSet, "Table1")
            Return objDataSet
        Catch exp As System.Exception
            'catch and rethrow any exceptions in a domain-specific way
            Throw New System.Exception( _
                "An exception occured in RunSQLWithDataSet", exp)
        Finally
        End Try
    End Function

    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        dsCustomer = RunSQLWithDataSet("Select * from customers where companyname like '%an%'")
        ShowData()
    End Sub

    Sub ShowData()
        'we have a dataset filled with data
        'I want to find the total no of records return
        '  then I calculate the no of lables to put on the form
        'I set the position in which the labels should be displayed
        'and the next start position of the next control



        Dim StartYPosition As Integer = 50
        ' Rows land at y = 50, 76, 102 and so on; the sixteenth sits at 50 + 15 * 26 = 440, inside
        ' the 518-pixel-high client area.
        Dim NextControlYPositionProgresssion As Integer = 26
        Dim Count As Integer = 0
        For Each r As DataRow In dsCustomer.Tables(0).Rows
            'make a new instance of the control
            Dim myctrlCheckImages As New ctrlCheckImages
            'create a new point
            'position the control on the form
            With myctrlCheckImages
                .TextWidth = 380
                .Checked = False
                ' A null CompanyName becomes an empty string through ToString.
                .ItemName = r("CompanyName").ToString()
                .Location = New Point(20, StartYPosition)
            End With
            'add it to the current form
            Me.Controls.Add(myctrlCheckImages)
            'Increase the Y Start point so that the next control
            'will be placed that much lower from where we just placed the control
            StartYPosition = StartYPosition + NextControlYPositionProgresssion
            'Release the resources for the allocated control
            myctrlCheckImages = Nothing

            Count = Count + 1
            ' Stops after sixteen controls; with fewer rows every row is shown, and with none the
            ' form stays empty. Nothing removes earlier controls, so another Go click adds a new
            ' set on top.
            If Count = NoOfItemsPerForm Then
                Exit For
            End If
        Next
    End Sub
End Class
