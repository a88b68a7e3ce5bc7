/*
 * Converts between OLE_COLOR integers and Color values. In FromOle, an integer with its high bit
 * set is read as an index into a shared table of system colors; any other integer is unpacked as
 * red in the low byte, green in the next byte and blue in the third. ToOle reverses this. A system
 * color found in the table becomes its index with the high bit set, and every other color is
 * packed as RGB. Both directions depend on the table order, so reordering it changes both
 * conversions.
 */
using System;
using System.Drawing;

namespace Selmelin.CFCOM
{
    /// <summary>
    /// Translates between COM OLE_COLOR and the Color structure.
    /// </summary>
    public class OleColorTranslator
    {
        /// <summary>
        /// The private constructor prevents instances, since the class only exposes static members.
        /// </summary>
        private OleColorTranslator()
        {
        }

        /// <summary>
        /// Translates an OLE_COLOR to Color structure.
        /// </summary>
        /// <param name="c">The OLE_COLOR value to translate.</param>
        /// <returns>The translated Color structure.</returns>
        public static Color FromOle(int c)
        {
            // The low five bits give an index from 0 to 31, but the table holds only 25 entries. A
            // flagged value with an index of 25 or more falls through to RGB decoding.
            if ((c & unchecked((int) 0x80000000)) != 0 && (c & 0x1F) < _sysColors.Length)
            {
                // For example, 0x80000005 yields index 5, which is SystemColors.Window.
                return _sysColors[c & 0x1F];
            }
            // For example, 0x00FF8040 gives R=0x40, G=0x80 and B=0xFF, and the high byte is
            // ignored.
            return Color.FromArgb(c & 0xFF, (c >> 8) & 0xFF, (c >> 16) & 0xFF);
        }
        
        /// <summary>
        /// Translates a Color structure to OLE_COLOR.
        /// </summary>
        /// <param name="c">The Color structure to translate.</param>
        /// <returns>The translated OLE_COLOR.</returns>
        public static int ToOle(Color c)
        {
            if (c.IsSystemColor)
            {
                for (int i = 0, n = _sysColors.Length; i < n; i++)
                {
                    // The first match in table order wins, so ControlLightLight, which appears at
                    // positions 20 and 22, always maps to 20.
                    if (c == _sysColors[i])
                    {
                        // Int32.MinValue supplies the high bit, so index 5 becomes 0x80000005.
                        return (Int32.MinValue | i);
                    }
                }
            }
            // Alpha is dropped, and a system color missing from the table also lands here as plain
            // RGB.
            return (c.B << 16 | c.G << 8 | c.R);
        }

        /// <summary>
        /// Each color's position in this array is its OLE system-color index.
        /// </summary>
        private static Color[] _sysColors = new Color[] { SystemColors.ScrollBar,             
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
                                                          SystemColors.Info };                 
    }
}
