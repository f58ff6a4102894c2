/*
 * Loads a joined product and category result from a local SQL Server Compact file into an
 * in-memory DataSet. It shows the rows for the chosen category through a DataView that the product
 * combo and four text boxes are bound to, and writes edits back with a parameterized UPDATE. One
 * connection and one adapter, both built in the constructor, serve all data access. Load ignores
 * errors, so a missing database leaves an empty screen until Synch creates the file through a
 * subscription, synchronizes and reloads. Filling the category list selects the first entry, which
 * raises the event that builds the first product view.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Text;
using System.Windows.Forms;
using System.Drawing;

namespace Inventory
{
	/// <summary>
	/// Merge replication sample.
	/// </summary>
	public class Replication : System.Windows.Forms.Form
	{
		/// <summary>
		/// Local database path, used for the connection, for the existence check in Synch and for
		/// the subscriber connection string, so all three point at the same file.
		/// </summary>
		private string m_sDataSource;
		/// <summary>
		/// Holds one "Products" table filled from the join; the bindings and the Save and Cancel
		/// handlers all work on it.
		/// </summary>
		private System.Data.DataSet m_oDs = null;
		private System.Data.SqlServerCe.SqlCeDataAdapter m_oDA = null;
		private System.Data.SqlServerCe.SqlCeConnection m_oCn = null;
		/// <summary>
		/// The one view of the Products table that the product combo and the text boxes are bound
		/// to; a category change only changes its RowFilter.
		/// </summary>
		private System.Data.DataView m_oDv = null;
		private System.Windows.Forms.Button btnSynchronize;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnExit;
		private System.Windows.Forms.MainMenu mnuMain;
		private System.Windows.Forms.Label lblProductName;
		private System.Windows.Forms.Label lblUnitPrice;
		private System.Windows.Forms.Label lblCategory;
		private System.Windows.Forms.ComboBox cboCategory;
		private System.Windows.Forms.Label lblUnitsInStock;
		private System.Windows.Forms.TextBox txtUnitsInStock;
		private System.Windows.Forms.ComboBox cboProduct;
		private System.Windows.Forms.Label lblUnitsOnOrder;
		private System.Windows.Forms.TextBox txtUnitsOnOrder;
		private System.Windows.Forms.Label lblReorderLevel;
		private System.Windows.Forms.TextBox txtReorderLevel;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox txtUnitPrice;

		public Replication()
		{
			InitializeComponent();
			m_oDs = new System.Data.DataSet();
			m_sDataSource = @"\program files\CF\Inventory\TestDB1.sdf";
			m_oCn = new SqlCeConnection("Data Source = " + m_sDataSource);

			// Setup SqlCeDataAdapter
			string sQuery = "SELECT p.ProductID, c.CategoryID, c.CategoryName, p.ProductName, "+
				" p.UnitPrice, p.UnitsInStock, p.UnitsOnOrder, p.ReorderLevel " + 
				" FROM Products p INNER JOIN Categories c ON p.CategoryID = c.CategoryID " + 
				" ORDER BY c.CategoryName, p.ProductName";
			// CategoryID and CategoryName come along from the join so FilterProducts can filter in
			// memory without another query; only Products columns are written back.
			m_oDA = new SqlCeDataAdapter();
			m_oDA.SelectCommand = new SqlCeCommand(sQuery);
			m_oDA.SelectCommand.Connection = m_oCn;
			
			// Setup the UPDATE command
			string sUpdateCommand = "UPDATE Products SET UnitPrice = ?, UnitsInStock = ?, UnitsOnOrder = ?, ReorderLevel = ? WHERE ProductID = ?";

			// Only the four editable columns are written. The ? markers are positional, so
			// parameters must be added in marker order: price, the three counts, then the key.
			m_oDA.UpdateCommand = new SqlCeCommand(sUpdateCommand);
			m_oDA.UpdateCommand.Connection = m_oCn;
			// Each parameter takes its value from the DataSet column named last. Sizes 8, 2 and 4
			// are the byte widths of Money, SmallInt and Int.
			m_oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@UnitPrice", SqlDbType.Money, 8, "UnitPrice"));			
			m_oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@UnitsInStock", SqlDbType.SmallInt, 2, "UnitsInStock"));			
			m_oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@UnitsOnOrder", SqlDbType.SmallInt, 2, "UnitsOnOrder"));			
			m_oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@ReorderLevel", SqlDbType.SmallInt, 2, "ReorderLevel"));			
			// ProductID is read from DataRowVersion.Original, so the WHERE clause matches the row
			// by the key it had when loaded.
			m_oDA.UpdateCommand.Parameters.Add(new SqlCeParameter("@ProductID", SqlDbType.Int, 4, false, Convert.ToByte(0), Convert.ToByte(0), "ProductID", DataRowVersion.Original, null));
		}

		private void Replication_Load(object sender, System.EventArgs e)
		{
			// Passing true swallows load errors, so the form still opens when the database file
			// does not exist yet.
			this.LoadData(true);
		}

		private void btnSynchronize_Click(object sender, System.EventArgs e)
		{
			SqlCeReplication sqlcRepl = null;
			try
			{
				// Disabling the button keeps a second click from starting another sync while this
				// one runs; finally restores the button and the cursor.
				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
				this.btnSynchronize.Enabled = false;
				sqlcRepl = new SqlCeReplication();

				// Set the required properties for the SqlCeReplication object:
				// Http mode
				sqlcRepl.Publisher = "publisher.example";
				sqlcRepl.PublisherLogin = System.Configuration.ConfigurationManager.AppSettings["PublisherLogin"];
				sqlcRepl.PublisherPassword = System.Configuration.ConfigurationManager.AppSettings["PublisherPassword"];
				sqlcRepl.InternetUrl = "http://publisher.example/sqlce/sscesa20.dll";
				sqlcRepl.InternetLogin = "iusr_publisher";
				sqlcRepl.InternetPassword = "";

				sqlcRepl.Subscriber = "CESubscriberTest";
				sqlcRepl.Publication = "NorthwindPub";
				sqlcRepl.PublisherDatabase = "Northwind";
				sqlcRepl.SubscriberConnectionString = "Provider=Microsoft.SQLSERVER.OLEDB.CE.2.0;Data Source=" + m_sDataSource;

				// Starts as Yes so that, when the file already exists, the loop is skipped and
				// sync goes ahead.
				DialogResult rlt = DialogResult.Yes;
				// Re-checks after each create attempt, so the user is asked again while the file
				// is still absent. Answering No leaves rlt as No and skips the sync.
				while (!System.IO.File.Exists(this.m_sDataSource))
				{
					string sMsg = "The database file " + m_sDataSource + 
						" does not exist, do you want to create it?";
					rlt = MessageBox.Show(sMsg, "Create DB", MessageBoxButtons.YesNo, 
						MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
					if (rlt == DialogResult.Yes)
					{
						sqlcRepl.AddSubscription(AddOption.CreateDatabase);
						this.Refresh();
					}
					else
						break;
				}		

				if (rlt == DialogResult.Yes)
				{
					// The reload passes false so load failures reach the catches below. LoadData
					// wraps them in Exception, so they land in the general catch, not the
					// SqlCeException one.
					sqlcRepl.Synchronize();
					this.LoadData(false);

					string sMsg;
					sMsg = "Synchronization Complete: \n" + 
						"Publisher changes = " + sqlcRepl.PublisherChanges.ToString() + 
						"\nPublisher conflicts = " + sqlcRepl.PublisherConflicts.ToString() + 
						"\nSubscriber changes = " + sqlcRepl.SubscriberChanges.ToString();

					MessageBox.Show(sMsg);
				}
			}
			catch(SqlCeException exSql)
			{
				this.ShowSqlCeErrors(exSql);	
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
			finally
			{
				// sqlcRepl is still null if its constructor threw, hence the check; otherwise it
				// is disposed whether sync succeeded or not.
				if (sqlcRepl != null)
					sqlcRepl.Dispose();
				this.btnSynchronize.Enabled = true;
				System.Windows.Forms.Cursor.Current = Cursors.Default;
			}
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Commit changes in bound TextBoxs, to the product shown
			this.BindingContext[m_oDv].EndCurrentEdit();

			if (m_oDs.HasChanges())
			{
				string sMsg = "Are you sure you want to save?";
				DialogResult rlt = DialogResult.Yes;
				rlt = MessageBox.Show(sMsg, "Inventory", MessageBoxButtons.YesNo, 
					MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
				if (rlt == DialogResult.Yes)
				{
					try
					{
						// Sends an UPDATE for each modified row. If it throws, AcceptChanges is
						// skipped and the rows stay marked as changed, so Save can be retried or
						// Cancel can discard them.
						m_oDA.Update(m_oDs, "Products");
						m_oDs.AcceptChanges();
					}
					catch(SqlCeException exSql)
					{
						this.ShowSqlCeErrors(exSql);	
					}
					catch(Exception ex)
					{
						MessageBox.Show(ex.Message);
					}
				}
			}
		}

		private void btnExit_Click(object sender, System.EventArgs e)
		{
			// Closes the form and then releases its resources.
			this.Close();
			this.Dispose();			
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			try
			{
				// RejectChanges restores every row in the DataSet to its last accepted values, in
				// all categories, not just the one shown.
				if (m_oDs.HasChanges())
				{
					string sMsg = "Are you sure you want to cancel all changes?";
					DialogResult rlt = DialogResult.Yes;
					rlt = MessageBox.Show(sMsg, "Inventory", MessageBoxButtons.YesNo, 
						MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);
					if (rlt == DialogResult.Yes)
					{
						m_oDs.RejectChanges();
						// The text boxes show the restored values at once.
						((CurrencyManager)this.BindingContext[m_oDv]).Refresh();
					}
				}
			}
			catch(SqlCeException exSql)
			{
				this.ShowSqlCeErrors(exSql);	
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message);
			}			
		}

		private void cboCategory_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try 
			{
				// FilterProducts wraps its failures in a plain Exception, so their message is
				// shown by the general catch.
				this.FilterProducts();
			}
			catch(SqlCeException exSql)
			{
				this.ShowSqlCeErrors(exSql);	
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// Products must be filled before categories. Selecting the first category raises
		/// SelectedIndexChanged, which filters the Products table. When bIgnoreErrors is false,
		/// failures are rethrown wrapped in Exception.
		/// </summary>
		private void LoadData(bool bIgnoreErrors)
		{
			try
			{
				this.GetProducts();
				this.GetCategories();
			}
			catch (SqlCeException exSql)
			{
				if (!bIgnoreErrors)
					throw new Exception(exSql.Message, exSql);
			}
			catch (Exception ex)
			{
				if (!bIgnoreErrors)
					throw new Exception(ex.Message, ex);
			}
		}

		private void GetCategories()
		{
			try
			{
				// Categories go straight from a reader into the combo rather than through the
				// DataSet. The connection is opened and closed by hand here, unlike the adapter
				// calls.
				SqlCeCommand oCmd = new SqlCeCommand("SELECT CategoryID, CategoryName " + 
					"FROM Categories ORDER BY CategoryName", this.m_oCn);
				this.m_oCn.Open();
				SqlCeDataReader oDR = oCmd.ExecuteReader();
				this.cboCategory.Items.Clear();
				while (oDR.Read() == true)
					this.cboCategory.Items.Add(new Category((string)oDR["CategoryName"], (int)oDR["CategoryID"]));
				oDR.Close();
				this.m_oCn.Close();
				// Raises SelectedIndexChanged and so builds the product view. With no category
				// rows, index 0 is out of range and the resulting exception is rethrown wrapped.
				this.cboCategory.SelectedIndex = 0;
			}
			catch (SqlCeException exSql)
			{
				throw new Exception(exSql.Message, exSql);
			}
			catch (Exception ex)
			{
				throw new Exception(ex.Message, ex);
			}			
		}

		private void GetProducts()
		{
			try
			{
				// The first load creates the table. Later loads clear every table and refill it
				// rather than appending a second copy of the rows; any unsaved edits are lost.
				if (this.m_oDs.Tables["Products"] == null)
					this.m_oDA.Fill(this.m_oDs, "Products");
				else
				{
					this.m_oDs.Clear();
					this.m_oDA.Fill(this.m_oDs, "Products");
				}
			}
			catch (SqlCeException exSql)
			{
				throw new Exception(exSql.Message, exSql);
			}
			catch (Exception ex)
			{
				throw new Exception(ex.Message, ex);
			}			
		}

		private void FilterProducts() 
		{
			try
			{
				// For example, CategoryID 3 gives the row filter "CategoryID = 3". The view is
				// sorted by ProductName and shows current rows only, so deleted rows are hidden.
				Category oCategory = (Category) this.cboCategory.SelectedItem;
				string sFilter = "CategoryID = " + Convert.ToString(oCategory.CategoryID);
				// The view is made and bound once; later categories only change its filter, so
				// no earlier view or binding is left to take the edits.
				// The position goes back to the first product first, as a shorter list would
				// leave it outside.
				if (this.m_oDv != null)
				{
					this.BindingContext[this.m_oDv].Position = 0;
					this.m_oDv.RowFilter = sFilter;
				}
				else
				{
					DataView dv = new DataView(this.m_oDs.Tables["Products"], sFilter,
						"ProductName", DataViewRowState.CurrentRows);
					this.m_oDv = dv;

					this.cboProduct.DataSource = dv;
					this.cboProduct.DisplayMember = "ProductName";
					this.cboProduct.ValueMember = "ProductID";

					// The combo and the text boxes share dv and so one position: choosing a product
					// moves the text boxes to that row.
					this.txtUnitPrice.DataBindings.Add("Text", dv, "UnitPrice");
					this.txtUnitsInStock.DataBindings.Add("Text", dv, "UnitsInStock");		
					this.txtUnitsOnOrder.DataBindings.Add("Text", dv, "UnitsOnOrder");		
					this.txtReorderLevel.DataBindings.Add("Text", dv, "ReorderLevel");
				}
		
				// In a category with no products this throws, and the catches disable editing.
				this.cboProduct.SelectedIndex = 0;

				this.txtReorderLevel.Enabled = true;
				this.txtUnitPrice.Enabled = true;
				this.txtUnitsOnOrder.Enabled = true;
				this.txtUnitsInStock.Enabled = true;
				this.btnCancel.Enabled = true;
				this.btnSave.Enabled = true;
			}
			catch (SqlCeException exSql)
			{
				// A failed rebind disables the edit boxes and the Save and Cancel buttons.
				this.txtReorderLevel.Enabled = false;
				this.txtUnitPrice.Enabled = false;
				this.txtUnitsOnOrder.Enabled = false;
				this.txtUnitsInStock.Enabled = false;
				this.btnCancel.Enabled = false;
				this.btnSave.Enabled = false;
				throw new Exception(exSql.Message, exSql);
			}
			catch (Exception ex)
			{
				this.txtReorderLevel.Enabled = false;
				this.txtUnitPrice.Enabled = false;
				this.txtUnitsOnOrder.Enabled = false;
				this.txtUnitsInStock.Enabled = false;
				this.btnCancel.Enabled = false;
				this.btnSave.Enabled = false;
				throw new Exception(ex.Message, ex);
			}
		}			

		/// <summary>
		/// Shows one message box per SqlCeError, numbered as in "Error # 1 of 2". Numeric
		/// parameters of zero and empty string parameters are skipped.
		/// </summary>
		private void ShowSqlCeErrors(SqlCeException exSql)
		{
			StringBuilder sErrorList = new StringBuilder();
			int nError = 0;

			// Enumerate the errors and display them.
			foreach (SqlCeError ex in exSql.Errors)
			{
				nError++;
				sErrorList.Append("\n Error # " + nError + " of " + exSql.Errors.Count);
				sErrorList.Append("\n Error Code: " + ex.HResult);
				sErrorList.Append("\n Message   : " + ex.Message);
				sErrorList.Append("\n Minor Err.: " + ex.NativeError);
				sErrorList.Append("\n Source    : " + ex.Source);

				// Display parameters, if any
				for (int i = 0; i < ex.NumericErrorParameters.Length; i++)
					if (ex.NumericErrorParameters[i] != 0) 
						sErrorList.Append("\n Numeric Parameter: " + ex.NumericErrorParameters[i]);

				for (int i = 0; i < ex.ErrorParameters.Length; i++)
					if (ex.ErrorParameters[i] != string.Empty) 
						sErrorList.Append("\n Error Parameter  : " + ex.ErrorParameters[i]);

				MessageBox.Show(sErrorList.ToString());

				// Clear for next error
				sErrorList.Remove(0, sErrorList.Length);
			}
		}

		/// <summary>
		/// Clean up any resources being used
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
			this.lblProductName = new System.Windows.Forms.Label();
			this.lblCategory = new System.Windows.Forms.Label();
			this.cboCategory = new System.Windows.Forms.ComboBox();
			this.btnExit = new System.Windows.Forms.Button();
			this.mnuMain = new System.Windows.Forms.MainMenu();
			this.lblUnitPrice = new System.Windows.Forms.Label();
			this.txtUnitPrice = new System.Windows.Forms.TextBox();
			this.lblUnitsOnOrder = new System.Windows.Forms.Label();
			this.txtUnitsOnOrder = new System.Windows.Forms.TextBox();
			this.lblReorderLevel = new System.Windows.Forms.Label();
			this.txtReorderLevel = new System.Windows.Forms.TextBox();
			this.lblUnitsInStock = new System.Windows.Forms.Label();
			this.txtUnitsInStock = new System.Windows.Forms.TextBox();
			this.cboProduct = new System.Windows.Forms.ComboBox();
			this.btnCancel = new System.Windows.Forms.Button();
			// 
			// btnSynchronize
			// 
			this.btnSynchronize.Location = new System.Drawing.Point(80, 208);
			this.btnSynchronize.Text = "Synch";
			this.btnSynchronize.Click += new System.EventHandler(this.btnSynchronize_Click);
			// 
			// btnSave
			// 
			this.btnSave.Enabled = false;
			this.btnSave.Location = new System.Drawing.Point(80, 184);
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// lblProductName
			// 
			this.lblProductName.Location = new System.Drawing.Point(16, 40);
			this.lblProductName.Size = new System.Drawing.Size(54, 20);
			this.lblProductName.Text = "Product:";
			this.lblProductName.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// lblCategory
			// 
			this.lblCategory.Location = new System.Drawing.Point(11, 13);
			this.lblCategory.Size = new System.Drawing.Size(61, 20);
			this.lblCategory.Text = "Category:";
			this.lblCategory.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// cboCategory
			// 
			this.cboCategory.Location = new System.Drawing.Point(69, 11);
			this.cboCategory.Size = new System.Drawing.Size(163, 22);
			this.cboCategory.SelectedIndexChanged += new System.EventHandler(this.cboCategory_SelectedIndexChanged);
			// 
			// btnExit
			// 
			this.btnExit.Location = new System.Drawing.Point(160, 208);
			this.btnExit.Text = "Exit";
			this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
			// 
			// lblUnitPrice
			// 
			this.lblUnitPrice.Location = new System.Drawing.Point(63, 80);
			this.lblUnitPrice.Size = new System.Drawing.Size(113, 20);
			this.lblUnitPrice.Text = "Unit Price:";
			this.lblUnitPrice.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// txtUnitPrice
			// 
			this.txtUnitPrice.Location = new System.Drawing.Point(188, 80);
			this.txtUnitPrice.Size = new System.Drawing.Size(40, 22);
			this.txtUnitPrice.Text = "";
			// 
			// lblUnitsOnOrder
			// 
			this.lblUnitsOnOrder.Location = new System.Drawing.Point(63, 128);
			this.lblUnitsOnOrder.Size = new System.Drawing.Size(113, 20);
			this.lblUnitsOnOrder.Text = "Units on Order:";
			this.lblUnitsOnOrder.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// txtUnitsOnOrder
			// 
			this.txtUnitsOnOrder.Location = new System.Drawing.Point(188, 128);
			this.txtUnitsOnOrder.Size = new System.Drawing.Size(40, 22);
			this.txtUnitsOnOrder.Text = "";
			// 
			// lblReorderLevel
			// 
			this.lblReorderLevel.Location = new System.Drawing.Point(63, 152);
			this.lblReorderLevel.Size = new System.Drawing.Size(113, 20);
			this.lblReorderLevel.Text = "Reorder Level:";
			this.lblReorderLevel.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// txtReorderLevel
			// 
			this.txtReorderLevel.Location = new System.Drawing.Point(188, 152);
			this.txtReorderLevel.Size = new System.Drawing.Size(40, 22);
			this.txtReorderLevel.Text = "";
			// 
			// lblUnitsInStock
			// 
			this.lblUnitsInStock.Location = new System.Drawing.Point(63, 104);
			this.lblUnitsInStock.Size = new System.Drawing.Size(113, 20);
			this.lblUnitsInStock.Text = "Units in Stock:";
			this.lblUnitsInStock.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// txtUnitsInStock
			// 
			this.txtUnitsInStock.Location = new System.Drawing.Point(188, 104);
			this.txtUnitsInStock.Size = new System.Drawing.Size(40, 22);
			this.txtUnitsInStock.Text = "";
			// 
			// cboProduct
			// 
			this.cboProduct.Location = new System.Drawing.Point(69, 38);
			this.cboProduct.Size = new System.Drawing.Size(163, 22);
			// 
			// btnCancel
			// 
			this.btnCancel.Enabled = false;
			this.btnCancel.Location = new System.Drawing.Point(160, 184);
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// Replication
			// 
			this.BackColor = System.Drawing.Color.LightSteelBlue;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.cboProduct);
			this.Controls.Add(this.lblUnitsInStock);
			this.Controls.Add(this.txtUnitsInStock);
			this.Controls.Add(this.lblReorderLevel);
			this.Controls.Add(this.txtReorderLevel);
			this.Controls.Add(this.lblUnitsOnOrder);
			this.Controls.Add(this.txtUnitsOnOrder);
			this.Controls.Add(this.lblUnitPrice);
			this.Controls.Add(this.txtUnitPrice);
			this.Controls.Add(this.btnExit);
			this.Controls.Add(this.cboCategory);
			this.Controls.Add(this.btnSynchronize);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.lblProductName);
			this.Controls.Add(this.lblCategory);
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
			// Runs the form as the application's message loop until it closes.
			Application.Run(new Replication());
		}
	}

	#region Classes used in Inventory.
	/// <summary>
	/// Class that holds the CategoryID and CategoryName.
	/// </summary>
	public class Category
	{
		/// <summary>
		/// Combo item that keeps the id beside the name. ToString returns the name, so the combo
		/// shows the name while SelectedItem still carries CategoryID for filtering.
		/// </summary>
		public int CategoryID;
		public string CategoryName; 

		public Category(string sCategoryName, int nCategoryID)
		{
			this.CategoryID = nCategoryID;			
			this.CategoryName = sCategoryName;
		}

		public override string ToString()
		{
			return this.CategoryName;
		}
	}
	#endregion
}
