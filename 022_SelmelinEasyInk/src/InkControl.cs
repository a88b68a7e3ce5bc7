/*
 * Wraps a COM control, whose ProgID "EasyInk.InkControl" is set in the constructor, as a
 * designer-visible control. Its properties are kept in a private Hashtable keyed by property name.
 * Getters cast the stored object, and setters store it, with colors converted between Color and
 * OLE integers through OleColorTranslator. The constructor seeds the table so every getter finds a
 * value of the expected type. Mouse event arguments and their delegate are declared alongside.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Drawing;
using Selmelin.CFCOM;

namespace Selmelin.EasyInk
{
	[ToolboxItemFilter("NETCF", ToolboxItemFilterType.Require)]
	[DefaultProperty("BackColor"),]
	public class InkControl : ComControl
	{
		/// <summary>
		/// Backing store for every property. Keys must match the strings used in InitProperties
		/// exactly, because a missing key yields null and the getters' unboxing casts would then
		/// throw.
		/// </summary>
		private Hashtable properties = new Hashtable();

		public InkControl()
		{
			ProgID = "EasyInk.InkControl";
			// Must run before any getter is used. Otherwise GetProperty returns null and casts
			// such as (int) throw NullReferenceException.
			InitProperties();
		}

		// Extender BackColor Property
		private void ResetBackColor()
		{
			BackColor = SystemColors.Window;;
		}

		/// <summary>
		/// The designer finds ShouldSerializeX and ResetX by name through reflection, private ones
		/// included. BackColor is therefore written to designer code only when it differs from
		/// SystemColors.Window.
		/// </summary>
		private bool ShouldSerializeBackColor()
		{
			return BackColor != SystemColors.Window;;
		}

		[Browsable(true)]
		public Color BackColor
		{
			get
			{
				// The value is stored as an OLE integer and converted on every read, so the
				// returned Color is rebuilt each time.
				return OleColorTranslator.FromOle((int)GetProperty("BackColor"));
			}
			set
			{
				SetProperty("BackColor", OleColorTranslator.ToOle(value));
			}
		}

		[DefaultValue("")]
		public string BackImage
		{
			get
			{
				// Setting null stores null, which this getter then returns instead of the empty
				// default.
				return (string)GetProperty("BackImage");
			}
			set
			{
				SetProperty("BackImage", value);
			}
		}

		// Extender BorderColor Property
		private void ResetBorderColor()
		{
			BorderColor = SystemColors.WindowFrame;;
		}

		private bool ShouldSerializeBorderColor()
		{
			return BorderColor != SystemColors.WindowFrame;;
		}

		public Color BorderColor
		{
			get
			{
				return OleColorTranslator.FromOle((int)GetProperty("BorderColor"));
			}
			set
			{
				SetProperty("BorderColor", OleColorTranslator.ToOle(value));
			}
		}

		[DefaultValue(0)]
		public int BorderWidth
		{
			get
			{
				// Unboxing succeeds only if the stored object is a boxed int, which both
				// InitProperties and the setter guarantee.
				return (int)GetProperty("BorderWidth");
			}
			set
			{
				SetProperty("BorderWidth", value);
			}
		}

		[DefaultValue(true)]
		public bool Enabled
		{
			get
			{
				return (bool)GetProperty("Enabled");
			}
			set
			{
				SetProperty("Enabled", value);
			}
		}

		// Extender ForeColor Property
		private void ResetForeColor()
		{
			ForeColor = SystemColors.WindowText;
		}

		private bool ShouldSerializeForeColor()
		{
			return ForeColor != SystemColors.WindowText;
		}

		[Browsable(true)]
		public Color ForeColor
		{
			get
			{
				return OleColorTranslator.FromOle((int)GetProperty("ForeColor"));
			}
			set
			{
				SetProperty("ForeColor", OleColorTranslator.ToOle(value));
			}
		}

		[DefaultValue(1)]
		public int PenWidth
		{
			get
			{
				return (int)GetProperty("PenWidth");
			}
			set
			{
				SetProperty("PenWidth", value);
			}
		}

		[DefaultValue(0)]
		public int Rotation
		{
			get
			{
				return (int)GetProperty("Rotation");
			}
			set
			{
				SetProperty("Rotation", value);
			}
		}

		[DefaultValue(false)]
		public bool SendMouseDown
		{
			get
			{
				return (bool)GetProperty("SendMouseDown");
			}
			set
			{
				SetProperty("SendMouseDown", value);
			}
		}

		[DefaultValue(false)]
		public bool SendMouseMove
		{
			get
			{
				return (bool)GetProperty("SendMouseMove");
			}
			set
			{
				SetProperty("SendMouseMove", value);
			}
		}

		[DefaultValue(false)]
		public bool SendMouseUp
		{
			get
			{
				return (bool)GetProperty("SendMouseUp");
			}
			set
			{
				SetProperty("SendMouseUp", value);
			}
		}

		[Browsable(true)]
		public event InkControlMouseEventHandler MouseDown
		{
			add
			{
			}
			remove
			{
			}
		}

		[Browsable(true)]
		public event InkControlMouseEventHandler MouseMove
		{
			add
			{
			}
			remove
			{
			}
		}

		[Browsable(true)]
		public event InkControlMouseEventHandler MouseUp
		{
			add
			{
			}
			remove
			{
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public override string ProgID
		{
			get
			{
				return base.ProgID;
			}
			set
			{
				base.ProgID = value;
			}
		}

		/// <summary>
		/// The Hashtable indexer returns null for an unknown name rather than throwing.
		/// </summary>
		private object GetProperty(string name)
		{
			return properties[name];
		}

		/// <summary>
		/// Assignment adds or replaces the entry without any range check, so a negative PenWidth,
		/// for example, is stored as given.
		/// </summary>
		private void SetProperty(string name, object value)
		{
			properties[name] = value;
		}

		private void InitProperties()
		{
			// Colors are seeded as OLE integers, the form the color getters pass to FromOle. The
			// other entries match their properties' DefaultValue attributes.
			properties["BackColor"] = -2147483643; // &H80000005&
			properties["BackImage"] = "";
			properties["BorderColor"] = -2147483642; // &H80000006&
			properties["BorderWidth"] = 0;
			properties["Enabled"] = true;
			properties["ForeColor"] = -2147483640; // &H80000008&
			properties["PenWidth"] = 1;
			properties["Rotation"] = 0;
			properties["SendMouseDown"] = false;
			properties["SendMouseMove"] = false;
			properties["SendMouseUp"] = false;
		}

		#region ComEvent Hook
		[Browsable(false)]
		public event Selmelin.CFCOM.ComEventHandler ComEvent
		{
			add
			{
				base.ComEvent += value;
			}
			remove
			{
				base.ComEvent -= value;
			}
		}
		#endregion
	}

	#region InkControlMouseEventArgs class

	/// <summary>
	/// Immutable mouse event data: button and shift as short codes, and x and y as int positions,
	/// all fixed in the constructor.
	/// </summary>
	public class InkControlMouseEventArgs : System.EventArgs
	{
		private short button;
		private short shift;
		private int x;
		private int y;

		public InkControlMouseEventArgs(short button, short shift, int x, int y)
		{
			this.button = button;
			this.shift = shift;
			this.x = x;
			this.y = y;
		}

		public short Button
		{
			get
			{
				return button;
			}
		}

		public short Shift
		{
			get
			{
				return shift;
			}
		}

		public int X
		{
			get
			{
				return x;
			}
		}

		public int Y
		{
			get
			{
				return y;
			}
		}
	}

	/// <summary>
	/// Signature shared by the MouseDown, MouseMove and MouseUp events of InkControl.
	/// </summary>
	public delegate void InkControlMouseEventHandler(object sender, InkControlMouseEventArgs e);

	#endregion

}
