/*
 * Builds the toolbars at run time according to the user's roles. Administrators get one toolbar,
 * Users get another, and a user in both roles sees both. Items are added only on the first
 * request, so later postbacks rely on each toolbar keeping its items between requests. A button
 * click either writes a status message into LabelWhatsHappening or, for Fonts, transfers to
 * fontplay.aspx.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Microsoft.Web.UI.WebControls;

namespace UseToolBar
{
	/// <summary>
	/// Summary description for WebForm2.
	/// </summary>
	public class WebForm2 : Page
	{
		protected Microsoft.Web.UI.WebControls.Toolbar UsersToolbar;
		protected System.Web.UI.WebControls.Label LabelWhatsHappening;
		protected Microsoft.Web.UI.WebControls.Toolbar AdministratorsToolbar;
	

		protected void SetupAdministrators()
		{
			// Absolute position at left 170px, top 85px, which places this toolbar above the users
			// toolbar at top 200px.
			string cssStr = "Z-INDEX: 101; LEFT: 170px; "
				+"POSITION: absolute; TOP: 85px";
			AdministratorsToolbar.Style.Value = cssStr;
			// AutoPostBack makes a click post the form, so ButtonClick is raised on the server.
			AdministratorsToolbar.AutoPostBack = true;
			
			ToolbarLabel tl = new ToolbarLabel();
			tl.Text = "Stuff Administrators can do:";
			// The semicolon-separated style string becomes the label's default style, which sets
			// it apart from the buttons.
			CssCollection tboc =
				new CssCollection("font-family:Arial;font-weight:bold;"
				+"background:white;border:solid 1px;color:black");
			tl.DefaultStyle = tboc;
			AdministratorsToolbar.Items.Add(tl);

			ToolbarButton tbb1 = new ToolbarButton();
			tbb1.Text = "Add Users";
			// AdministratorsToolbar_ButtonClick compares against this ID, so any change here must
			// be made there as well.
			tbb1.ID = "AddUsers";
			AdministratorsToolbar.Items.Add(tbb1);

			ToolbarButton tbb2 = new ToolbarButton();
			tbb2.Text = "Authorization";
			tbb2.ID = "Authorization";
			AdministratorsToolbar.Items.Add(tbb2);

			ToolbarButton tbb3 = new ToolbarButton();
			tbb3.Text = "Manage Roles";
			tbb3.ID = "ManageRoles";
			AdministratorsToolbar.Items.Add(tbb3);
			
			AdministratorsToolbar.Visible = true;
			
		}

		protected void SetupUsers()
		{
			string cssStr = "Z-INDEX: 101; LEFT: 170px; POSITION: absolute; \r\n" +
				          "                  TOP: 200px";
			UsersToolbar.Style.Value = cssStr;
			UsersToolbar.AutoPostBack = true;
			
			ToolbarLabel tl = new ToolbarLabel();
			tl.Text = "Stuff Users can do:";
			CssCollection tboc =
				new CssCollection("font-family:Arial;font-weight:bold;"
				+"background:white;border:solid 1px;color:black");
			tl.DefaultStyle = tboc;
			UsersToolbar.Items.Add(tl);

			ToolbarButton tbb1 = new ToolbarButton();
			tbb1.Text = "News";
			// UsersToolbar_ButtonClick matches on the IDs set here; the Text values are only what
			// the user sees.
			tbb1.ID = "News";
			UsersToolbar.Items.Add(tbb1);

			ToolbarButton tbb2 = new ToolbarButton();
			tbb2.Text = "Email";
			tbb2.ID = "Email";
			UsersToolbar.Items.Add(tbb2);

			ToolbarButton tbb3 = new ToolbarButton();
			tbb3.Text = "Messaging";
			tbb3.ID = "Messaging";
			UsersToolbar.Items.Add(tbb3);

			ToolbarButton tbb4 = new ToolbarButton();
			// Fonts is the only button whose click leaves this page.
			tbb4.ID = "Fonts";
			tbb4.Text = "Fonts";
			UsersToolbar.Items.Add(tbb4);

			UsersToolbar.Visible = true;
						
		}


		private void Page_Load(object sender, System.EventArgs e)
		{
			// Runs only on the first request; building again on a postback would add duplicate
			// items.
			if(!IsPostBack)
			{
				// These are two separate checks rather than else-if, so a user in both roles gets
				// both toolbars.
				if (User.IsInRole("Administrators"))
					SetupAdministrators();
				if (User.IsInRole("Users"))
					SetupUsers();		
			}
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
			// 
			// AdministratorsToolbar
			//
			this.AdministratorsToolbar.ButtonClick 
				+= new System.EventHandler(this.AdministratorsToolbar_ButtonClick);
			//
			// UsersToolbar
			//
			this.UsersToolbar.ButtonClick 
				+= new System.EventHandler(this.UsersToolbar_ButtonClick);
			//
			// Page
			//
			this.Load += new System.EventHandler(this.Page_Load);
		}
		
		private void UsersToolbar_ButtonClick(object sender, System.EventArgs e)
		{
			// The label item is not a ToolbarButton, so any click reported for it is ignored. An
			// ID that matches no branch leaves the label unchanged.
			if (sender is ToolbarButton)
			{
				// The transfer ends this request, so the status label is not set for Fonts.
				if (((ToolbarButton)sender).ID == "Fonts")
					Server.Transfer("fontplay.aspx");			
				else if (((ToolbarButton)sender).ID == "Email")
					LabelWhatsHappening.Text = 
						"Doing email...";
				else if (((ToolbarButton)sender).ID == "Messaging")
					LabelWhatsHappening.Text = 
						"Doing messaging...";
				else if (((ToolbarButton)sender).ID == "News")
					LabelWhatsHappening.Text = 
						"Doing news...";
			}
		}

		private void AdministratorsToolbar_ButtonClick(object sender, System.EventArgs e)
		{
			// Same pattern as the users handler: the ID picks the message, and an unknown ID does
			// nothing.
			if (sender is ToolbarButton)
			{
				if (((ToolbarButton)sender).ID == "AddUsers")
					LabelWhatsHappening.Text = 
						"Adding Users...";			
				else if (((ToolbarButton)sender).ID == "ManageRoles")
					LabelWhatsHappening.Text = 
						"Managing Roles...";
				else if (((ToolbarButton)sender).ID == "Authorization")
					LabelWhatsHappening.Text = 
						"Authorizing...";
			}
		}
	}
}
