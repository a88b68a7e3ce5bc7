/*
 * Shows a form with a custom-drawn score list that fills its client area and fetches scores from
 * the SOAP score service when asked. The constructor builds and sizes the list before calling
 * Initialize, which sizes rows from the list's height. "Get Scores" calls the service
 * synchronously under a wait cursor and adds one item per returned row. Errors appear in a warning
 * box, and "Done" ends the application.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;

namespace HighScores
{
	public class Form1	: System.Windows.Forms.Form
	{
		#region IDE generated code
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MainMenu mainMenu1;
		private ListViewSP listViewScores;

		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			listViewScores = new ListViewSP();
			listViewScores.Parent = this;
			// Bounds must be set before Initialize, which derives the row height from the list's
			// current Height.
			listViewScores.Bounds = this.ClientRectangle;
			listViewScores.Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			this.mainMenu1.MenuItems.Add(this.menuItem2);
			this.menuItem1.Text = "Get Scores";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			this.menuItem2.Text = "Done";
			this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);
			this.Menu = this.mainMenu1;
			this.Text = "High Scores";
		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main()
		{
			Application.Run(new Form1());
		}

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			ScoreService.Scores scores = new ScoreService.Scores();
			try  {
				DataSet scoreTable = scores.GetScores();
				listViewScores.Items.Clear();
				// Only the first table of the returned DataSet is read, one ScoreItem per row.
				foreach (DataRow dr in scoreTable.Tables[0].Rows)
					listViewScores.Items.Add(new ScoreItem(dr));
				// Resizes the list to the current client area before it repaints.
				listViewScores.Bounds = new Rectangle(0, 0, ClientSize.Width, ClientSize.Height);
				listViewScores.SelectedIndex = 0;
				listViewScores.EnsureVisible(listViewScores.SelectedIndex);
				listViewScores.Refresh();
			} catch(Exception ex) {
				// The cursor is reset before the modal box opens, so the busy cursor does not stay
				// over the dialog.
				Cursor.Current = Cursors.Default;
				MessageBox.Show(ex.Message, "Web service error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
			} finally {
				Cursor.Current = Cursors.Default;
			}
		}

		private void menuItem2_Click(object sender, System.EventArgs e)
		{
			Application.Exit();
		}
	}
}
