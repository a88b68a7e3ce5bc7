using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid.Util
{
    /// <summary>
    /// Auxiliary class to collect P/Invoke Win32 declarations.
    /// Also used to collect utilities to deal with Windows P/Invokes.
    /// </summary>
    internal class Win32
    {
        // window styles
        internal const int WS_EX_STATICEDGE = 0x00020000;
        internal const int WS_EX_CLIENTEDGE = 0x00000200;
        internal const int WS_BORDER          = 0x00800000;
        internal const int WS_VSCROLL         = 0x00200000;
        internal const int WS_HSCROLL         = 0x00100000;
        internal const int WS_CLIPSIBLINGS    = 0x04000000;
        internal const int WS_CLIPCHILDREN    = 0x02000000;

        // win32 windows messages
        internal const int WM_ERASEBKGND = 20;
        internal const int WM_KEYDOWN = 0x0100;
        internal const int WM_CHAR = 0x0102;
        internal const int WM_LBUTTONDOWN = 0x0201;
        internal const int WM_LBUTTONUP = 0x0202;

        // win32 RichTextEdit messages
        internal const int EM_CHARFROMPOS = 0x00d7;

        internal const int EM_LINEFROMCHAR = 0x00c9;
        internal const int EM_GETLINECOUNT = 0x00BA;

        /// <summary>
        /// Converts a Point struct to an IntPtr, suitable for modern Win32 APIs.
        /// </summary>
        /// <param name="pt">Point to convert.</param>
        /// <returns>An IntPtr value with the same X and Y values as the point.</returns>
        internal static IntPtr IntPtrFromPoint(Point pt)
        {
            // This packs X into the low 16 bits and Y into the high 16 bits, as in an lParam; with
            // X=10 and Y=20 the value is 0x0014000A. A negative X sets the high bits too and
            // corrupts Y.
            return new IntPtr(pt.X | (pt.Y << 16));
		}
		
        /// <summary>
        /// Converts an IntPtr value returned by a modern Win32 API into a Point.
        /// </summary>
        /// <param name="intPtr">IntPtr value to be converted.</param>
        /// <returns>A Point struct containing the converted values.</returns>
        internal static Point PointFromIntPtr(IntPtr intPtr)
        {
            // The low word is taken as unsigned and the high word by arithmetic shift, so a
            // negative Y comes back signed but a negative X comes back as 0..65535.
            return new Point(((int)intPtr) & 0xffff, ((int)intPtr) >> 16);
        }

        /// <summary>
        /// Draws a border with 3D.
        /// </summary>
        /// <param name="g">The Graphics object used to draw the control.</param>
        /// <param name="rc">Rectangle right at the edge of the control.</param>
        /// <param name="style">Border style.</param>
        internal static void DrawBorder3D(Graphics g, Rectangle rc, Border3DStyle style)
        {
            Pen penControl = SystemPens.Control;
            Pen penControlLightLight = SystemPens.ControlLightLight;
            Pen penControlDark = SystemPens.ControlDark;
            Pen penControlDarkDark = SystemPens.ControlDarkDark;

            // Adjust rectangle to properly align with the left and top edges.
            rc.Width -= 1;
            rc.Height -= 1;

            switch (style)
            {
                case Border3DStyle.Bump:
                    // Two-pixel styles draw the outer ring first and then inflate by -1 for the
                    // inner ring; the rectangle must be at least 3 pixels wide and high for the
                    // rings to stay separate.
                    UpperCorner(g, rc, penControl);
                    LowerCorner(g, rc, penControlDarkDark);
                    rc.Inflate(-1, -1);
                    UpperCorner(g, rc, penControlDarkDark);
                    LowerCorner(g, rc, penControl);
                    break;
                case Border3DStyle.Etched:
                    UpperCorner(g, rc, penControlDark);
                    LowerCorner(g, rc, penControlLightLight);
                    rc.Inflate(-1, -1);
                    UpperCorner(g, rc, penControlLightLight);
                    LowerCorner(g, rc, penControlDark);
                    break;
                case Border3DStyle.Flat:
                    // DrawRectangle also covers Right and Bottom, so it fills the same pixels as
                    // the two corner calls.
                    g.DrawRectangle(penControlDark, rc);
                    rc.Inflate(-1, -1);
                    g.DrawRectangle(penControl, rc);
                    break;
                case Border3DStyle.Raised:
                    UpperCorner(g, rc, penControl);
                    LowerCorner(g, rc, penControlDarkDark);
                    rc.Inflate(-1, -1);
                    UpperCorner(g, rc, penControlLightLight);
                    LowerCorner(g, rc, penControlDark);
                    break;
                case Border3DStyle.RaisedInner:
                    UpperCorner(g, rc, penControlLightLight);
                    LowerCorner(g, rc, penControlDark);
                    break;
                case Border3DStyle.RaisedOuter:
                    UpperCorner(g, rc, penControl);
                    LowerCorner(g, rc, penControlDarkDark);
                    break;
                case Border3DStyle.Sunken:
                    UpperCorner(g, rc, penControlDark);
                    LowerCorner(g, rc, penControlLightLight);
                    rc.Inflate(-1, -1);
                    UpperCorner(g, rc, penControlDarkDark);
                    LowerCorner(g, rc, penControl);
                    break;
                case Border3DStyle.SunkenOuter:
                    UpperCorner(g, rc, penControlDark);
                    LowerCorner(g, rc, penControlLightLight);
                    break;
                case Border3DStyle.SunkenInner:
                    UpperCorner(g, rc, penControlDarkDark);
                    LowerCorner(g, rc, penControl);
                    break;
                default:
                    // Only the values handled above are accepted; any other value throws.
                    throw new System.Exception("Unsupported BorderStyle.");
            }
        }

        private static void UpperCorner(Graphics g, Rectangle rc, Pen pen)
        {
            // The left side goes from bottom to top and the top side from left to right, so the
            // two lines share the top-left pixel.
            g.DrawLine(pen, rc.Left, rc.Bottom, rc.Left, rc.Top);
            g.DrawLine(pen, rc.Left, rc.Top, rc.Right, rc.Top);
        }

        private static void LowerCorner(Graphics g, Rectangle rc, Pen pen)
        {
            // The bottom side and right side share the bottom-right pixel; the lower corner draws
            // after the upper, so its colour wins at the two ends where they meet.
            g.DrawLine(pen, rc.Left, rc.Bottom, rc.Right, rc.Bottom);
            g.DrawLine(pen, rc.Right, rc.Bottom, rc.Right, rc.Top);
        }
    }
}
