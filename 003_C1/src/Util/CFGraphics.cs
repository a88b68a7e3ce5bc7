/*
 * Draws text and images with alignment and color-key transparency done by hand. DrawString
 * measures the text, shrinks the target rectangle to that size and shifts it to match the format's
 * alignment. The image overloads build a color-key ImageAttributes and center the image in its
 * rectangle.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace C1.Util
{
	/// <summary>
	/// Helper for Imaging functions on CF.
	/// </summary>
	internal class CFGraphics
	{
		internal static void DrawString(Graphics g, string s, Font f, Brush b, Rectangle r, StringFormat fmt) {
			StringAlignment alignH = fmt.Alignment;
			StringAlignment alignV = fmt.LineAlignment;
			switch (alignH) {
			case StringAlignment.Far:
				int wd = (int)g.MeasureString(s, f).Width;
				if (wd < r.Width) {
					// Right-aligns by moving the left edge, e.g. X=10, Width=100, text 40 wide
					// gives X=70, Width=40; text at least as wide keeps the whole rectangle.
					r.X = r.Right - wd;
					r.Width = wd;
				}
				break;
			case StringAlignment.Center:
				wd = (int)g.MeasureString(s, f).Width;
				if (wd < r.Width) {
					// Integer halving: X=10, Width=100, text 40 gives X=40; an odd gap drops the
					// extra pixel.
					r.X += (r.Width - wd) / 2;
					r.Width = wd;
				}
				break;
			}
			switch (alignV) {
			case StringAlignment.Far:
				int ht = (int)g.MeasureString(s, f).Height;
				if (ht < r.Height) {
					r.Y = r.Bottom - ht;
					r.Height = ht;
				}
				break;
			case StringAlignment.Center:
				ht = (int)g.MeasureString(s, f).Height;
				if (ht < r.Height) {
					r.Y += (r.Height - ht) / 2;
					r.Height = ht;
				}
				break;
			}
			g.DrawString(s, f, b, (RectangleF)r);
		}

		internal static SizeF MeasureString(Graphics g, string s, Font f, int wid, StringFormat sf) {
			// wid and sf are ignored, so the size is for unwrapped text.
			return g.MeasureString(s, f);
		}

		internal static void DrawImage(Graphics g, Image img, Rectangle rc, Color transparent) {
			ImageAttributes att = new ImageAttributes();
			// The same low and high key makes only that exact color transparent.
			att.SetColorKey(transparent, transparent);
			DrawImage(g, img, rc, att);
		}

		internal static void DrawImage(Graphics g, Image img, Rectangle rimg, Rectangle rsrc, Color transparent) {
			ImageAttributes att = new ImageAttributes();
			att.SetColorKey(transparent, transparent);
			g.DrawImage(img, rimg, rsrc.X, rsrc.Y, rsrc.Width, rsrc.Height, GraphicsUnit.Pixel, att);
		}

		internal static void DrawImage(Graphics g, Image img, Rectangle rc) {
			DrawImage(g, img, rc, (ImageAttributes)null);
		}

		internal static void DrawImage(Graphics g, Image img, Rectangle rc, ImageAttributes attr) {
			// A positive shift centers a smaller image. A larger image keeps the origin and is
			// cropped from its top-left to the rectangle's size.
			int shift = (rc.Width - img.Width) / 2;
			if (shift > 0) {
				rc.X += shift;
			}
			shift = (rc.Height - img.Height) / 2;
			if (shift > 0) {
				rc.Y += shift;
			}
			g.DrawImage(img, rc, 0, 0, rc.Width, rc.Height, GraphicsUnit.Pixel, attr);
		}
	}

}
