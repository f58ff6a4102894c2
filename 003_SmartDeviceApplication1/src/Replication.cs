/*
 * Loads the Employees table from a local SQL Server CE file into a DataSet, binds the name list
 * and address text boxes to it, and writes edited address fields back through a parameterized
 * update command. The first fill creates the table and the bindings. Later refills clear and reuse
 * that same table, so the bindings stay attached. Saving commits the current row's pending edit,
 * then either writes all modified rows to the file or rolls every change back. Synchronizing runs
 * merge replication against the same file path, offering to create the database first, and then
 * refills the table.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlServerCe;
using System.IO;


namespace SmartDeviceApplication1
{
	/// <summary>
	/// Employee address editor with merge replication.
	/// </summary>
	public class Replication : System.Windows.Forms.Form
	{
		/// <summary>
		/// Shared DataSet holding the Employees table; the combo box and text boxes bind to this
		/// table, so it is refilled in place rather than replaced.
		/// </summary>
		private System.Data.DataSet oDs=null;
		/// <summary>
		/// One adapter serves both fills and saves; its select and update commands both use oCn.
		/// </summary>
		private System.Data.SqlServerCe.SqlCeDataAdapter oDA=null;
		/// <summary>
		/// Path of the local database file, used in the connection string, as the subscriber's data
		/// source, and for the existence check before synchronizing.
		/// </summary>
		private String sDataSource; 
		private SqlCeConnection oCn=null;
		private System.Windows.Forms.Button btnSynchronize;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.ComboBox cboName;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Button btnExit;
		private System.Windows.Forms.MainMenu mnuMain;
		private System.Windows.Forms.Label lblAddress;
		private System.Windows.Forms.TextBox txtAddress;
		private System.Windows.Forms.Label lblCity;
		private System.Windows.Forms.Label lblRegion;
		private System.Windows.Forms.Label lblPostalCode;
		private System.Windows.Forms.TextBox txtPostalCode;
		private System.Windows.Forms.Label lblCountry;
		private System.Windows.Forms.TextBox txtCountry;
		private System.Windows.Forms.TextBox txtCity;
		private System.Windows.Forms.TextBox txtRegion;


		public Replication()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			//Open up a database and select the Employees table
			oDs = new DataSet();

			sDataSource = @"\program files\smartdeviceapplication1\TestDB1.sdf";

			oCn = new SqlCeConnection("Data Source = " + sDataSource);
			// FullName joins last and first name, so LastName "Lee" and FirstName "Ann" show as
			// "Lee, Ann"; it is for display only and the update command never writes it.
			String strCmd = "SELECT EmployeeID, LastName + ', ' + FirstName AS FullName,  Address, City, Region, PostalCode, Country  FROM Employees ORDER BY LastName, FirstName";
			oDA = new SqlCeDataAdapter();
			oDA.SelectCommand = new SqlCeCommand(strCmd);
			oDA.SelectCommand.Connection = oCn;
			oDA.UpdateCommand = new SqlCeCommand();
			oDA.UpdateCommand.Connection = oCn;
			// The positional ? placeholders are filled in the order parameters are added below, so
			// that order must match the column order in this statement.
			oDA.UpdateCommand.CommandText = "UPDATE Employees SET Address = ?, City = ?, Region = ?, PostalCode = ?, Country = ? WHERE EmployeeID = ?";
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@Address", System.Data.SqlDbType.NVarChar, 60, "Address"));
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@City", System.Data.SqlDbType.NVarChar, 15, "City"));
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@Region", System.Data.SqlDbType.NVarChar, 15, "Region"));
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@PostalCode", System.Data.SqlDbType.NVarChar, 10, "PostalCode"));
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@Country", System.Data.SqlDbType.NVarChar, 15, "Country"));
			// EmployeeID is read from the Original row version, so the WHERE clause matches the
			// row as it was loaded.
			oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@Original_EmployeeID", System.Data.SqlDbType.Int, 4, false, ((System.Byte)(0)), ((System.Byte)(0)), "EmployeeID", System.Data.DataRowVersion.Original, null));
		}

		private void Replication_Load(object sender, System.EventArgs e)
		{
			// Builds the table and the bindings on the first call.
			GetEmployees();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnSynchronize = new System.Windows.Forms.Button();
			this.btnSave = new System.Windows.Forms.Button();
			this.lblAddress = new System.Windows.Forms.Label();
			this.txtAddress = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.cboName = new System.Windows.Forms.ComboBox();
			this.btnExit = new System.Windows.Forms.Button();
			this.mnuMain = new System.Windows.Forms.MainMenu();
			this.lblCity = new System.Windows.Forms.Label();
			this.txtCity = new System.Windows.Forms.TextBox();
			this.lblRegion = new System.Windows.Forms.Label();
			this.txtRegion = new System.Windows.Forms.TextBox();
			this.lblPostalCode = new System.Windows.Forms.Label();
			this.txtPostalCode = new System.Windows.Forms.TextBox();
			this.lblCountry = new System.Windows.Forms.Label();
			this.txtCountry = new System.Windows.Forms.TextBox();
			// 
			// btnSynchronize
			// 
			this.btnSynchronize.Location = new System.Drawing.Point(8, 216);
			this.btnSynchronize.Size = new System.Drawing.Size(88, 20);
			this.btnSynchronize.Text = "Synchronize";
			this.btnSynchronize.Click += new System.EventHandler(this.btnSynchronize_Click);
			// 
			// btnSave
			// 
			this.btnSave.Enabled = false;
			this.btnSave.Location = new System.Drawing.Point(8, 192);
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// lblAddress
			// 
			this.lblAddress.Location = new System.Drawing.Point(12, 44);
			this.lblAddress.Size = new System.Drawing.Size(54, 20);
			this.lblAddress.Text = "Address:";
			this.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtAddress
			// 
			this.txtAddress.Location = new System.Drawing.Point(70, 40);
			this.txtAddress.Size = new System.Drawing.Size(160, 22);
			this.txtAddress.Text = "";
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(12, 13);
			this.lblName.Size = new System.Drawing.Size(54, 20);
			this.lblName.Text = "Name: ";
			this.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboName
			// 
			this.cboName.Location = new System.Drawing.Point(69, 11);
			this.cboName.Size = new System.Drawing.Size(163, 22);
			// 
			// btnExit
			// 
			this.btnExit.Location = new System.Drawing.Point(160, 240);
			this.btnExit.Text = "Exit";
			this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
			// 
			// lblCity
			// 
			this.lblCity.Location = new System.Drawing.Point(12, 64);
			this.lblCity.Size = new System.Drawing.Size(54, 20);
			this.lblCity.Text = "City:";
			this.lblCity.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtCity
			// 
			this.txtCity.Location = new System.Drawing.Point(70, 64);
			this.txtCity.Size = new System.Drawing.Size(160, 22);
			this.txtCity.Text = "";
			// 
			// lblRegion
			// 
			this.lblRegion.Location = new System.Drawing.Point(12, 88);
			this.lblRegion.Size = new System.Drawing.Size(54, 20);
			this.lblRegion.Text = "Region:";
			this.lblRegion.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtRegion
			// 
			this.txtRegion.Location = new System.Drawing.Point(70, 88);
			this.txtRegion.Size = new System.Drawing.Size(160, 22);
			this.txtRegion.Text = "";
			// 
			// lblPostalCode
			// 
			this.lblPostalCode.Location = new System.Drawing.Point(12, 112);
			this.lblPostalCode.Size = new System.Drawing.Size(54, 20);
			this.lblPostalCode.Text = "Zip:";
			this.lblPostalCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtPostalCode
			// 
			this.txtPostalCode.Location = new System.Drawing.Point(70, 112);
			this.txtPostalCode.Size = new System.Drawing.Size(160, 22);
			this.txtPostalCode.Text = "";
			// 
			// lblCountry
			// 
			this.lblCountry.Location = new System.Drawing.Point(12, 136);
			this.lblCountry.Size = new System.Drawing.Size(54, 20);
			this.lblCountry.Text = "Country:";
			this.lblCountry.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// txtCountry
			// 
			this.txtCountry.Location = new System.Drawing.Point(70, 136);
			this.txtCountry.Size = new System.Drawing.Size(160, 22);
			this.txtCountry.Text = "";
			// 
			// Replication
			// 
			this.BackColor = System.Drawing.Color.LightSteelBlue;
			this.Controls.Add(this.lblCountry);
			this.Controls.Add(this.txtCountry);
			this.Controls.Add(this.lblPostalCode);
			this.Controls.Add(this.txtPostalCode);
			this.Controls.Add(this.lblRegion);
			this.Controls.Add(this.txtRegion);
			this.Controls.Add(this.lblCity);
			this.Controls.Add(this.txtCity);
			this.Controls.Add(this.btnExit);
			this.Controls.Add(this.cboName);
			this.Controls.Add(this.btnSynchronize);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.lblAddress);
			this.Controls.Add(this.txtAddress);
			this.Controls.Add(this.lblName);
			this.Menu = this.mnuMain;
			this.Text = "Merge Replication";
			this.Load += new System.EventHandler(this.Replication_Load);
		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main() 
		{
			Application.Run(new Replication());
		}

		private void btnSynchronize_Click(object sender, System.EventArgs e)
		{
			SqlCeReplication repl=null;
			
			try
			{
				Cursor.Current = Cursors.WaitCursor;				
				// Disabled so a second synchronization cannot start while this one runs; the
				// finally block re-enables it.
				btnSynchronize.Enabled = false;
				repl = new SqlCeReplication();
				// credentials for Publisher 
				repl.Publisher = "replserver.example"; 
				repl.PublisherLogin = System.Configuration.ConfigurationManager.AppSettings["PublisherLogin"]; 
				repl.PublisherPassword = System.Configuration.ConfigurationManager.AppSettings["PublisherPassword"];		
				// SQL Server CE Server Agent URL and credentials 
				repl.InternetUrl = "http://replserver.example/sqlce/sscesa20.dll";
				repl.InternetLogin = "iusr_replserver";       
				// Publisher and Subscriber database information 
				repl.Subscriber = "CESubscriberTest";
				repl.Publication = "NorthwindPub";
				repl.PublisherDatabase = "Northwind";
				// The subscriber is the same file the form reads, so synchronizing changes the
				// data that GetEmployees reloads.
				repl.SubscriberConnectionString = "Provider=Microsoft.SQLSERVER.OLEDB.CE.2.0;Data Source=" + sDataSource;
				// --Invoke the Synchronize method to upload and download changes. 
				while (!File.Exists(sDataSource))
				{
					// Loops until the file exists. Yes asks replication to create the database and
					// subscription, then the check repeats. No returns without synchronizing, and
					// the finally block still runs.
					if (MessageBox.Show("The file " + sDataSource + " does not exist, do you want to create it?", "Merge",MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)==DialogResult.Yes)
					{
						repl.AddSubscription(AddOption.CreateDatabase);
						this.Refresh();
					}
					else
						return;
				}
				// Uploads local changes and downloads publisher changes into the subscriber file.
				repl.Synchronize(); 				
				// Refills the table so the bound controls show the merged data.
				GetEmployees();
				MessageBox.Show("Synchronization Complete: \nPublisher changes = " + repl.PublisherChanges.ToString() +
					"\nPublisher conflicts = " + repl.PublisherConflicts.ToString() + 
					"\nSubscriber changes = " + repl.SubscriberChanges.ToString(),"Replication",
					MessageBoxButtons.OK,MessageBoxIcon.Asterisk,MessageBoxDefaultButton.Button1);  						  
			}
			catch(SqlCeException err)
			{
				// NativeError adds the engine's numeric error code to the message.
				MessageBox.Show("Message: " + err.Message + "\nNative Error: " + err.NativeError.ToString(),
					"Replication",MessageBoxButtons.OK,MessageBoxIcon.Warning,MessageBoxDefaultButton.Button1);
			}			
			catch(Exception err)
			{
				MessageBox.Show(err.Message, "Replication");
			}  
			finally
			{
				// Ensure we dispose so we are not left pointing to the database
				// preventing replication.
				repl.Dispose();
				btnSynchronize.Enabled = true;
				Cursor.Current = Cursors.Default;
			}

		}

		private void GetEmployees()
		{
			try
			{
				// A missing table means this is the first call: Fill creates the table, then the
				// controls are bound to it, and this is the only place the bindings are added.
				if (oDs.Tables["Employees"]==null)
				{
					oDA.Fill(oDs,"Employees");     
					cboName.DataSource = oDs.Tables["Employees"]; 
					cboName.DisplayMember = "FullName"; 
					cboName.ValueMember = "EmployeeID"; 
					txtAddress.DataBindings.Add("Text", oDs.Tables["Employees"],"Address"); 
					txtCity.DataBindings.Add("Text", oDs.Tables["Employees"],"City"); 
					txtRegion.DataBindings.Add("Text", oDs.Tables["Employees"],"Region"); 
					txtPostalCode.DataBindings.Add("Text", oDs.Tables["Employees"],"PostalCode"); 
					txtCountry.DataBindings.Add("Text", oDs.Tables["Employees"],"Country"); 
				}
				else
				{
					// Later calls clear the rows but keep the table object, so the combo box data
					// source and text box bindings stay valid while Fill adds fresh rows.
					oDs.Clear(); 
					oDA.Fill(oDs,"Employees"); 
				}
				// Save is enabled only after a fill succeeds; any exception leaves it disabled.
				btnSave.Enabled = true; 		
			}
			catch (SqlCeException)
			{
				btnSave.Enabled = false; 		
			}
			catch (Exception)
			{
				btnSave.Enabled = false; 		
			}

		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{	
			// The binding position is the row currently shown; ending its edit pushes pending text
			// box changes into the row, so Update or RejectChanges sees them.
			// With no rows shown the position is -1 and there is no edit to end.
			int iPos = this.BindingContext[oDs.Tables["Employees"]].Position; 
			if (iPos >= 0)
				oDs.Tables["Employees"].Rows[iPos].EndEdit(); 		
			if (MessageBox.Show("Are you sure you want to save? Pressing No will discard all changes.", "Northwind",MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)==DialogResult.Yes)
			{		
				try 
				{ 
					// Update runs the update command for each modified row, and AcceptChanges then
					// marks all rows unchanged.
					oDA.Update(oDs,"Employees"); 
					oDs.AcceptChanges(); 
				}
				catch (SqlCeException err)
				{
					MessageBox.Show(err.Message);
				}
				catch (Exception err)
				{
					MessageBox.Show(err.Message);
				}
				catch
				{} 
			}
			else 
			{
				try 
				{ 
					// Restores every row in the DataSet to its last accepted values, not just the
					// current row.
					oDs.RejectChanges(); 
					// The text boxes show the restored values at once.
					((CurrencyManager)this.BindingContext[oDs.Tables["Employees"]]).Refresh();
				}
				catch (SqlCeException err2)
				{ 
					MessageBox.Show(err2.Message); 
				}
				catch (Exception err3)
				{ 
					MessageBox.Show(err3.Message); 
				}

			}
		}

		private void btnExit_Click(object sender, System.EventArgs e)
		{
			// This form is the one passed to Application.Run, so closing it ends the application.
			this.Close();
			this.Dispose();
		}
	}
}
