using System.Windows.Forms;
using System.Drawing;

namespace C1.Util
{
	/// <summary>
	/// Shadows System.Windows.Forms.SystemInformation inside this namespace; values are read once
	/// from temporary controls and cached in statics.
	/// </summary>
	internal class SystemInformation
	{
		/// <summary>
		/// -1 marks "not yet measured"; any getter triggers GetInfo, which fills all three fields
		/// together.
		/// </summary>
		private static int _vsbw = -1;
		private static int _hsbh = -1;
		private static Font _font = null;

		private static void GetInfo()
		{
			// get vertical scroll bar width from a temporary scroll bar
			VScrollBar vsb = new VScrollBar();
			_vsbw = vsb.Width;
			vsb.Dispose();
			// get horizontal scroll bar height
			HScrollBar hsb = new HScrollBar();
			_hsbh = hsb.Height;
			hsb.Dispose();
			// get default font
			TextBox tb = new TextBox();
			// The Font reference is kept after the TextBox is disposed.
			_font = tb.Font;
			tb.Dispose();
		}

		internal static int VerticalScrollBarWidth
		{
			get 
			{
				if (_vsbw < 0)
					GetInfo();
				return _vsbw;
			}
		}
		internal static int HorizontalScrollBarHeight
		{
			get 
			{
				if (_hsbh < 0)
					GetInfo();
				return _hsbh;
			}
		}
		internal static Font DefaultFont
		{
			get
			{
				if (_font == null)
					GetInfo();
				return _font;
			}
		}
		internal static int DoubleClickTime
		{
			get
			{
				// fixed double-click time of 500ms
				return 500;
			}
		}
	}
}
