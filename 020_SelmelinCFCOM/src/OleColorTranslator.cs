using System;
using System.Drawing;

namespace Selmelin.CFCOM
{
	/// <summary>
	/// Translates OLE colour values to and from .NET Color objects.
	/// </summary>
	[ CLSCompliant(false) ]
	public class OleColorTranslator
	{
		private OleColorTranslator()
		{
		}

		/// <summary>
		/// Index i matches the low five bits of a negative OLE colour value, so the order must not
		/// change.
		/// </summary>
		private static Color[] colors = new Color[]
		{
			SystemColors.ScrollBar,              
			SystemColors.Desktop,                
			SystemColors.ActiveCaption,          
			SystemColors.InactiveCaption,        
			SystemColors.Menu,                   
			SystemColors.Window,                 
			SystemColors.WindowFrame,            
			SystemColors.MenuText,               
			SystemColors.WindowText,             
			SystemColors.ActiveCaptionText,      
			SystemColors.ActiveBorder,           
			SystemColors.InactiveBorder,         
			SystemColors.AppWorkspace,           
			SystemColors.Highlight,              
			SystemColors.HighlightText,          
			SystemColors.Control,                
			SystemColors.ControlDark,            
			SystemColors.GrayText,               
			SystemColors.ControlText,            
			SystemColors.InactiveCaptionText,    
			SystemColors.ControlLightLight,      
			SystemColors.ControlDarkDark,        
			SystemColors.ControlLightLight,      
			SystemColors.InfoText,               
			SystemColors.Info                    
		};

		/// <summary>
		/// Translates an OLE colour value to a .NET Color object.
		/// </summary>
		public static Color FromOle(int c)
		{
			// Negative values with a low index below 25 select a system colour, e.g. 0x80000005
			// gives index 5, Window.
			if (c < 0 && (c & 31) < colors.Length)
				return colors[c & 31];

			// OLE packs colours as 0x00BBGGRR, so red is the low byte; 0x0000FF maps to pure red.
			return Color.FromArgb(c & 0xff, (c >> 0x08) & 0xff, (c >> 0x10) & 0xff);
		}

		/// <summary>
		/// Translates a .NET Color object to an OLE colour value.
		/// </summary>
		public static int ToOle(Color c)
		{
			if (c.IsSystemColor)
			{
				// A repeated entry such as ControlLightLight always maps back to its first index.
				for (int i = 0, n = colors.Length; i < n; i++)
					if (c == colors[i])
						return Int32.MinValue + i;
			}
			return (c.B << 0x10) | ((c.G << 0x08) | c.R);
		}
	}
}
