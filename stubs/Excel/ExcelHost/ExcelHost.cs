/*
 * Example host for the chart code-behinds, standing in for Excel opening the workbook: it makes a
 * workbook whose Sheet1 holds the button cmdChart, loads the code-behind assembly it is given,
 * creates its OfficeCodeBehind, calls _Startup, raises Open, clicks cmdChart (twice with "2"),
 * and prints A1, the A5:B14 block, and the charts on Sheet1.
 * Usage: mono ExcelHost.exe PATH/ChartDemoCS.dll [clicks]
 */
using System;
using System.Reflection;
using Microsoft.Office.Interop.Excel;
using Microsoft.Vbe.Interop.Forms;

class ExcelHost
{
	static void Main(string[] args)
	{
		var application = new Application();
		var workbook = application.AddWorkbook();
		var sheet = workbook.AddWorksheet("Sheet1");
		var button = new CommandButton();
		sheet.AddOLEObject("cmdChart", button);

		Type codeBehind = null;
		foreach (var type in Assembly.LoadFrom(args[0]).GetTypes())
			if (type.Name == "OfficeCodeBehind")
				codeBehind = type;
		object instance = Activator.CreateInstance(codeBehind);
		codeBehind.GetMethod("_Startup").Invoke(instance, new object[] { application, workbook });
		workbook.RaiseOpen();
		for (int click = args.Length > 1 ? int.Parse(args[1]) : 1; click > 0; click--)
			button.PerformClick();

		Console.WriteLine("A1: " + sheet.Range("A1").Value);
		for (int row = 5; row <= 14; row++)
			Console.WriteLine("A{0}: {1,-30} B{0}: {2}", row, sheet.Range("A" + row).Value, sheet.Range("B" + row).Value);
		var charts = (ChartObjects)sheet.ChartObjects();
		Console.WriteLine("Charts on Sheet1: " + charts.Count);
		for (int i = 1; i <= charts.Count; i++)
		{
			var chart = ((ChartObject)charts.Item(i)).Chart;
			Console.WriteLine("Chart {0}: {1}, source {2} by {3}, vary by categories {4}", i, chart.ChartType,
				chart.SourceData == null ? "none" : chart.SourceData.Address, chart.PlotBy, ((ChartGroup)chart.ChartGroups(1)).VaryByCategories);
		}
		codeBehind.GetMethod("_Shutdown").Invoke(instance, null);
	}
}
