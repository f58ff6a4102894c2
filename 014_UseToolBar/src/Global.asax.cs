/*
 * On each authenticated request, replaces the user's principal with a GenericPrincipal whose roles
 * come from fixed lists of user names, which lets pages call User.IsInRole.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Security.Principal;
using System.Web;
using System.Web.SessionState;

namespace UseToolBar
{
	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		public Global()
		{
			InitializeComponent();
		}	
		
		protected void Application_Start(Object sender, EventArgs e)
		{

		}
 
		protected void Session_Start(Object sender, EventArgs e)
		{

		}

		protected void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_AuthenticateRequest(object sender, EventArgs e)
		{
			// Requests that are not authenticated keep their original principal and get no roles
			// added here.
			if (Request.IsAuthenticated)
			{
				string username = Context.User.Identity.Name;

				ArrayList roles = new ArrayList();
				
				// The two lists share one name, so that user gets both roles. A signed-in name in
				// neither list gets an empty array, so every IsInRole check fails for them.
				if (username == "Morgan" || username == "Riley" || username == "Quinn" ||
					username == "Avery")
					roles.Add("Administrators");

				if (username == "Morgan" || username == "Jordan" || username == "Taylor")
					roles.Add("Users");
				string[] role_array = (string[])roles.ToArray(typeof(string));
				// The identity from the forms ticket is kept and only the role set is new. The
				// roles are not stored anywhere, so they are rebuilt on every request.
				Context.User = new GenericPrincipal(Context.User.Identity, 
					role_array);
			}
		}

		protected void Application_Error(Object sender, EventArgs e)
		{

		}

		protected void Session_End(Object sender, EventArgs e)
		{

		}

		protected void Application_End(Object sender, EventArgs e)
		{

		}
			
		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
		}
		#endregion
	}
}
