/*
 * Main form of the application. It shows a document list filtered to .txt files and opens the
 * chosen file, or a newly named one, in a DocumentView shown modally. New picks the first unused
 * numbered name under My Documents, and the view creates that file when it closes. The public
 * SendEmail and Beam methods let open views route their Tools commands through this form's
 * document list.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using InTheHand.Windows.Forms;


namespace InTheHand.Notepad
{
	/// <summary>
	/// Summary description for Notepad.
	/// </summary>
	public class Notepad : System.Windows.Forms.Form
	{
		private InTheHand.Windows.Forms.DocumentList documentList1;
		private System.Windows.Forms.MenuItem mnuNew;
		private System.Windows.Forms.MainMenu mainMenu1;

		public Notepad()
		{
			InitializeComponent();
			documentList1.Show();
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
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuNew = new System.Windows.Forms.MenuItem();
			this.documentList1 = new InTheHand.Windows.Forms.DocumentList();
			
			this.mainMenu1.MenuItems.Add(this.mnuNew);
			this.mnuNew.Text = "New";
			this.mnuNew.Click += new System.EventHandler(this.mnuNew_Click);
			
			this.documentList1.Filter="Text Files|*.txt";
			this.documentList1.Size = new System.Drawing.Size(240, 268);
			this.documentList1.ItemActivate += new System.EventHandler(this.documentList1_ItemActivate);
			// 
			// Notepad
			// 
			this.Controls.Add(this.documentList1);
			this.Menu = this.mainMenu1;
			this.Text = "Notepad Contoso";
		}

		#endregion
		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main() 
		{
			Application.Run(new Notepad());
		}

		private void documentList1_ItemActivate(object sender, EventArgs e)
		{
			// Passing true makes the view read the selected file's existing contents.
			DocumentView d = new DocumentView(documentList1.FileName , true, this);
		
			// ShowDialog blocks until the view closes, which is also when the view saves the file.
			d.ShowDialog();
		}

		private void mnuNew_Click(object sender, EventArgs e)
		{
			string fileToCreate="";
			bool foundfile=false;

			int count=1;

			// Tries Text File1, Text File2 and so on, and stops at the first number with no file
			// at the mapped path; if 1 and 2 already exist, the loop ends with count 3.
			while ((foundfile==false))
			{
				string file;


				file = DevicePath.Map("\\My Documents\\Text File" + count.ToString() + ".txt");
					
				if (!System.IO.File.Exists(file))
				{ 
					fileToCreate = file;
					foundfile = true;	
					break;
				}
				count = count +1;
			}
						
			// Passing false tells the view the file does not exist yet, so it opens empty.
			DocumentView d = new DocumentView(fileToCreate , false, this);
			
			d.ShowDialog();
		}

		public void SendEmail(string filename)
		{
			documentList1.SendEmail(filename);
		}

		
		public void Beam(string filename, Form caller)
		{
			documentList1.Beam(filename);

			// Gives focus back to the view that asked for the beam.
			caller.Focus();
		}
	}
}
