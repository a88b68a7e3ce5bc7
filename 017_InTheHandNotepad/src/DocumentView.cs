/*
 * Edits one text file in a modal form. The constructor loads the file into a multiline text box
 * when it already exists, and closing the form writes the box back to the same path. The Tools
 * menu items pass the path to the parent Notepad, which emails or beams it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

namespace InTheHand.Notepad
{
	/// <summary>
	/// Summary description for DocumentView.
	/// </summary>
	public class DocumentView : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.TextBox txtContents;
		private string m_filename = "";
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem mnuEmail;
		private System.Windows.Forms.MenuItem mnuBeam;
		/// <summary>
		/// Owning Notepad form, which both Tools handlers call.
		/// </summary>
		private Notepad m_parent;
		public DocumentView( string filename , bool existing , Notepad parent)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			m_filename = filename;
			m_parent = parent;
			// The title shows only the name part of the path; for example, a path ending in
			// \Notes.txt gives Notes.txt.
			this.Text = (new FileInfo(m_filename)).Name;

			// A new document skips the read because no file exists at the path yet; the file is
			// first created when the form closes.
			if ( existing )
			{		
				StreamReader r = new StreamReader( new FileStream( m_filename , FileMode.Open ) );
				this.txtContents.Text = r.ReadToEnd();
				r.Close();
			}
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
            this.txtContents = new System.Windows.Forms.TextBox();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.mnuEmail = new System.Windows.Forms.MenuItem();
            this.mnuBeam = new System.Windows.Forms.MenuItem();

            this.txtContents.AcceptsReturn = true;
            this.txtContents.AcceptsTab = true;
            this.txtContents.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular);
            this.txtContents.Location = new System.Drawing.Point( -1, -1 );
            this.txtContents.Multiline = true;
            this.txtContents.ScrollBars = ScrollBars.Vertical;
            this.txtContents.Size = new System.Drawing.Size( 242, 270 );
            this.txtContents.Text = "";

            this.menuItem1.Text = "Tools";
            this.mainMenu1.MenuItems.Add(menuItem1);

            menuItem1.MenuItems.Add(mnuBeam);
            menuItem1.MenuItems.Add(mnuEmail);
            this.mnuEmail.Text = "Send via Email...";
            this.mnuEmail.Click += new EventHandler(mnuEmail_Click);

            this.mnuBeam.Text = "Beam Document...";
            this.mnuBeam.Click += new EventHandler(mnuBeam_Click);

            this.Controls.Add(this.txtContents);

            this.Menu = mainMenu1;
            this.MinimizeBox = false;

            this.Text = "Notepad Contoso";
            this.Closing += new System.ComponentModel.CancelEventHandler(DocumentView_Closing);
        }
		#endregion
		
		private void DocumentView_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Passing false for append truncates the file, so each close replaces its whole
			// contents with the box's text, even when nothing was edited.
			StreamWriter sw = new StreamWriter(m_filename , false);

			sw.Write(txtContents.Text);
			
			sw.Close();
		}
		#region Menu Handlers

		private void mnuEmail_Click(object sender, EventArgs e)
		{
			m_parent.SendEmail(m_filename);
		}
	

		private void mnuBeam_Click(object sender, EventArgs e)
		{
			 m_parent.Beam(m_filename, this);
		}

		#endregion
	}
}
