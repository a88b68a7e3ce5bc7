using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The outline tree: the column it is drawn in (-1: none), its indent and style. Node rows
	/// (made by Subtotal) are drawn indented by level with lines and a collapse/expand symbol; a
	/// collapsed node hides its children: the rows below it (above it with totals below the data)
	/// up to the next node of its level or a lower one.
	/// </summary>
	public class GridTree
	{
		GridModel _grid;
		int _column = -1, _indent = 12;
		TreeStyleFlags _style = TreeStyleFlags.Simple;
		internal bool _cancel;

		internal GridTree(GridModel grid)
		{
			_grid = grid;
		}
		public int Column
		{
			get { return _column; }
			set { _column = value; _grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		public int Indent
		{
			get { return _indent; }
			set { _indent = value; _grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		public TreeStyleFlags Style
		{
			get { return _style; }
			set { _style = value; _grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		internal bool IsFlagSet(TreeStyleFlags flag)
		{
			return (_style & flag) != 0;
		}
		/// <summary>Indent of a cell's content: node rows in the tree column.</summary>
		internal int GetCellIndent(int row, int col)
		{
			if (col != _column || col < 0 || row < 0 || row >= _grid._rows.Count) return 0;
			Node nd = _grid._rows[row].Node;
			return nd == null ? 0 : (nd.Level + 1) * _indent;
		}
		/// <summary>Width the tree takes in a column: room for the deepest node.</summary>
		internal int TreeWidth(int col)
		{
			if (col != _column || col < 0) return 0;
			return (MaxLevel() + 1) * _indent;
		}
		int MaxLevel()
		{
			int max = -1;
			foreach (Row r in _grid._rows._items)
				if (r.Node != null && r.Node.Level > max)
					max = r.Node.Level;
			return max;
		}

		/// <summary>
		/// Shows the outline down to a level: nodes above it are expanded, nodes at it and below
		/// collapsed (each change raises Before/AfterCollapse).
		/// </summary>
		public void Show(int level)
		{
			foreach (Row r in _grid._rows._items.ToArray())
				if (r.Node != null)
					r.Node.Collapsed = r.Node.Level >= level;
		}

		/// <summary>
		/// The row at the far end of a node's children: below it, or above it when totals are below
		/// the data; the node's own row when it has none.
		/// </summary>
		internal int LastChild(int row, int level)
		{
			int step = _grid.SubtotalPosition == SubtotalPositionEnum.BelowData ? -1 : 1;
			int r = row + step;
			while (r >= _grid._rows.Fixed && r < _grid._rows.Count)
			{
				Node nd = _grid._rows[r].Node;
				if (nd != null && nd.Level <= level) break;
				r += step;
			}
			return r - step;
		}
		/// <summary>The node a row belongs to (the nearest node of a lower level), or -1.</summary>
		int ParentRow(int row)
		{
			Node own = _grid._rows[row].Node;
			int level = own == null ? int.MaxValue : own.Level;
			int step = _grid.SubtotalPosition == SubtotalPositionEnum.BelowData ? 1 : -1;
			for (int r = row + step; r >= _grid._rows.Fixed && r < _grid._rows.Count; r += step)
			{
				Node nd = _grid._rows[r].Node;
				if (nd != null && nd.Level < level) return r;
			}
			return -1;
		}
		/// <summary>Hides the rows under collapsed nodes and shows the others.</summary>
		internal void UpdateVisibility()
		{
			RowCollection rows = _grid._rows;
			foreach (Row r in rows._items)
				r._treeHidden = false;
			for (int i = rows.Fixed; i < rows.Count; i++)
			{
				Node nd = rows[i].Node;
				if (nd == null || !nd._collapsed) continue;
				int last = LastChild(i, nd.Level);
				for (int r = Math.Min(i, last); r <= Math.Max(i, last); r++)
					if (r != i) rows[r]._treeHidden = true;
			}
			rows.OnChanged(GridChangedTypeEnum.LayoutChanged);
		}

		/// <summary>
		/// Left key with no column to the left: collapses an expanded node with children, else
		/// moves to the row's parent node. Right key: expands a collapsed node. Returns the row
		/// the cursor goes to.
		/// </summary>
		internal int HandleKey(int row, MoveCursorEnum move)
		{
			if (row < _grid._rows.Fixed || row >= _grid._rows.Count) return row;
			Node nd = _grid._rows[row].Node;
			bool kids = nd != null && LastChild(row, nd.Level) != row;
			if (move == MoveCursorEnum.CellLeft)
			{
				if (kids && !nd.Collapsed)
				{
					nd.Collapsed = true;
					return row;
				}
				int parent = ParentRow(row);
				return parent < 0 ? row : parent;
			}
			if (move == MoveCursorEnum.CellRight && kids && nd.Collapsed)
				nd.Collapsed = false;
			return row;
		}

		/// <summary>
		/// A mouse click at a point of the grid: on a node's symbol box it collapses or expands the
		/// node, on a level button of the button bar it shows the outline to that level. True when
		/// the click was taken.
		/// </summary>
		internal bool HandleClick(C1FlexGridBase grid, int row, int col, Point pt)
		{
			if (col != _column || col < 0 || row < 0 || row >= _grid._rows.Count) return false;
			Rectangle rc = grid.GetCellRect(row, col, false);
			if (row == 0 && _grid._rows.Fixed > 0 && IsFlagSet(TreeStyleFlags.ButtonBar))
			{
				int k = (pt.X - rc.X) / _indent;
				if (pt.X < rc.X || k > MaxLevel()) return false;
				Show(k + 1);
				return true;
			}
			Node nd = _grid._rows[row].Node;
			if (nd == null || LastChild(row, nd.Level) == row) return false;
			Rectangle box = new Rectangle(rc.X + nd.Level * _indent, rc.Y, _indent, rc.Height);
			if (!box.Contains(pt)) return false;
			nd.Collapsed = !nd.Collapsed;
			return true;
		}

		/// <summary>
		/// The tree column's header with the button bar: one button per node level (button k opens
		/// the nodes above level k and closes the others, so the last one opens all), then the
		/// header's content.
		/// </summary>
		internal void DrawButtonBar(Graphics g, C1.Win.C1FlexGrid.Util.Styles.Style s, Rectangle rc, string str, Image img)
		{
			int n = MaxLevel() + 1;
			Margins m = (Margins)s.GetAttribute("Padding");
			m.Left += n * _indent;
			s.Render(g, rc, str, img, C1.Win.C1FlexGrid.Util.Styles.RenderFlags.All);
			m.Left -= n * _indent;
			Font font = (Font)s.GetAttribute("Font");
			using (StringFormat sf = new StringFormat())
			{
				sf.Alignment = sf.LineAlignment = StringAlignment.Center;
				for (int i = 0; i < n; i++)
				{
					Rectangle rb = new Rectangle(rc.X + i * _indent, rc.Y + 1, _indent, rc.Height - 2);
					ControlPaint.DrawButton(g, rb, ButtonState.Normal);
					g.DrawString((i + 1).ToString(), font, SystemBrushes.ControlText, rb, sf);
				}
			}
		}

		/// <summary>
		/// Draws a node's lines and its collapse/expand symbol in the box of its level at the left
		/// of the cell.
		/// </summary>
		internal void DrawNode(C1FlexGridBase grid, Graphics g, Rectangle rc, Node nd, int row)
		{
			Rectangle box = new Rectangle(rc.X + nd.Level * _indent, rc.Y, _indent, rc.Height);
			int cx = box.X + box.Width / 2, cy = box.Y + box.Height / 2;
			bool kids = LastChild(row, nd.Level) != row;
			if (IsFlagSet(TreeStyleFlags.Lines))
			{
				using (Pen pen = new Pen(SystemColors.ControlDark))
				{
					pen.DashStyle = DashStyle.Dot;
					g.DrawLine(pen, cx, cy, box.Right - 1, cy);
					if (kids && !nd.Collapsed)
						g.DrawLine(pen, cx, cy, cx, _grid.SubtotalPosition == SubtotalPositionEnum.BelowData ? box.Top : box.Bottom - 1);
				}
			}
			if (IsFlagSet(TreeStyleFlags.Symbols) && kids)
			{
				Image glyph = (Image)C1FlexGridBase._glyphs[(int)(nd.Collapsed ? GlyphEnum.Collapsed : GlyphEnum.Expanded)];
				C1.Util.CFGraphics.DrawImage(g, glyph, new Rectangle(cx - glyph.Width / 2, cy - glyph.Height / 2, glyph.Width, glyph.Height));
			}
		}
	}

	/// <summary>An outline node row.</summary>
	public class Node
	{
		internal Row _row;
		internal int _level;
		internal bool _collapsed;
		internal Node(Row row, int level)
		{
			_row = row;
			_level = level;
		}
		/// <summary>Outline level of the node.</summary>
		public int Level { get { return _level; } }
		/// <summary>
		/// Whether the node's children are hidden. A change raises BeforeCollapse (which may cancel
		/// it) and AfterCollapse.
		/// </summary>
		public bool Collapsed
		{
			get { return _collapsed; }
			set
			{
				if (value == _collapsed) return;
				GridModel grid = _row._coll._grid;
				int row = _row.Index, col = grid._tree.Column;
				grid._tree._cancel = false;
				grid.Notify(GridChangedTypeEnum.BeforeCollapse, row, col, row, col);
				if (grid._tree._cancel) return;
				_collapsed = value;
				grid._tree.UpdateVisibility();
				grid.Notify(GridChangedTypeEnum.AfterCollapse, row, col, row, col);
			}
		}
	}
}
