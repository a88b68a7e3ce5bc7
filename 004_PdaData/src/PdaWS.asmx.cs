using System.ComponentModel;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Services;

namespace PdaData
{
	/// <summary>
	/// Web service exposing the author list as a DataSet; each request builds its own adapter and
	/// data set, so no state is shared between calls.
	/// </summary>
	[WebService(Namespace="http://www.pdaservice.example/PdaWS")]
	public class PdaWS : System.Web.Services.WebService
	{
		public PdaWS()
		{
			InitializeComponent();
		}

		#region Component Designer generated code
		
		//Required by the Web Services Designer 
		private IContainer components = null;
				
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}

		/// <summary>
		///		Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only disposes designer components when called from Dispose, not from a finalizer.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		
		#endregion

		[System.Web.Services.WebMethod]
		public DataSet GetAuthors() 
		{
			SqlDataAdapter cmdA = new SqlDataAdapter
				("SELECT au_id, au_fname, au_lname FROM Authors", ConfigurationManager.ConnectionStrings["Pubs"].ConnectionString);
			DataSet dsAuthors = new DataSet();
			// Fill opens and closes the connection itself because it starts closed; the result
			// table is named "Authors", which callers use to look it up.
			cmdA.Fill(dsAuthors, "Authors");
			return dsAuthors;
		}
	}
}
