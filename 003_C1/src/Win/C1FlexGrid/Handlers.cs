using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The selection of a model: the range from the cursor cell (r1, c1) to (r2, c2). Select
	/// raises the before/after events through the model's views and may be cancelled.
	/// </summary>
	internal class GridSelHandler
	{
		GridModel _grid;
		internal CellRange _oldRange, _newRange, _range;
		internal bool _selCancel;
		SelectionModeEnum _mode;

		internal GridSelHandler(GridModel grid)
		{
			_grid = grid;
			_range = new CellRange(grid, -1, -1);
			_range.r1 = _range.r2 = grid._rows.Fixed < grid._rows.Count ? grid._rows.Fixed : -1;
			_range.c1 = _range.c2 = grid._cols.Fixed < grid._cols.Count ? grid._cols.Fixed : -1;
		}

		internal SelectionModeEnum SelectionMode
		{
			get { return _mode; }
			set
			{
				if (_mode == value) return;
				_mode = value;
				_grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1);
			}
		}
		/// <summary>
		/// The selected range: in the row modes (and list box) its rows across all columns, in the
		/// column modes its columns down all rows.
		/// </summary>
		internal CellRange GetRange()
		{
			CellRange rg = _range;
			switch (_mode)
			{
				case SelectionModeEnum.Row:
				case SelectionModeEnum.RowRange:
				case SelectionModeEnum.ListBox:
					if (rg.r1 >= 0) { rg.c1 = _grid._cols.Fixed; rg.c2 = _grid._cols.Count - 1; }
					break;
				case SelectionModeEnum.Column:
				case SelectionModeEnum.ColumnRange:
					if (rg.c1 >= 0) { rg.r1 = _grid._rows.Fixed; rg.r2 = _grid._rows.Count - 1; }
					break;
			}
			return rg;
		}
		/// <summary>The cursor cell as a range.</summary>
		internal CellRange GetCursor()
		{
			return new CellRange(_grid, _range.r1, _range.c1);
		}
		internal bool HasCursor()
		{
			return !_grid.IsBadRowCol(_range.r1, _range.c1);
		}

		static int Bound(int i, int count)
		{
			return i < 0 ? (count > 0 ? 0 : -1) : i >= count ? count - 1 : i;
		}
		/// <summary>Selects a range (kept within the grid); show scrolls its moving corner into view.</summary>
		internal void Select(C1FlexGridBase grid, CellRange rg, bool show)
		{
			int nr = _grid._rows.Count, nc = _grid._cols.Count;
			rg._grid = _grid;
			rg.r1 = Bound(rg.r1, nr); rg.r2 = Bound(rg.r2, nr);
			rg.c1 = Bound(rg.c1, nc); rg.c2 = Bound(rg.c2, nc);
			// the modes of one cell, one row or one column keep the selection from growing
			if (_mode == SelectionModeEnum.Cell || _mode == SelectionModeEnum.Row || _mode == SelectionModeEnum.ListBox)
				rg.r2 = rg.r1;
			if (_mode == SelectionModeEnum.Cell || _mode == SelectionModeEnum.Column)
				rg.c2 = rg.c1;
			if (rg.r1 != _range.r1 || rg.c1 != _range.c1 || rg.r2 != _range.r2 || rg.c2 != _range.c2)
			{
				_oldRange = _range;
				_newRange = rg;
				_selCancel = false;
				_grid.Notify(GridChangedTypeEnum.BeforeSelChange, rg.r1, rg.c1, rg.r2, rg.c2);
				if (_selCancel) return;
				_range = rg;
				_grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1);
				if (show && grid != null) grid.ShowCell(rg.r2, rg.c2);
				_grid.Notify(GridChangedTypeEnum.AfterSelChange, rg.r1, rg.c1, rg.r2, rg.c2);
			}
			else if (show && grid != null)
				grid.ShowCell(rg.r2, rg.c2);
		}
		// after rows or columns went away, keep the selection inside the grid
		internal void Clamp()
		{
			int nr = _grid._rows.Count, nc = _grid._cols.Count;
			if (_range.r1 >= nr || _range.r2 >= nr || _range.c1 >= nc || _range.c2 >= nc)
			{
				_range.r1 = Math.Min(_range.r1, nr - 1); _range.r2 = Math.Min(_range.r2, nr - 1);
				_range.c1 = Math.Min(_range.c1, nc - 1); _range.c2 = Math.Min(_range.c2, nc - 1);
			}
		}
		/// <summary>
		/// List box selection: moves the cursor to (row, col) and sets the row's Selected. With no
		/// selRows every other row is unselected first; with the rows given, theirs stay.
		/// </summary>
		internal void SelectList(C1FlexGridBase grid, int row, int col, bool select, RowCollection selRows)
		{
			_selCancel = false;
			Select(grid, new CellRange(_grid, row, col), true);
			if (_selCancel || _range.r1 != row) return;
			if (selRows == null)
				foreach (Row r in _grid._rows._items)
					if (r != _grid._rows[row]) r.Selected = false;
			_grid._rows[row].Selected = select;
		}
	}

	/// <summary>Where a point of the grid lies.</summary>
	public class HitTestInfo
	{
		public readonly int X, Y, Row, Column;
		internal HitTestInfo(int x, int y, int row, int col)
		{
			X = x; Y = y; Row = row; Column = col;
		}
	}
}
