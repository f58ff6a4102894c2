/*
 * Checks the typed name and password with FormsAuthentication.Authenticate, which compares them
 * against the credentials configured for forms authentication. On success it issues the
 * authentication cookie and returns the user to the page that asked for login. On failure it shows
 * an error.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Security.Principal;
using System.Web.Security;

namespace UseToolBar
{
	/// <summary>
	/// Summary description for Login.
	/// </summary>
	public class Login : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox TextBoxUserName;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.TextBox TextBoxPassword;
		protected System.Web.UI.WebControls.Button ButtonLogin;
		protected System.Web.UI.WebControls.Label LabelLoginError;
		protected System.Web.UI.WebControls.Label Label3;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.ButtonLogin.Click += new System.EventHandler(this.ButtonLogin_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		

		private void ButtonLogin_Click(object sender, System.EventArgs e)
		{
			// Passing false makes the cookie non-persistent, so it lasts only for the browser
			// session. On failure only the error label changes, and the page is shown again.
			if (FormsAuthentication.Authenticate(TextBoxUserName.Text, 
												TextBoxPassword.Text))
				FormsAuthentication.RedirectFromLoginPage(
				TextBoxUserName.Text,false);
			else 
				LabelLoginError.Text = "Bad Login";
		}
	}
}
