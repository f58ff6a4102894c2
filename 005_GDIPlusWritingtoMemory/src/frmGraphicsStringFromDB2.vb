Option Strict On
''' <summary>
''' Runs the same customer query as the first string form but lists the matches with
''' ctrlCheckImages2 controls, at most sixteen, one under another. Go loads the rows into dsCustomer
''' via RunSQLWithDataSet and then calls ShowData, which depends on that field being filled.
''' </summary>
Public Class frmGraphicsStringFromDB2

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
    ''' Fill opens and closes the connection on its own and names the result table Table1; on
    ''' failure a new exception carries the original as InnerException.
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
        ' A 26-pixel step places controls at y = 50, 76, 102 and on up to 440 for the sixteenth.
        Dim NextControlYPositionProgresssion As Integer = 26
        Dim Count As Integer = 0
        ' Tables(0) is the Table1 result filled above; a Nothing dsCustomer would throw here.
        For Each r As DataRow In dsCustomer.Tables(0).Rows
            'make a new instance of the control
            Dim myctrlCheckImages As New ctrlCheckImages2
            'create a new point
            'position the control on the form
            With myctrlCheckImages
                .TextWidth = 380
                .Checked = False
                ' DBNull values come out as an empty name.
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
            ' The loop ends once sixteen controls are added, and fewer rows are all shown.
            ' Controls from an earlier click stay, so each Go click stacks another set.
            If Count = NoOfItemsPerForm Then
                Exit For
            End If
        Next
    End Sub
End Class
