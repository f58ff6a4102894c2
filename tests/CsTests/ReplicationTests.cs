/*
 * The SQL Server CE editors, 003_SmartDeviceApplication1 and 009_Inventory, through their forms:
 * Synchronize makes the device database from a publisher of the test's own, as start.sh does with
 * the SQL Server CE stand-in; the message boxes are answered as a user would.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using NUnit.Framework;

namespace CsTests
{
	[TestFixture]
	public class ReplicationTests
	{
		/// <summary>
		/// Paths of the current test's device database and publisher file, set by Synchronized and
		/// used by PutBack, so each test must begin with Synchronized.
		/// </summary>
		string device, publisher;

		// Shows the form and synchronizes, making its database at its device path (under the root
		// here); a database already there is put back afterwards.
		Form Synchronized(Form form, string path)
		{
			device = path;
			// A database already at the device path is moved aside so that the first synchronize
			// creates a new one; PutBack moves it back.
			if (File.Exists(device))
				File.Move(device, device + ".before-test");
			// A GUID in the name gives each test a new, empty publisher file of its own, whose
			// path goes out through SQLCE_PUBLISHER_DB.
			publisher = Path.Combine(Path.GetTempPath(), "test-publisher-" + Guid.NewGuid() + ".db");
			Environment.SetEnvironmentVariable("SQLCE_PUBLISHER_DB", publisher);
			form.Show();
			// A first synchronize shows two message boxes, answered Yes and then OK.
			Click(form, "btnSynchronize", "Yes", "OK");
			return form;
		}

		[TearDown]
		public void PutBack()
		{
			File.Delete(device);
			File.Delete(publisher);
			// The test's database is deleted first, because File.Move fails while a file is still
			// at the destination.
			if (File.Exists(device + ".before-test"))
				File.Move(device + ".before-test", device);
		}

		// Presses a button of the form and answers the message boxes that it shows, in order, with
		// the buttons named.
		static void Click(Form form, string button, params string[] answers)
		{
			Answer(button, () => ((Button)PartsTests.Member(form, button)).PerformClick(), answers);
		}

		// Does what a user does and answers the message boxes that it shows, as Click.
		static void Answer(string what, Action act, params string[] answers)
		{
			var queue = new Queue<string>(answers);
			var answered = new List<Form>();
			var pressed = new List<string>();
			// A Windows Forms timer ticks on the UI thread, and a modal message box keeps pumping
			// messages while it is open, so Tick can press a button on the box while act is still
			// blocked inside it.
			var timer = new Timer { Interval = 50 };
			timer.Tick += (s, e) =>
			{
				// Each box is pressed once; the answered list stops a box that is still closing
				// from being taken again on the next tick.
				var box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && !answered.Contains(f));
				if (box == null)
					return;
				answered.Add(box);
				string wanted = queue.Count > 0 ? queue.Dequeue() : null;
				// When no answers are left, or the box has no button with the wanted text, the
				// first button is pressed instead. The extra press is recorded, so the assert
				// below fails rather than the test hanging. For example, answers Yes and OK
				// against a single box give pressed = [Yes].
				var choice = box.Controls.OfType<Button>().FirstOrDefault(b => b.Text == wanted) ?? box.Controls.OfType<Button>().First();
				pressed.Add(choice.Text);
				choice.PerformClick();
			};
			timer.Start();
			act();
			// Stopping the timer keeps it from answering boxes that belong to later steps.
			timer.Stop();
			Assert.AreEqual(answers, pressed, "message boxes shown by " + what);
		}

		// Types into a bound text box and leaves it, as a user moving on to a button does.
		static void Type(Form form, string box, string text)
		{
			var control = (TextBox)PartsTests.Member(form, box);
			// Focusing the box before ValidateChildren lets the binding write the text back to its
			// source, as leaving the box would.
			control.Focus();
			control.Text = text;
			form.ValidateChildren();
		}

		/// <summary>
		/// Each row's fields are joined by spaces and the rows by "; ", so rows (1, 39) and (2, 17)
		/// give "1 39; 2 17". A statement with no result rows gives "", which lets this method also
		/// run CREATE, DROP and DELETE.
		/// </summary>
		static string Rows(string file, string sql)
		{
			using (var db = new SqliteConnection("Data Source=" + file))
			{
				db.Open();
				var rows = new List<string>();
				using (var reader = new SqliteCommand(sql, db).ExecuteReader())
					while (reader.Read())
						rows.Add(string.Join(" ", Enumerable.Range(0, reader.FieldCount).Select(i => Convert.ToString(reader[i]))));
				return string.Join("; ", rows);
			}
		}

		[Test]
		public void EmployeeEditIsSavedAndGoesUpAtTheNextSynchronize()
		{
			var form = Synchronized(new SmartDeviceApplication1.Replication(), "/program files/smartdeviceapplication1/TestDB1.sdf");
			var names = (ComboBox)PartsTests.Member(form, "cboName");
			Assert.AreEqual(5, names.Items.Count);
			Assert.AreEqual("Buchanan, Steven", names.Text);
			Type(form, "txtCity", "Leeds");
			Click(form, "btnSave", "Yes");
			Assert.AreEqual("Leeds", Rows(device, "SELECT City FROM Employees WHERE EmployeeID = 5"));
			// The save changes only the device. The publisher keeps the old city until the next
			// synchronize, which shows a single OK box.
			Assert.AreEqual("London", Rows(publisher, "SELECT City FROM Employees WHERE EmployeeID = 5"));
			Click(form, "btnSynchronize", "OK");
			Assert.AreEqual("Leeds", Rows(publisher, "SELECT City FROM Employees WHERE EmployeeID = 5"));
			form.Close();
		}

		[Test]
		public void EmployeeEditDiscardedIsGoneAtOnce()
		{
			var form = Synchronized(new SmartDeviceApplication1.Replication(), "/program files/smartdeviceapplication1/TestDB1.sdf");
			((ComboBox)PartsTests.Member(form, "cboName")).SelectedIndex = 2;
			Type(form, "txtCity", "Leeds");
			// Answering No to the save drops the edit, so both the text box and the row keep
			// Tacoma.
			Click(form, "btnSave", "No");
			Assert.AreEqual("Tacoma", ((TextBox)PartsTests.Member(form, "txtCity")).Text);
			Assert.AreEqual("Tacoma", Rows(device, "SELECT City FROM Employees WHERE EmployeeID = 2"));
			form.Close();
		}

		[Test]
		public void EmployeeSaveThatTheDatabaseRefusesIsShownAndSaveWithNoEmployeesAsks()
		{
			var form = Synchronized(new SmartDeviceApplication1.Replication(), "/program files/smartdeviceapplication1/TestDB1.sdf");
			Type(form, "txtCity", "Leeds");
			// The trigger makes every update of Employees abort. The save then shows an error box,
			// answered OK, and the row keeps London.
			Rows(device, "CREATE TRIGGER refuse BEFORE UPDATE ON Employees BEGIN SELECT RAISE(ABORT, 'refused'); END");
			Click(form, "btnSave", "Yes", "OK");
			Assert.AreEqual("London", Rows(device, "SELECT City FROM Employees WHERE EmployeeID = 5"));
			Rows(device, "DROP TRIGGER refuse; DELETE FROM Employees");
			Click(form, "btnSynchronize", "OK");
			Assert.AreEqual(0, ((ComboBox)PartsTests.Member(form, "cboName")).Items.Count);
			// With no employees loaded, the save still asks once and must show nothing after the
			// Yes.
			Click(form, "btnSave", "Yes");
			form.Close();
		}

		[Test]
		public void InventoryEditAfterACategoryChangeLandsInTheProductShownAlone()
		{
			var form = Synchronized(new Inventory.Replication(), "/program files/CF/Inventory/TestDB1.sdf");
			var categories = (ComboBox)PartsTests.Member(form, "cboCategory");
			var products = (ComboBox)PartsTests.Member(form, "cboProduct");
			Assert.AreEqual("Beverages", categories.Text);
			Assert.AreEqual(new[] { "Chai", "Chang", "Guarana Fantastica" }, products.Items.Cast<object>().Select(products.GetItemText));
			products.SelectedIndex = 2;
			// With no edit pending, a category change must show no message box at all.
			Answer("a category change", () => categories.SelectedIndex = 2);
			products.SelectedIndex = 1;
			Assert.AreEqual("Teatime Chocolate Biscuits", products.Text);
			Type(form, "txtUnitsInStock", "40");
			Click(form, "btnSave", "Yes");
			categories.SelectedIndex = 1;
			Assert.AreEqual("Aniseed Syrup", products.Text);
			Type(form, "txtReorderLevel", "21");
			Click(form, "btnSave", "Yes");
			// All seven rows must match as listed, including UnitsInStock 40 on product 19 and
			// ReorderLevel 21 on product 3.
			Assert.AreEqual("1 39 0 10; 2 17 40 25; 3 13 70 21; 4 53 0 0; 16 29 0 10; 19 40 0 5; 24 20 0 0",
				Rows(device, "SELECT ProductID, UnitsInStock, UnitsOnOrder, ReorderLevel FROM Products ORDER BY ProductID"));
			form.Close();
		}

		[Test]
		public void InventoryCancelDiscardsAnEdit()
		{
			var form = Synchronized(new Inventory.Replication(), "/program files/CF/Inventory/TestDB1.sdf");
			((ComboBox)PartsTests.Member(form, "cboProduct")).SelectedIndex = 1;
			Type(form, "txtUnitsOnOrder", "12");
			Click(form, "btnSave", "No");
			// Cancel asks once; with Yes, the text box shows the stored 40 again.
			Click(form, "btnCancel", "Yes");
			Assert.AreEqual("40", ((TextBox)PartsTests.Member(form, "txtUnitsOnOrder")).Text);
			// Nothing is left to save.
			Click(form, "btnSave");
			form.Close();
		}
	}
}
