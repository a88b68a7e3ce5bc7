using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
	/// <summary>
	/// A control that scrolls a content of ScrollSize with its own horizontal and vertical scroll
	/// bars (child controls shown when the content is larger than the view). ClientRectangle is
	/// the view: the client area less the visible bars. ScrollPosition holds the offsets of the
	/// content (zero or negative).
	/// </summary>
	public class ScrollableControl : Control
	{
		HScrollBar _hsb = new HScrollBar();
		VScrollBar _vsb = new VScrollBar();
		Size _scrollSize;
		bool _showHorz, _showVert;

		public ScrollableControl()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
				ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			_hsb.Visible = _vsb.Visible = false;
			_hsb.TabStop = _vsb.TabStop = false;
			_hsb.ValueChanged += delegate { OnScroll(ScrollBars.Horizontal); };
			_vsb.ValueChanged += delegate { OnScroll(ScrollBars.Vertical); };
			_vsb.Scroll += delegate(object s, ScrollEventArgs e)
			{
				if (e.Type == ScrollEventType.ThumbTrack) OnScrollTip(e.NewValue);
			};
			Controls.Add(_hsb);
			Controls.Add(_vsb);
		}

		internal ScrollBar ScrollBarHorz { get { return _hsb; } }
		internal ScrollBar ScrollBarVert { get { return _vsb; } }

		// which bars the content needs in the current client size
		void NeedBars(out bool horz, out bool vert)
		{
			Size cs = base.ClientRectangle.Size;
			horz = _scrollSize.Width > cs.Width;
			vert = _scrollSize.Height > cs.Height;
			if (horz && !vert) vert = _scrollSize.Height > cs.Height - _hsb.Height;
			if (vert && !horz) horz = _scrollSize.Width > cs.Width - _vsb.Width;
		}

		/// <summary>The view: the client area less the visible scroll bars.</summary>
		public new Rectangle ClientRectangle
		{
			get
			{
				Rectangle rc = base.ClientRectangle;
				bool horz, vert;
				NeedBars(out horz, out vert);
				if (vert) rc.Width = Math.Max(0, rc.Width - _vsb.Width);
				if (horz) rc.Height = Math.Max(0, rc.Height - _hsb.Height);
				return rc;
			}
		}

		/// <summary>Size of the whole content.</summary>
		public Size ScrollSize
		{
			get { return _scrollSize; }
			set { _scrollSize = value; UpdateScrollBars(); }
		}

		/// <summary>Offsets of the content in the view (zero or negative); kept within the content.</summary>
		public Point ScrollPosition
		{
			get { return new Point(-_hsb.Value, -_vsb.Value); }
			set
			{
				_hsb.Value = _showHorz ? Clamp(-value.X, _hsb) : 0;
				_vsb.Value = _showVert ? Clamp(-value.Y, _vsb) : 0;
			}
		}
		static int Clamp(int v, ScrollBar sb)
		{
			int max = Math.Max(0, sb.Maximum - sb.LargeChange + 1);
			return v < 0 ? 0 : v > max ? max : v;
		}

		void UpdateScrollBars()
		{
			bool horz, vert;
			NeedBars(out horz, out vert);
			_showHorz = horz;
			_showVert = vert;
			Rectangle view = ClientRectangle, rc = base.ClientRectangle;
			SetBar(_hsb, horz, _scrollSize.Width, view.Width);
			SetBar(_vsb, vert, _scrollSize.Height, view.Height);
			if (horz) _hsb.SetBounds(0, rc.Height - _hsb.Height, view.Width, _hsb.Height);
			if (vert) _vsb.SetBounds(rc.Width - _vsb.Width, 0, _vsb.Width, view.Height);
		}
		static void SetBar(ScrollBar sb, bool show, int content, int view)
		{
			// the bar's range is the content; a page is the view, so the largest value shows the end
			if (show)
			{
				sb.LargeChange = Math.Max(1, view);
				sb.Maximum = Math.Max(0, content - 1);
			}
			int v = show ? Clamp(sb.Value, sb) : 0;
			if (sb.Value != v) sb.Value = v;
			sb.Visible = show;
		}

		protected override void OnResize(EventArgs e)
		{
			UpdateScrollBars();
			base.OnResize(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// the square between the two bars
			if (_showHorz && _showVert)
				e.Graphics.FillRectangle(SystemBrushes.Control, _vsb.Left, _hsb.Top, _vsb.Width, _hsb.Height);
			base.OnPaint(e);
		}

		/// <summary>Called when the view scrolled, with the bar that moved.</summary>
		protected virtual void OnScroll(ScrollBars sb)
		{
		}
		/// <summary>Called while the vertical thumb is dragged, with the value it would scroll to.</summary>
		protected virtual void OnScrollTip(int newValue)
		{
		}

		/// <summary>Keeps later painting out of a rectangle.</summary>
		protected void ExcludeClip(Graphics g, Rectangle rc)
		{
			g.ExcludeClip(rc);
		}
	}
}
