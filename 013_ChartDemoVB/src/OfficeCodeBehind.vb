Imports System.Windows.Forms
Imports Microsoft.Vbe.Interop.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Holds the Excel application and workbook passed in at startup, and every other member reads
''' them, so _Startup must run before the workbook's Open event or any button click.
''' </summary>
Public Class OfficeCodeBehind
	Friend WithEvents ThisApplication As Excel.Application
	Private WithEvents button As CommandButton
    Friend WithEvents ThisWorkbook As Workbook


    ''' <summary>
    ''' Casts the late-bound host objects to typed Interop references; assigning ThisWorkbook
    ''' through WithEvents also hooks up its Open and BeforeClose handlers.
    ''' </summary>
    Public Sub _Startup(ByVal application As Object, ByVal workbook As Object)
        Me.ThisApplication = CType(application, Excel.Application)
        Me.ThisWorkbook = CType(workbook, Excel.Workbook)
    End Sub

    ''' <summary>
    ''' Setting the references to Nothing unhooks the WithEvents handlers and releases this object's
    ''' hold on the Excel objects.
    ''' </summary>
    Public Sub _Shutdown()
        Me.ThisApplication = Nothing
        Me.ThisWorkbook = Nothing
    End Sub

    ''' <summary>
    ''' Searches whichever sheet is active at the moment of the call.
    ''' </summary>
    Public Function FindControl(ByVal name As String) As Object
        Return FindControl(name, CType(ThisWorkbook.ActiveSheet, Excel.Worksheet))
    End Function

    ''' <summary>
    ''' Any failure, such as no OLE object with that name, is caught and gives Nothing, so callers
    ''' must handle a null result.
    ''' </summary>
    Public Function FindControl(ByVal name As String, ByVal sheet As Worksheet) As Object
        Try
            Dim oleObject As Excel.OLEObject = CType(sheet.OLEObjects(name), Excel.OLEObject)
            Return oleObject.Object
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the open time into A1 and then looks up cmdChart. If the lookup gives Nothing, button
    ''' stays unset, no Click handler is attached, and the chart cannot be built from the sheet.
    ''' </summary>
    Private Sub ThisWorkbook_Open() Handles ThisWorkbook.Open
        Dim headerCell As Range = ThisApplication.Range("A1")
        headerCell.Value = DateTime.Now.ToString()
        headerCell.Font.Name = "Verdana"
        headerCell.Font.Size = 16

        ' retrieve the command button
        button = CType(FindControl("cmdChart"), CommandButton)
    End Sub

    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles ThisWorkbook.BeforeClose

    End Sub

#Region "Data and Chart creation"

    ''' <summary>
    ''' Writes each row from the stored procedure starting at A5, with the first column in A and the
    ''' second in B.
    ''' </summary>
    Private Sub RetrieveData()
        Dim connectionString As String = "Server=.;Database=Northwind;Integrated Security=True"
        Dim commandName As String = "[Ten Most Expensive Products]"

        Dim connection As SqlClient.SqlConnection = Nothing
        Dim command As SqlClient.SqlCommand = Nothing
        Dim dataReader As SqlClient.SqlDataReader = Nothing

        Try
            ' Connect to database
            connection = New SqlClient.SqlConnection(connectionString)
            command = New SqlClient.SqlCommand(commandName, connection)
            command.CommandType = CommandType.StoredProcedure
            connection.Open()

            ' Retrieve data
            dataReader = command.ExecuteReader(CommandBehavior.CloseConnection)

            ' Put results in Excel
            ' The values will be put below the cell labeled "Products"
            Dim currentCell As Range = ThisApplication.Range("A5")
            ' CurrentRegion is the contiguous block around A5, so the whole earlier result is
            ' cleared first and a shorter result leaves no stale rows.
            currentCell.CurrentRegion.Clear()
            Dim offset As Integer = 0
            While dataReader.Read()
                ' offset counts the rows already written, so the third row lands in A7 and B7.
                currentCell.Offset(offset, 0).Value = dataReader(0)
                currentCell.Offset(offset, 1).Value = dataReader(1)
                offset += 1
            End While
        Catch ex As Exception
            ' Errors are shown rather than raised, so button_Click still goes on to CreateChart
            ' after a failed load.
            MessageBox.Show(ex.Message)
        Finally
            ' Closing the reader also closes the connection because of CloseConnection; the
            ' Dispose calls cover paths where no reader was created.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
            If Not command Is Nothing Then
                command.Dispose()
            End If
            If Not connection Is Nothing Then
                connection.Dispose()
            End If
        End Try
    End Sub

    Private Sub CreateChart()
        Try
            ' Delete any existing chart
            DeleteExistingChart()

            ' Create Chart on worksheet
            Dim chart As Excel.Chart = ThisApplication.Charts.Add()
            chart.ChartType = Excel.XlChartType.xl3DBarClustered
            ' Location embeds the new chart in Sheet1, and the code then takes ActiveChart to get
            ' the embedded chart.
            chart.Location(Excel.XlChartLocation.xlLocationAsObject, "Sheet1")

            ' Tell the chart where to pull the data from
            chart = ThisApplication.ActiveChart
            ' Reads the same A5 block that RetrieveData fills, plotted by columns, so each written
            ' row becomes one category.
            chart.SetSourceData(ThisApplication.Range("A5").CurrentRegion(), Excel.XlRowCol.xlColumns)
            Dim chartGroup As Excel.ChartGroup = chart.ChartGroups(1)
            ' Gives each category's bar its own colour.
            chartGroup.VaryByCategories = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source)
        End Try
    End Sub
#End Region

#Region "Interface to Excel"

    ''' <summary>
    ''' RetrieveData must run first because CreateChart charts whatever the A5 region holds.
    ''' </summary>
    Private Sub button_Click() Handles button.Click
        RetrieveData()
        CreateChart()
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Deletes only the first chart object on the first worksheet; any further charts stay.
    ''' </summary>
    Private Sub DeleteExistingChart()
        Try
            ' Delete any existing chart
            Dim oWorksheet As Excel.Worksheet = CType(ThisApplication.Worksheets.Item(1), Excel.Worksheet)
            Dim oChartObjects As Excel.ChartObjects = CType(oWorksheet.ChartObjects, Excel.ChartObjects)
            If oChartObjects.Count > 0 Then
                Dim oChartObject As Excel.ChartObject = oChartObjects.Item(1)
                oChartObject.Delete()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source)
        End Try
    End Sub

#End Region
End Class
