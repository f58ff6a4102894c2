/*
 * Fills columns A and B from A5 downward with the rows of a stored procedure, then builds a
 * clustered column chart over that block on the sheet named Sheet1. A button click runs
 * RetrieveData and then CreateChart, in that order, because the chart's source is the current
 * region around A5 that the first step writes. Before building the new chart, the first embedded
 * chart on the first worksheet is deleted. Each step catches its own exceptions and shows them in
 * a message box, so a failed load still goes on to charting. _Shutdown clears the application and
 * workbook fields.
 */
using System;
using System.Reflection;
using Microsoft.Office.Interop.Excel;
using Microsoft.Vbe.Interop.Forms;
using System.Windows.Forms;


namespace ChartDemoCS
{
  public class OfficeCodeBehind
  {

    private CommandButton button = null;

    private Microsoft.Office.Interop.Excel.WorkbookEvents_OpenEventHandler openEvent = null;
    private Microsoft.Office.Interop.Excel.WorkbookEvents_BeforeCloseEventHandler beforeCloseEvent = null;

    internal Microsoft.Office.Interop.Excel.Application ThisApplication
    {
      get { return thisApplication; }
    }

    internal Workbook ThisWorkbook
    {
      get { return thisWorkbook; }
    }

    private Microsoft.Office.Interop.Excel.Application thisApplication = null;
    private Workbook thisWorkbook = null;

    public OfficeCodeBehind()
    {
    }

    public void _Startup(object application, object workbook)
    {
      this.thisApplication = application as Microsoft.Office.Interop.Excel.Application;
      this.thisWorkbook = workbook as Microsoft.Office.Interop.Excel.Workbook;

      openEvent = new Microsoft.Office.Interop.Excel.WorkbookEvents_OpenEventHandler(ThisWorkbook_Open);
      thisWorkbook.Open += openEvent;

      beforeCloseEvent = new Microsoft.Office.Interop.Excel.WorkbookEvents_BeforeCloseEventHandler(ThisWorkbook_BeforeClose);
      thisWorkbook.BeforeClose += beforeCloseEvent;
    }
    
    public void _Shutdown()
    {
      this.thisApplication = null;
      this.thisWorkbook = null;
    }

    #region Helper Methods

    /// <summary>
    /// Looks in the active sheet, so the cast throws if the active sheet is not a worksheet.
    /// </summary>
    private object FindControl(string name)
    {
      return FindControl(name, (Microsoft.Office.Interop.Excel.Worksheet)ThisWorkbook.ActiveSheet);
    }

    // use this version of FindControl for C# Worksheet level Activation Handler
    // as OLEControls may not be accessible through Worksheet object model until after Activate event
    private object FindControl(string name, Microsoft.Office.Interop.Excel.Worksheet sheet)
    {
      OLEObject oleControl = null;
      object control = null;
      try
      {
        oleControl = (OLEObject)sheet.OLEObjects(name);
        control = oleControl.Object;
      }
      catch
      {
        control = null;
      }
      return control;
    }

    #endregion

    #region Event Methods
    #region Workbook Methods

    protected void ThisWorkbook_Open()
    {
      // retrieve the command button
      button = (CommandButton)FindControl("cmdChart");
      button.Click += new CommandButtonEvents_ClickEventHandler(button_Click);
    }

    protected void ThisWorkbook_BeforeClose(ref bool Cancel)
    {
    }

    private void RetrieveData()
    {

      string connStr = @"Server=.;Database=Northwind;Integrated Security=true";

      // The bracketed name is run as a stored procedure because CommandType is set below.
      string sql = @"[Ten Most Expensive Products]";
      System.Data.SqlClient.SqlDataReader dr = null;

      using (System.Data.SqlClient.SqlConnection conn =
        new System.Data.SqlClient.SqlConnection(connStr))
      {

        using (System.Data.SqlClient.SqlCommand cmd =
          new System.Data.SqlClient.SqlCommand(sql, conn))
        {
          try
          {
            cmd.CommandType = System.Data.CommandType.StoredProcedure;
            conn.Open();
            // With sequential access, columns must be read in ascending order, which is why dr[0]
            // is read before dr[1].
            dr = cmd.ExecuteReader(System.Data.CommandBehavior.SequentialAccess);
            Microsoft.Office.Interop.Excel.Range r = ThisApplication.get_Range("A5");
            int counter = 0;
            // Clearing the old block first keeps leftover rows from a longer earlier result out of
            // the chart's source range.
            r.CurrentRegion.Clear();
            while (dr.Read())
            {
              // The counter sets the row offset, so the third record lands in A7 and B7.
              r.get_Offset(counter, 0).Value2 = dr[0];
              r.get_Offset(counter, 1).Value2 = dr[1];
              counter++;
            }

          }
          catch (Exception ex)
          {
            System.Windows.Forms.MessageBox.Show(ex.Message);
          }
          finally
          {
            // dr stays null if Open or ExecuteReader threw, so it is closed only when it was
            // created.
            if (dr != null)
              dr.Close();
          }
        }
      }


    }

    private void button_Click()
    {
      this.RetrieveData();
      this.CreateChart();
    }

    private void CreateChart()
    {

      try
      {
        this.DeleteExistingChart();

        Microsoft.Office.Interop.Excel.Chart chart;

        chart = (Microsoft.Office.Interop.Excel.Chart)ThisApplication.Charts.Add(Missing.Value, Missing.Value, Missing.Value, Missing.Value);
        chart.ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered;
        // Location embeds the new chart into Sheet1, so the next line takes the chart from
        // ActiveChart instead of keeping the reference returned by Charts.Add.
        chart.Location(Microsoft.Office.Interop.Excel.XlChartLocation.xlLocationAsObject, "Sheet1");
        chart = ThisApplication.ActiveChart;

        // With xlColumns, each column of the region around A5 becomes a series.
        chart.SetSourceData(ThisApplication.get_Range("A5").CurrentRegion, Microsoft.Office.Interop.Excel.XlRowCol.xlColumns);
        ((Microsoft.Office.Interop.Excel.ChartGroup)chart.ChartGroups(1)).VaryByCategories = true;

      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message, ex.Source);
      }
    }

    private void DeleteExistingChart()
    {
      try
      {
        Microsoft.Office.Interop.Excel.Worksheet ws = (Microsoft.Office.Interop.Excel.Worksheet)ThisApplication.Worksheets[1];
        // Worksheets[1] is chosen by position, while CreateChart places the chart by the name
        // Sheet1; the two refer to the same sheet only when Sheet1 comes first.
        Microsoft.Office.Interop.Excel.ChartObjects charts = (Microsoft.Office.Interop.Excel.ChartObjects)ws.ChartObjects(Missing.Value);
        if (charts.Count > 0)
        {

          // The collection is 1-based, and only the first chart is removed, so any others stay.
          Microsoft.Office.Interop.Excel.ChartObject chart = (Microsoft.Office.Interop.Excel.ChartObject)charts.Item(1);
          chart.Delete();
        }

      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message, ex.Source);
      }
    }


    #endregion
    #endregion

  }
}
