/*
 * The jobs of 008_ChartDemoCS, 010_CChecker, 014_UseToolBar, 016_MessagingSample and 017_PPCReadCommPort, through the parts'
 * own classes; the forms' private members are reached by name.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using NUnit.Framework;
using Excel = Microsoft.Office.Interop.Excel;

namespace CsTests
{
	[TestFixture]
	public class PartsTests
	{
		/// <summary>
		/// Reads a field, not a property, public or not; with no such field GetField returns null
		/// and the call throws a NullReferenceException.
		/// </summary>
		internal static object Member(object target, string name)
		{
			return target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(target);
		}

		/// <summary>
		/// Walks up from the test directory to the first folder holding FrontEnd.slnx; past the
		/// filesystem root GetDirectoryName gives null and Path.Combine throws.
		/// </summary>
		static string Root()
		{
			var dir = TestContext.CurrentContext.TestDirectory;
			while (!File.Exists(Path.Combine(dir, "FrontEnd.slnx")))
				dir = Path.GetDirectoryName(dir);
			return dir;
		}

		/// <summary>
		/// Runs the message loop every 10 ms until done holds or time runs out, and returns either
		/// way, so the caller's assertion reports a timeout.
		/// </summary>
		static void Pump(Func<bool> done, int milliseconds)
		{
			var until = DateTime.Now.AddMilliseconds(milliseconds);
			while (!done() && DateTime.Now < until)
			{
				Application.DoEvents();
				Thread.Sleep(10);
			}
		}

		static void WaitForPort(int port)
		{
			// A SocketException means nothing listens yet; after 10 s it gives up without
			// throwing, and the test's first request then fails.
			Pump(() => { try { new System.Net.Sockets.TcpClient("127.0.0.1", port).Close(); return true; } catch (System.Net.Sockets.SocketException) { return false; } }, 10000);
		}

		[Test]
		public void ChartButtonFillsTheTenProductsAndChartsThem()
		{
			// The user file and NTLM_USER_FILE are set before the server starts, since the child
			// process takes this process's environment.
			string users = Path.Combine(Path.GetTempPath(), "test-ntlm-" + Process.GetCurrentProcess().Id);
			File.WriteAllText(users, "FRONTEND:" + Environment.UserName + ":northwind\n");
			Environment.SetEnvironmentVariable("NTLM_USER_FILE", users);
			var server = Process.Start(new ProcessStartInfo("mono", Path.Combine(Root(), "stubs/SqlServer/bin/Debug/net48/SqlServer.exe")) { UseShellExecute = false });
			try
			{
				WaitForPort(1433);
				// As Excel opens the workbook: Sheet1 holds cmdChart, the code-behind starts, Open is raised.
				var application = new Excel.Application();
				var workbook = application.AddWorkbook();
				var sheet = workbook.AddWorksheet("Sheet1");
				var button = new Microsoft.Vbe.Interop.Forms.CommandButton();
				sheet.AddOLEObject("cmdChart", button);
				var codeBehind = new ChartDemoCS.OfficeCodeBehind();
				codeBehind._Startup(application, workbook);
				workbook.RaiseOpen();
				// Clicked twice so that the single chart asserted below shows that a second click
				// does not add another.
				button.PerformClick();
				button.PerformClick();
				// Rows 5 to 14 hold the ten products, the range the chart must draw from.
				Assert.AreEqual("Cote de Blaye", sheet.Range("A5").Value);
				Assert.AreEqual(263.5m, Convert.ToDecimal(sheet.Range("B5").Value));
				Assert.AreEqual("Rossle Sauerkraut", sheet.Range("A14").Value);
				var charts = (Excel.ChartObjects)sheet.ChartObjects();
				Assert.AreEqual(1, charts.Count);
				Assert.AreEqual("$A$5:$B$14", ((Excel.ChartObject)charts.Item(1)).Chart.SourceData.Address);
			}
			finally
			{
				server.Kill();
				server.WaitForExit();
			}
		}

		// The site of 014 on the web host stand-in, as start.sh serves it; pages are fetched and posted
		// back with their hidden fields, as a browser does.
		static Process WebSite()
		{
			var host = Process.Start(new ProcessStartInfo("mono", Path.Combine(Root(), "stubs/WebHost/bin/Debug/net48/WebHost.exe") + " " + Path.Combine(Root(), "014_UseToolBar/src") + " 8091") { UseShellExecute = false });
			WaitForPort(8091);
			return host;
		}

		static string Send(CookieContainer cookies, string page, string previous = null, string fields = null)
		{
			// Without previous this is a GET; with it, a form POST of fields plus every hidden
			// input of previous, so the page sees a postback. The shared cookies keep the sign-in.
			var request = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:8091/" + page);
			request.CookieContainer = cookies;
			if (previous != null)
			{
				// Only hidden inputs written with type, name, id and value in this order are sent
				// back.
				foreach (Match hidden in Regex.Matches(previous, "<input type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
					fields += "&" + hidden.Groups[1].Value + "=" + Uri.EscapeDataString(hidden.Groups[2].Value);
				request.Method = "POST";
				request.ContentType = "application/x-www-form-urlencoded";
				using (var writer = new StreamWriter(request.GetRequestStream()))
					writer.Write(fields);
			}
			// GetResponse throws a WebException on an error status, so a failing page stops the
			// test here.
			using (var reader = new StreamReader(request.GetResponse().GetResponseStream()))
				return reader.ReadToEnd();
		}

		[Test]
		public void SiteSignsInAndShowsEachRoleItsToolbar()
		{
			var site = WebSite();
			try
			{
				var cookies = new CookieContainer();
				string page = Send(cookies, "mainpage.aspx");
				string login = "Login.aspx?ReturnUrl=%2fmainpage.aspx";
				StringAssert.Contains(">Bad Login<", Send(cookies, login, page, "TextBoxUserName=Morgan&TextBoxPassword=wrong&ButtonLogin=Login"));
				page = Send(cookies, login, page, "TextBoxUserName=Morgan&TextBoxPassword=morgan-pw&ButtonLogin=Login");
				StringAssert.Contains("id=\"AdministratorsToolbar\"", page);
				StringAssert.IsMatch("id=\"AdministratorsToolbar\"[^>]* style=\"[^\"]*POSITION: absolute; TOP: 85px", page);
				// The Toolbar stub names each input after the toolbar and the item's index, so
				// AdministratorsToolbar_1 is its second item; a button with a posted value counts
				// as clicked.
				page = Send(cookies, "mainpage.aspx", page, "AdministratorsToolbar_1=Add+Users");
				StringAssert.Contains(">Adding Users...<", page);
				StringAssert.Contains(">Doing news...<", Send(cookies, "mainpage.aspx", page, "UsersToolbar_1=News"));

				// A fresh cookie container drops Morgan's sign-in, so Jordan signs in as a new
				// visitor; the login page is fetched first for its hidden fields.
				cookies = new CookieContainer();
				page = Send(cookies, login, Send(cookies, login), "TextBoxUserName=Jordan&TextBoxPassword=jordan-pw&ButtonLogin=Login");
				StringAssert.Contains("id=\"UsersToolbar\"", page);
				StringAssert.DoesNotContain("AdministratorsToolbar", page);
			}
			finally
			{
				site.Kill();
				site.WaitForExit();
			}
		}

		[Test]
		public void FontsPageRendersTheTextWithTheChosenOptions()
		{
			var site = WebSite();
			try
			{
				var cookies = new CookieContainer();
				string login = "Login.aspx?ReturnUrl=%2fmainpage.aspx";
				string page = Send(cookies, login, Send(cookies, login), "TextBoxUserName=Taylor&TextBoxPassword=taylor-pw&ButtonLogin=Login");
				page = Send(cookies, "mainpage.aspx", page, "UsersToolbar_4=Fonts");
				StringAssert.Contains("id=\"OptionsToolbar\"", page);
				// By the Toolbar stub's rules, a posted value becomes a text box's text, any value
				// selects a check button and leaving one out clears it, and a number picks an
				// index in a check group or drop-down; %26 and + decode to '&' and a space.
				page = Send(cookies, "fontplay.aspx", page, "OptionsToolbar_1=Fish+%26+Chips&OptionsToolbar_3=0&OptionsToolbar_5=on&OptionsToolbar_7=on&OptionsToolbar_10=1");
				StringAssert.Contains("<FONT size=5 color=\"Red\"><b><u>Fish &amp; Chips</FONT>", page);
			}
			finally
			{
				site.Kill();
				site.WaitForExit();
			}
		}

		[Test]
		public void CheckerPrintsParametersResultAndException()
		{
			var output = new StringWriter();
			Console.SetOut(output);
			// The single newline answers the closing Press Enter prompt, so Main returns instead
			// of waiting on the console.
			Console.SetIn(new StringReader("\n"));
			try
			{
				Assert.AreEqual(0, CChecker.CCC.Main(new string[0]));
			}
			finally
			{
				// Standard output goes back to the real console, flushed on each write, so later
				// output does not land in the StringWriter.
				Console.SetOut(new StreamWriter(Console.OpenStandardOutput()) { AutoFlush = true });
			}
			Assert.AreEqual("param1 value 3:\r\nparam2 value 5:\r\nreturn value 0:\r\n" +
				"int32 CChecker.CCC::Test( int32, int32 ) has returned 0\r\nException!\nPress Enter to exit...\n", output.ToString());
		}

		[Test]
		public void MessagingFormComputesEachOperation()
		{
			// The receiver sets the result box on the form's own thread.
			Control.CheckForIllegalCrossThreadCalls = true;
			var form = new MessagingSample.Form1();
			form.Show();
			((TextBox)Member(form, "txtX")).Text = "6";
			((TextBox)Member(form, "txtY")).Text = "3";
			// With x = 6 and y = 3, the buttons, in the order form.Controls gives them, must show
			// 6 + 3, 6 - 3, 6 * 3 and 6 / 3.
			string[] expected = { "9", "3", "18", "2" };
			int i = 0;
			foreach (Control control in form.Controls)
				if (control is Button)
				{
					// Cleared first so that the wait below ends only when this click's result
					// arrives.
					form.ResultBox.Text = "";
					((Button)control).PerformClick();
					Pump(() => form.ResultBox.Text != "", 3000);
					Assert.AreEqual(expected[i++], form.ResultBox.Text, control.Text);
				}
			((TextBox)Member(form, "txtY")).Text = "0";
			((TextBox)Member(form, "txtX")).Text = "1";
			// form.Controls[6] is taken as the divide button; the box still shows 2 from the loop,
			// so the wait ends when that text changes.
			var divide = (Button)form.Controls[6];
			divide.PerformClick();
			Pump(() => form.ResultBox.Text != "2", 3000);
			// The expected 1 / 0 is positive infinity, compared through ToString so the current
			// culture's spelling of it is used.
			Assert.AreEqual(double.PositiveInfinity.ToString(), form.ResultBox.Text);
			// Not a number: the receiver's failure leaves the result empty and the form running.
			form.ResultBox.Text = "";
			((TextBox)Member(form, "txtX")).Text = "six";
			divide.PerformClick();
			// A failure brings no change to wait for, so the message loop runs for the full second
			// before the check.
			Pump(() => false, 1000);
			Assert.AreEqual("", form.ResultBox.Text);
			Assert.IsTrue(form.Visible);
			form.Close();
		}

		[Test]
		public void ReadCommPortShowsNmeaFromTheReceiver()
		{
			// socat makes a pty at link and runs the GPS receiver stub on its other end with
			// track.txt; COREDLL_COM5 names that link and is set before the form opens COM5.
			string link = Path.Combine(Path.GetTempPath(), "test-COM5-" + Process.GetCurrentProcess().Id);
			string receiver = Path.Combine(Root(), "stubs/GpsReceiver/bin/Debug/net48");
			Environment.SetEnvironmentVariable("COREDLL_COM5", link);
			var socat = Process.Start(new ProcessStartInfo("socat", "pty,link=" + link + ",raw,echo=0 \"exec:mono " + receiver + "/GpsReceiver.exe " + receiver + "/track.txt\"") { UseShellExecute = false });
			try
			{
				Pump(() => File.Exists(link), 5000);
				var form = new PPCReadCommPort.Form1();
				form.Show();
				var label = (Label)Member(form, "label1");
				((Button)Member(form, "btnOpenFile")).PerformClick();
				StringAssert.StartsWith("opened COM5:", label.Text);
				// A rate that the pty does not take is still the port's rate from then on.
				((TextBox)Member(form, "textBox2")).Text = "14400";
				((Button)Member(form, "btnConfigure")).PerformClick();
				((TextBox)Member(form, "textBox2")).Text = "4800";
				((Button)Member(form, "btnConfigure")).PerformClick();
				Assert.AreEqual("was: 14400 baud, setting to: 4800 baud.", label.Text);
				// The read loop runs until Close Port; a timer looks at the label twenty times, then presses it.
				var seen = new System.Collections.Generic.List<string>();
				var timer = new System.Windows.Forms.Timer { Interval = 100 };
				timer.Tick += (s, e) => { seen.Add(label.Text); if (seen.Count == 20) { timer.Stop(); ((Button)Member(form, "btnCloseFile")).PerformClick(); } };
				timer.Start();
				((Button)Member(form, "btnReadFile")).PerformClick();
				// Twenty ticks at 100 ms take about two seconds; at least 16 of the 20 label texts
				// must hold a comma, as NMEA sentences do, and the message lists every text seen.
				Assert.That(seen.FindAll(text => text.Contains(",")).Count, Is.GreaterThanOrEqualTo(16), string.Join("|", seen));
				Assert.AreEqual("Closed COM5: Successfully", label.Text);
				form.Close();
			}
			finally
			{
				socat.Kill();
			}
		}
	}
}
