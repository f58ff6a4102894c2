/*
 * Stand-in for the Excel host of the chart code-behinds (008_ChartDemoCS, 013_ChartDemoVB): the
 * members of Microsoft.Office.Interop.Excel and of the Forms 2.0 CommandButton that they call,
 * plus the few that ExcelHost uses to lay out a workbook and press the button. Cells, regions and
 * charts are kept in memory; nothing is drawn.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Excel
{
	public enum XlChartType { xlColumnClustered = 51, xl3DBarClustered = 60 }
	public enum XlChartLocation { xlLocationAsNewSheet = 1, xlLocationAsObject = 2 }
	public enum XlRowCol { xlRows = 1, xlColumns = 2 }

	public delegate void WorkbookEvents_OpenEventHandler();
	public delegate void WorkbookEvents_BeforeCloseEventHandler(ref bool Cancel);

	public class Application
	{
		public readonly List<Workbook> Workbooks = new List<Workbook>();
		public readonly Charts Charts;
		public Chart ActiveChart;

		public Application()
		{
			Charts = new Charts(this);
		}

		public Workbook ActiveWorkbook { get { return Workbooks[Workbooks.Count - 1]; } }
		public Sheets Worksheets { get { return ActiveWorkbook.Worksheets; } }

		public Range Range(object cell1, object cell2 = null)
		{
			return ((Worksheet)ActiveWorkbook.ActiveSheet).Range(cell1);
		}

		public Range get_Range(object cell1, object cell2 = null)
		{
			return Range(cell1, cell2);
		}

		public Workbook AddWorkbook()
		{
			var book = new Workbook(this);
			Workbooks.Add(book);
			return book;
		}
	}

	public class Workbook
	{
		public readonly Application Application;
		public readonly Sheets Worksheets = new Sheets();
		public event WorkbookEvents_OpenEventHandler Open;
		public event WorkbookEvents_BeforeCloseEventHandler BeforeClose;

		internal Workbook(Application application) { Application = application; }

		public object ActiveSheet { get { return Worksheets[1]; } }

		public Worksheet AddWorksheet(string name)
		{
			var sheet = new Worksheet(name);
			Worksheets.Items.Add(sheet);
			return sheet;
		}

		public void RaiseOpen()
		{
			if (Open != null)
				Open();
		}

		public bool RaiseBeforeClose()
		{
			bool cancel = false;
			if (BeforeClose != null)
				BeforeClose(ref cancel);
			return cancel;
		}
	}

	public class Sheets
	{
		internal readonly List<Worksheet> Items = new List<Worksheet>();

		// Numbers count from 1; a string is a sheet's name.
		public object this[object index]
		{
			get { return index is string ? Items.Find(s => s.Name == (string)index) : Items[Convert.ToInt32(index) - 1]; }
		}
	}

	public class Worksheet
	{
		public readonly string Name;
		internal readonly Dictionary<long, object> Cells = new Dictionary<long, object>();
		internal readonly ChartObjects Charts;
		readonly Dictionary<string, OLEObject> controls = new Dictionary<string, OLEObject>();

		internal Worksheet(string name)
		{
			Name = name;
			Charts = new ChartObjects();
		}

		public object OLEObjects(object name)
		{
			return controls[(string)name];
		}

		public object ChartObjects(object index = null)
		{
			return Charts;
		}

		public void AddOLEObject(string name, object control)
		{
			controls[name] = new OLEObject(control);
		}

		// "A5" or "A5:B14".
		public Range Range(object address)
		{
			var m = Regex.Match(((string)address).ToUpperInvariant(), @"^\$?([A-Z]+)\$?(\d+)(?::\$?([A-Z]+)\$?(\d+))?$");
			int c1 = Column(m.Groups[1].Value), r1 = int.Parse(m.Groups[2].Value);
			return m.Groups[3].Success ? new Range(this, r1, c1, int.Parse(m.Groups[4].Value), Column(m.Groups[3].Value)) : new Range(this, r1, c1, r1, c1);
		}

		static int Column(string letters)
		{
			int c = 0;
			foreach (char ch in letters)
				c = c * 26 + ch - 'A' + 1;
			return c;
		}

		internal static long Key(int row, int column) { return (long)row << 16 | (uint)column; }

		internal bool Filled(int row, int column)
		{
			object v;
			return Cells.TryGetValue(Key(row, column), out v) && v != null && !(v is string && (string)v == "");
		}
	}

	public class Font
	{
		public object Name, Size;
	}

	public class Range
	{
		public readonly Worksheet Worksheet;
		public readonly int Row, Column, LastRow, LastColumn;
		public readonly Font Font = new Font();

		internal Range(Worksheet sheet, int row, int column, int lastRow, int lastColumn)
		{
			Worksheet = sheet;
			Row = row; Column = column; LastRow = lastRow; LastColumn = lastColumn;
		}

		public object Value
		{
			get { object v; Worksheet.Cells.TryGetValue(Worksheet.Key(Row, Column), out v); return v; }
			set
			{
				for (int r = Row; r <= LastRow; r++)
					for (int c = Column; c <= LastColumn; c++)
						Worksheet.Cells[Worksheet.Key(r, c)] = value;
			}
		}

		public object Value2 { get { return Value; } set { Value = value; } }

		public Range Offset(object rowOffset, object columnOffset)
		{
			int dr = Convert.ToInt32(rowOffset), dc = Convert.ToInt32(columnOffset);
			return new Range(Worksheet, Row + dr, Column + dc, LastRow + dr, LastColumn + dc);
		}

		public Range get_Offset(object rowOffset, object columnOffset)
		{
			return Offset(rowOffset, columnOffset);
		}

		// The block of filled cells joined to this one, edges and corners included.
		public Range CurrentRegion
		{
			get
			{
				int top = Row, left = Column, bottom = Row, right = Column;
				for (bool grown = true; grown; )
				{
					grown = false;
					for (int r = top - 1; r <= bottom + 1; r++)
						for (int c = left - 1; c <= right + 1; c++)
							if (r >= 1 && c >= 1 && (r < top || r > bottom || c < left || c > right) && Worksheet.Filled(r, c))
							{
								top = Math.Min(top, r); bottom = Math.Max(bottom, r);
								left = Math.Min(left, c); right = Math.Max(right, c);
								grown = true;
							}
				}
				return new Range(Worksheet, top, left, bottom, right);
			}
		}

		public object Clear()
		{
			for (int r = Row; r <= LastRow; r++)
				for (int c = Column; c <= LastColumn; c++)
					Worksheet.Cells.Remove(Worksheet.Key(r, c));
			return true;
		}

		public string Address
		{
			get { return "$" + Letters(Column) + "$" + Row + (LastRow != Row || LastColumn != Column ? ":$" + Letters(LastColumn) + "$" + LastRow : ""); }
		}

		static string Letters(int column)
		{
			return column > 26 ? Letters((column - 1) / 26) + (char)('A' + (column - 1) % 26) : ((char)('A' + column - 1)).ToString();
		}
	}

	public class Charts
	{
		readonly Application application;

		internal Charts(Application application) { this.application = application; }

		// A new chart sheet, which becomes the active chart.
		public object Add(object Before = null, object After = null, object Count = null, object Type = null)
		{
			return application.ActiveChart = new Chart(application);
		}
	}

	public class ChartGroup
	{
		public bool VaryByCategories;
	}

	public class Chart
	{
		readonly Application application;
		readonly ChartGroup group = new ChartGroup();
		public XlChartType ChartType;
		public Range SourceData;
		public XlRowCol PlotBy;

		internal Chart(Application application) { this.application = application; }

		// As an object, the chart moves into the named sheet and stays the active chart.
		public Chart Location(XlChartLocation where, object name = null)
		{
			if (where == XlChartLocation.xlLocationAsObject)
			{
				var objects = ((Worksheet)application.ActiveWorkbook.Worksheets[name]).Charts;
				objects.Items.Add(new ChartObject(this, objects));
			}
			application.ActiveChart = this;
			return this;
		}

		public void SetSourceData(Range source, object plotBy = null)
		{
			SourceData = source;
			PlotBy = plotBy == null ? XlRowCol.xlColumns : (XlRowCol)plotBy;
		}

		public object ChartGroups(object index = null)
		{
			return group;
		}
	}

	public class ChartObject
	{
		public readonly Chart Chart;
		readonly ChartObjects parent;

		internal ChartObject(Chart chart, ChartObjects parent) { Chart = chart; this.parent = parent; }

		public object Delete()
		{
			return parent.Items.Remove(this);
		}
	}

	public class ChartObjects
	{
		internal readonly List<ChartObject> Items = new List<ChartObject>();

		public int Count { get { return Items.Count; } }

		public object Item(object index)
		{
			return Items[Convert.ToInt32(index) - 1];
		}
	}

	public class OLEObject
	{
		public readonly object Object;

		internal OLEObject(object control) { Object = control; }
	}
}

namespace Microsoft.Vbe.Interop.Forms
{
	public delegate void CommandButtonEvents_ClickEventHandler();

	public class CommandButton
	{
		public event CommandButtonEvents_ClickEventHandler Click;

		public void PerformClick()
		{
			if (Click != null)
				Click();
		}
	}
}
