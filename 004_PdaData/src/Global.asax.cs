using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;

namespace PdaData
{
	/// <summary>
	/// HttpApplication whose lifecycle handlers ASP.NET binds by name; all are empty, so the
	/// default behaviour applies.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		public Global()
		{
			InitializeComponent();
		}	
		
		public void Application_Start(Object sender, EventArgs e)
		{
		}
 
		public void Session_Start(Object sender, EventArgs e)
		{
		}

		public void Application_BeginRequest(Object sender, EventArgs e)
		{
		}

		public void Application_AuthenticateRequest(Object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Empty, so unhandled errors follow the default ASP.NET error handling.
		/// </summary>
		public void Application_Error(Object sender, EventArgs e)
		{
		}

		public void Session_End(Object sender, EventArgs e)
		{
		}

		public void Application_End(Object sender, EventArgs e)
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
