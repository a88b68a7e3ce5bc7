using System;
using System.Drawing;
using System.Drawing.Printing;

namespace C1.Win.C1FlexGrid.Util.Styles
{
	/// <summary>
	/// A cell border: its insets (space it takes on each side) painted with a brush.
	/// </summary>
	internal class Border
	{
		internal Brush _brush;
		internal Margins _insets;

		public Border()
		{
			_insets = new Margins(0, 0, 0, 0);
		}
		/// <summary>A solid border of the given widths (left, right, top, bottom).</summary>
		public Border(Color color, int left, int right, int top, int bottom)
		{
			_brush = new SolidBrush(color);
			_insets = new Margins(left, right, top, bottom);
		}
		public Margins GetInsets()
		{
			return _insets;
		}
		public virtual void Render(Graphics g, Rectangle r)
		{
			if (_brush == null) return;
			Margins m = _insets;
			if (m.Left > 0) g.FillRectangle(_brush, r.X, r.Y, m.Left, r.Height);
			if (m.Right > 0) g.FillRectangle(_brush, r.Right - m.Right, r.Y, m.Right, r.Height);
			if (m.Top > 0) g.FillRectangle(_brush, r.X, r.Y, r.Width, m.Top);
			if (m.Bottom > 0) g.FillRectangle(_brush, r.X, r.Bottom - m.Bottom, r.Width, m.Bottom);
		}
	}

	/// <summary>No border; the given insets stay empty space.</summary>
	internal class BorderEmpty : Border
	{
		public BorderEmpty()
		{
		}
		public BorderEmpty(int left, int right, int top, int bottom)
		{
			_insets = new Margins(left, right, top, bottom);
		}
		public override void Render(Graphics g, Rectangle r)
		{
		}
	}

	/// <summary>
	/// A 3D border on the right and bottom edges that have an inset: a light line on the
	/// opposite edge and a dark line on the inset one.
	/// </summary>
	internal abstract class Border3D : Border
	{
		internal Border3D(int right, int bottom)
		{
			_insets = new Margins(0, right, 0, bottom);
		}
		internal void Draw(Graphics g, Rectangle r, Color light, Color dark)
		{
			using (Pen pl = new Pen(light), pd = new Pen(dark))
			{
				if (_insets.Right > 0)
				{
					g.DrawLine(pl, r.X, r.Y, r.X, r.Bottom - 1);
					g.DrawLine(pd, r.Right - 1, r.Y, r.Right - 1, r.Bottom - 1);
				}
				if (_insets.Bottom > 0)
				{
					g.DrawLine(pl, r.X, r.Y, r.Right - 1, r.Y);
					g.DrawLine(pd, r.X, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
				}
			}
		}
	}

	internal class BorderRaised : Border3D
	{
		public BorderRaised(int right, int bottom) : base(right, bottom) { }
		public override void Render(Graphics g, Rectangle r)
		{
			Draw(g, r, SystemColors.ControlLightLight, SystemColors.ControlDark);
		}
	}

	internal class BorderInset : Border3D
	{
		public BorderInset(int right, int bottom) : base(right, bottom) { }
		public override void Render(Graphics g, Rectangle r)
		{
			Draw(g, r, SystemColors.ControlDark, SystemColors.ControlLightLight);
		}
	}

	/// <summary>An etched line: inset outside, raised one pixel in.</summary>
	internal class BorderGroove : Border3D
	{
		public BorderGroove(int right, int bottom) : base(right, bottom) { }
		public override void Render(Graphics g, Rectangle r)
		{
			Draw(g, r, SystemColors.ControlDark, SystemColors.ControlLightLight);
			r.Inflate(-1, -1);
			Draw(g, r, SystemColors.ControlLightLight, SystemColors.ControlDark);
		}
	}

	/// <summary>A soft raised edge: raised outside, a lighter raise one pixel in.</summary>
	internal class BorderFillet : Border3D
	{
		public BorderFillet(int right, int bottom) : base(right, bottom) { }
		public override void Render(Graphics g, Rectangle r)
		{
			Draw(g, r, SystemColors.ControlLightLight, SystemColors.ControlDarkDark);
			r.Inflate(-1, -1);
			Draw(g, r, SystemColors.ControlLight, SystemColors.ControlDark);
		}
	}

	/// <summary>An outer border with an inner one inside it; the insets add up.</summary>
	internal class BorderCompound : Border
	{
		internal Border _outer = new BorderEmpty();
		internal Border _inner;

		public void AddInner(Border inner)
		{
			_inner = inner;
			Margins o = _outer.GetInsets(), i = _inner.GetInsets();
			_insets = new Margins(o.Left + i.Left, o.Right + i.Right, o.Top + i.Top, o.Bottom + i.Bottom);
		}
		public override void Render(Graphics g, Rectangle r)
		{
			_outer.Render(g, r);
			Margins o = _outer.GetInsets();
			r = new Rectangle(r.X + o.Left, r.Y + o.Top, r.Width - o.Left - o.Right, r.Height - o.Top - o.Bottom);
			_inner.Render(g, r);
		}
	}
}
