/*
 * Shows a formatting toolbar and, after it, writes the toolbar's text-box text using the options
 * picked on the toolbar. A three-button check group sets the font size, a drop-down sets the
 * colour, and three check buttons add bold, italic or underline. Every toolbar item is reached by
 * its fixed position in OptionsToolbar.Items, so those indexes must match the item order in the
 * page markup. The text box gets its starting text only on the first request; later requests keep
 * what the user posted.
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
	/// Summary description for WebForm1.
	/// </summary>
	public class WebForm1 : Page
	{
		protected Microsoft.Web.UI.WebControls.Toolbar OptionsToolbar;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			if ( ! IsPostBack )
				{
				// Item 1 must be a ToolbarTextBox; if the markup order changes, this cast throws
				// InvalidCastException.
				ToolbarTextBox textBox = (ToolbarTextBox)OptionsToolbar.Items[1];
				textBox.Text = "MSDN Rocks!!!";
				}
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();

			// Attached on every request, not only the first, because event handler attachments are
			// not kept between requests.
			ToolbarButton tbb = (ToolbarButton)OptionsToolbar.Items[11];
			tbb.ButtonClick += new 
				ToolbarItemEventHandler(
				OptionsToolbar_MainPageClick);
			
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.OptionsToolbar.ButtonClick += new System.EventHandler(this.OptionsToolbar_ButtonClick);
			this.OptionsToolbar.CheckChange += new System.EventHandler(this.OptionsToolbar_CheckChange);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		
		private void OptionsToolbar_ButtonClick(object sender, System.EventArgs e)
		{
			ToolbarButton tbb = (ToolbarButton)sender;
			// Server.Transfer runs mainpage.aspx in place of this page and ends this request, so
			// no code after it runs and the browser address does not change.
			if ( tbb.ID == "GoToMainPage" ) Server.Transfer("mainpage.aspx");
			
		}
		
		private bool  OptionsToolbar_MainPageClick(object sender, 
			System.EventArgs e)
		{
			Server.Transfer("mainpage.aspx");
			return true;
		}

		// Render start

		protected override void Render(HtmlTextWriter htw)
		{
			// Render runs after event handling, so the text, selection and check states read here
			// already include the posted values.
			string strTextBoxValue;
			ToolbarTextBox tb = (ToolbarTextBox)OptionsToolbar.Items[1];
			strTextBoxValue = tb.Text;

			ToolbarDropDownList tddl = (ToolbarDropDownList)
				OptionsToolbar.Items[10];
			// The item's display text, not its value, becomes the colour attribute.
			string font_color = tddl.SelectedItem.Text;

			ToolbarCheckButton check1 = (ToolbarCheckButton)OptionsToolbar.Items[5];
			ToolbarCheckButton check2 = (ToolbarCheckButton)OptionsToolbar.Items[6];
			ToolbarCheckButton check3 = (ToolbarCheckButton)OptionsToolbar.Items[7];

			ToolbarCheckGroup radio = (ToolbarCheckGroup)OptionsToolbar.Items[3];

			ToolbarCheckButton radio1 = radio.Items[0];
			ToolbarCheckButton radio2 = radio.Items[1];
			ToolbarCheckButton radio3 = radio.Items[2];

			base.Render(htw);
			htw.Write("<br><br><br><br>");

			// The first option gives size 5 and the second gives 3; the third option, or no option
			// selected, falls through to size 1.
			if (radio1.Selected)
				htw.Write("<FONT size=5 ");
			else if (radio2.Selected)
				htw.Write("<FONT size=3 ");
			else 
				htw.Write("<FONT size=1 ");
			// Attribute-encoded, so a quote in the item text cannot close the attribute early.
			htw.Write("color=\"" + HttpUtility.HtmlAttributeEncode(font_color) + "\">");

			if (check1.Selected)  
				htw.RenderBeginTag(HtmlTextWriterTag.B);
			if (check2.Selected) 
				htw.RenderBeginTag(HtmlTextWriterTag.I);
			if (check3.Selected) 
				htw.RenderBeginTag(HtmlTextWriterTag.U);
			
			// HTML-encoded, so typed markup such as "<b>" is shown as text instead of being
			// applied.
			htw.Write(HttpUtility.HtmlEncode(strTextBoxValue));
			htw.Write("</FONT>");

			// Each RenderEndTag closes the most recently opened tag, so these calls close the tags
			// in reverse order of opening.
			if (check1.Selected) 
				htw.RenderEndTag();
			if (check2.Selected) 
				htw.RenderEndTag();
			if (check3.Selected)
				htw.RenderEndTag();
		}
		// Render end



		private void OptionsToolbar_CheckChange(object sender, System.EventArgs e)
		{
		
		}
	}
}
