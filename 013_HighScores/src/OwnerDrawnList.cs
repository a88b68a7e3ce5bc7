using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace HighScores
{
	/// <summary>
	/// A list control that its subclass paints: items of any type, one selected item, rows of
	/// ItemHeight, a vertical scroll bar when the items outgrow the control, and an off-screen
	/// bitmap of the client size to draw into.
	/// </summary>
	class OwnerDrawnList : Control
	{
		private readonly ArrayList items = new ArrayList();
		private readonly VScrollBar vScrollBar = new VScrollBar();
		private Bitmap offScreen;
		private int itemHeight = 1;
		private int selectedIndex = -1;

		public OwnerDrawnList()
		{
			vScrollBar.Visible = false;
			vScrollBar.Parent = this;
			vScrollBar.ValueChanged += delegate { Invalidate(); };
		}

		public ArrayList Items { get { return items; } }

		public int ItemHeight
		{
			get { return itemHeight; }
			set { itemHeight = Math.Max(1, value); UpdateScrollBar(); }
		}

		public int SelectedIndex
		{
			get { return selectedIndex; }
			set { selectedIndex = value; UpdateScrollBar(); Invalidate(); }
		}

		protected VScrollBar VScrollBar { get { return vScrollBar; } }

		/// <summary>Rows wholly inside the client area.</summary>
		private int RowsShown { get { return Math.Max(1, ClientSize.Height / itemHeight); } }

		/// <summary>Items to draw from the scroll position on: those that fit, the last one partly.</summary>
		protected int DrawCount
		{
			get { return Math.Max(0, Math.Min((ClientSize.Height + itemHeight - 1) / itemHeight, items.Count - vScrollBar.Value)); }
		}

		protected Bitmap OffScreen
		{
			get
			{
				Size size = new Size(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height));
				if (offScreen == null || offScreen.Size != size)
				{
					if (offScreen != null) offScreen.Dispose();
					offScreen = new Bitmap(size.Width, size.Height);
				}
				return offScreen;
			}
		}

		/// <summary>Scrolls so that the item at index is wholly shown.</summary>
		public void EnsureVisible(int index)
		{
			UpdateScrollBar();
			int top = vScrollBar.Value;
			if (index < top) top = index;
			else if (index >= top + RowsShown) top = index - RowsShown + 1;
			vScrollBar.Value = Math.Max(0, Math.Min(top, Math.Max(0, items.Count - RowsShown)));
		}

		/// <summary>Black or white, whichever reads better on the given background.</summary>
		protected Color CalcTextColor(Color background)
		{
			return background.GetBrightness() < 0.5f ? Color.White : Color.Black;
		}

		private void UpdateScrollBar()
		{
			int rows = RowsShown;
			vScrollBar.Bounds = new Rectangle(ClientSize.Width - vScrollBar.Width, 0, vScrollBar.Width, ClientSize.Height);
			vScrollBar.Visible = items.Count > rows;
			vScrollBar.LargeChange = rows;
			vScrollBar.Maximum = Math.Max(0, items.Count - 1);
			if (vScrollBar.Value > Math.Max(0, items.Count - rows)) vScrollBar.Value = Math.Max(0, items.Count - rows);
		}

		protected override void OnResize(EventArgs e)
		{
			UpdateScrollBar();
			base.OnResize(e);
			Invalidate();
		}

		/// <summary>A tap selects the item under it.</summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			int index = vScrollBar.Value + e.Y / itemHeight;
			if (index < items.Count) SelectedIndex = index;
			base.OnMouseDown(e);
		}
	}
}
