/*
 * Draws a design-time placeholder for an ActiveX control: a framed box holding an optional icon
 * and a label. The constructor looks for an embedded bitmap named after the runtime type, sets
 * double-buffered user painting and a 120x80 default size. Colour, font and text properties are
 * hidden from the property browser, and the input events and ComEvent discard every subscription.
 * Setting ProgID triggers a repaint through OnPaint, and Dispose releases the bitmap.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
namespace Selmelin.CFCOM
{
	/// <summary>
	/// A Control that represents an instance of an ActiveX control at design time.
	/// </summary>
	[
	CLSCompliant(false),
	DefaultEvent("ComEvent"),
	DefaultProperty("ProgID"),
	ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require)
	]
	public class ComControl : System.Windows.Forms.Control
	{
		public ComControl()
		{
			// Any exception while loading the icon is swallowed, leaving bitmap null, so OnPaint
			// draws only the label.
			try
			{
				Type t = this.GetType();
				// The resource name is built from the actual type, so a derived class can embed
				// its own icon as its full type name plus ".bmp".
				System.IO.Stream s = t.Assembly.GetManifestResourceStream(t.FullName + ".bmp");
				if (s == null)
				{
					// Falls back to ComControl's own icon when the derived type embeds none.
					t = typeof(ComControl);
					s = t.Assembly.GetManifestResourceStream(t.FullName + ".bmp");
				}
				if (s != null)
				{
					bitmap = new Bitmap(s);
					// The bottom-left pixel's colour becomes transparent, so the icon's background
					// shows the control's background.
					bitmap.MakeTransparent(bitmap.GetPixel(0, bitmap.Height - 1));
				}
			}
			catch (Exception)
			{
			}
			SetStyle(ControlStyles.DoubleBuffer | ControlStyles.UserPaint, true);
			SetBounds(0, 0, 120, 80);
		}

		#region Properties

		private Bitmap bitmap = null;
		private string progID = String.Empty;

		[
		Browsable(false)
		]
		public override Color BackColor
		{
			get { return base.BackColor; }
			set { base.BackColor = value; }
		}

		[
		Browsable(false)
		]
		public override Font Font
		{
			get { return base.Font; }
			set { base.Font = value; }
		}

		[
		Browsable(false)
		]
		public override Color ForeColor
		{
			get { return base.ForeColor; }
			set { base.ForeColor = value; }
		}

		[
		Browsable(false)
		]
		public override string Text
		{
			get { return base.Text; }
			set { base.Text = value; }
		}

		[
		Browsable(false)
		]
		public new event System.EventHandler Click
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.KeyEventHandler KeyDown
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.KeyPressEventHandler KeyPress
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.KeyEventHandler KeyUp
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.MouseEventHandler MouseDown
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.MouseEventHandler MouseMove
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.MouseEventHandler MouseUp
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.Windows.Forms.PaintEventHandler Paint
		{
			add { }
			remove { }
		}

		[
		Browsable(false)
		]
		public new event System.EventHandler TextChanged
		{
			add { }
			remove { }
		}

		#endregion

		#region Public events

		/// <summary>
		/// Gets or sets the ProgID of the ActiveX control.
		/// </summary>
		[
		DefaultValue(""),
		Description("The ProgID of the ActiveX control.")
		]
		public virtual string ProgID
		{
			get { return progID; }
			set
			{
				// Null becomes empty so OnPaint can read progID.Length without a null check.
				progID = value == null? String.Empty: value;
				Invalidate();
			}
		}

		/// <summary>
		/// Occurs when a COM event is raised by the ActiveX control.
		/// </summary>
		[
		Description("Occurs when a COM event is raised by the ActiveX control.")
		]
		public event ComEventHandler ComEvent
		{
			add { }
			remove { }
		}
		#endregion

		#region Protected methods

		protected override void Dispose(bool disposing)
		{
			// The control owns the bitmap it created in the constructor.
			if (disposing && bitmap != null)
				bitmap.Dispose();

			base.Dispose (disposing);
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint (e);

			Graphics g = e.Graphics;
			Rectangle r = ClientRectangle;

            // Subtracting one keeps the right and bottom frame edges inside the client area.
            g.DrawRectangle(SystemPens.WindowFrame, 0, 0, r.Width - 1, r.Height - 1);
			// With the default 120x80 bounds, this leaves a 116x76 area at (2,2) that keeps the
			// icon and text off the frame.
			r.Inflate(-2, -2);
            g.SetClip(r);
			if (bitmap != null)
			{
                g.DrawImage(bitmap, r.Location);
                // The label starts one pixel right of the icon.
                r.X += bitmap.Width + 1;
			}

            Type t = GetType();
			// Only a plain ComControl with a non-empty ProgID shows the ProgID; derived types and
			// empty ProgIDs show the type name.
			string text = t == typeof(ComControl) && progID.Length > 0? progID: t.Name;
            g.DrawString(text, Font, SystemBrushes.WindowText, r.Location);
		}

		#endregion
	}
}
