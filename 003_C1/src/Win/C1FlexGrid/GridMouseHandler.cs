using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The grid's mouse handling. A press on a header's edge resizes the column or row (as
	/// AllowResizing permits), on the frozen boundary in the data moves it (AllowFreezing), on a
	/// column header sorts it when released in place (AllowSorting) or drags it when moved
	/// (AllowDragging), on a row header selects or drags the row, on a cell selects it (Shift
	/// extends, list box: Ctrl toggles) and dragging extends the selection; the editor then sees
	/// the click (cell buttons, check boxes). A double click on a header's edge fits the column
	/// to its content, on a cell opens the editor.
	/// </summary>
	internal class GridMouseHandler
	{
		enum Mode { None, Select, ResizeCol, ResizeRow, FreezeCol, FreezeRow, ColHeader, RowHeader, DragCol, DragRow }
		const int Near = 3; // pixels from an edge that take hold of it

		C1FlexGridBase _grid;
		Mode _mode;
		int _row, _col, _item, _size0;
		Point _ptDown, _ptLast;

		internal GridMouseHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		internal HitTestInfo HitTest(int x, int y)
		{
			Point pt = _grid.GetCellAt(x, y, true);
			return new HitTestInfo(x, y, pt.Y, pt.X);
		}

		static bool Allows(int setting, bool cols)
		{
			// None, Columns, Rows, Both in each of the three enums
			return setting == 3 || setting == (cols ? 1 : 2);
		}
		// the shown column (row) whose far edge lies within Near pixels of pos, or -1
		int EdgeAt(RowColCollection coll, int pos, bool cols)
		{
			int frz = coll.Fixed + coll.Frozen, scroll = cols ? _grid.ScrollPosition.X : _grid.ScrollPosition.Y;
			int start = FrozenEdge(coll), found = -1;
			for (int i = 0; i < coll.Count; i++)
			{
				if (coll[i].SizeDisplay == 0) continue;
				int end = coll[i].End + (i >= frz ? scroll : 0);
				if (i >= frz && end <= start) continue;
				if (Math.Abs(pos - end) <= Near) found = i;
			}
			return found;
		}
		// the edge between the frozen and the scrolling items
		static int FrozenEdge(RowColCollection coll)
		{
			int frz = coll.Fixed + coll.Frozen;
			return frz > 0 && frz <= coll.Count ? coll[frz - 1].End : 0;
		}

		internal void ResetMouse()
		{
			_mode = Mode.None;
			_grid.Cursor = Cursors.Default;
		}
		/// <summary>Stops a resize (back to the size it had) or a drag under way.</summary>
		internal void CancelDragResize()
		{
			if (_mode == Mode.ResizeCol) _grid.Cols[_item].Width = _size0;
			if (_mode == Mode.ResizeRow) _grid.Rows[_item].Height = _size0;
			if (_mode != Mode.None && _mode != Mode.Select) ResetMouse();
		}

		internal void HandleDown(MouseEventArgs e)
		{
			ResetMouse();
			C1FlexGridBase g = _grid;
			Point cell = g.GetCellAt(e.X, e.Y, true);
			_row = cell.Y;
			_col = cell.X;
			_ptDown = _ptLast = e.Location;
			RowCollection rows = g.Rows;
			ColumnCollection cols = g.Cols;

			// resizing by the edges of the headers
			if (_row >= 0 && _row < rows.Fixed && Allows((int)g.AllowResizing, true))
			{
				int c = EdgeAt(cols, e.X, true);
				if (c >= 0)
				{
					if (!StartResize(-1, c, cols[c].Width)) return;
					_mode = Mode.ResizeCol;
					_item = c;
					g.Cursor = Cursors.VSplit;
					return;
				}
			}
			if (_col >= 0 && _col < cols.Fixed && Allows((int)g.AllowResizing, false))
			{
				int r = EdgeAt(rows, e.Y, false);
				if (r >= 0)
				{
					if (!StartResize(r, -1, rows[r].Height)) return;
					_mode = Mode.ResizeRow;
					_item = r;
					g.Cursor = Cursors.HSplit;
					return;
				}
			}
			// moving the frozen boundary, taken in the data area
			if (_row >= rows.Fixed && Allows((int)g.AllowFreezing, true) && Math.Abs(e.X - FrozenEdge(cols)) <= Near)
			{
				_mode = Mode.FreezeCol;
				g.Cursor = Cursors.VSplit;
				return;
			}
			if (_col >= cols.Fixed && Allows((int)g.AllowFreezing, false) && Math.Abs(e.Y - FrozenEdge(rows)) <= Near)
			{
				_mode = Mode.FreezeRow;
				g.Cursor = Cursors.HSplit;
				return;
			}
			if (_row < 0 || _col < 0) return;
			// outline: a node's symbol box or a level button of the button bar
			if (g._grid._tree.HandleClick(g, _row, _col, e.Location)) return;

			// headers: sort or drag a column, select or drag a row
			if (_row < rows.Fixed)
			{
				if (_col >= cols.Fixed) _mode = Mode.ColHeader;
				return;
			}
			if (_col < cols.Fixed)
			{
				_mode = Mode.RowHeader;
				if (g.SelectionMode == SelectionModeEnum.ListBox)
					SelectCell(_row, cols.Fixed);
				else
					g.Select(_row, cols.Fixed, _row, cols.Count - 1, false);
				return;
			}

			// a cell: select it, then let the editor see the click (buttons, check boxes)
			SelectCell(_row, _col);
			_mode = Mode.Select;
			if (g.Row == _row && g.Col == _col && g.StartEditing(_row, _col, e.Location, false))
				_mode = Mode.None;
		}
		bool StartResize(int row, int col, int size)
		{
			RowColEventArgs e = new RowColEventArgs(row, col);
			_grid.OnBeforeResizeRowCol(e);
			_size0 = size;
			return !e.Cancel;
		}
		// a click on a cell: Shift extends the selection; in a list box Ctrl toggles the row
		void SelectCell(int row, int col)
		{
			C1FlexGridBase g = _grid;
			if (g.SelectionMode == SelectionModeEnum.ListBox)
			{
				if (g._control)
					g.SelectList(row, col, !g.Rows[row].Selected, g.Rows);
				else if (g._shift)
					SelectListTo(row, col);
				else
					g.SelectList(row, col, true, null);
			}
			else if (g._shift)
				g.ExtendSelection(row, col, true);
			else
				g.Select(row, col, true);
		}
		// list box: selects the rows from the cursor to row, and only those
		void SelectListTo(int row, int col)
		{
			C1FlexGridBase g = _grid;
			int anchor = g.Row;
			if (anchor < 0) anchor = row;
			for (int r = g.Rows.Fixed; r < g.Rows.Count; r++)
				g.Rows[r].Selected = r >= Math.Min(anchor, row) && r <= Math.Max(anchor, row);
			g.Select(anchor, col, true);
			g.ShowCell(row, col);
		}

		internal void HandleDoubleClick()
		{
			C1FlexGridBase g = _grid;
			// a double click on a header's edge fits the column to its content
			if (_mode == Mode.ResizeCol)
			{
				ResetMouse();
				RowColEventArgs e = new RowColEventArgs(-1, _item);
				g.OnBeforeAutosizeRowCol(e);
				if (!e.Cancel) g.AutoSizeCol(_item);
				return;
			}
			if (_mode == Mode.Select && g.Row == _row && g.Col == _col)
			{
				ResetMouse();
				g.StartEditing(_row, _col, _ptDown, true);
			}
		}

		internal void HandleMove(MouseEventArgs e)
		{
			C1FlexGridBase g = _grid;
			_ptLast = e.Location;
			bool down = (e.Button & MouseButtons.Left) != 0;
			switch (_mode)
			{
				case Mode.None:
					if (!down) g.Cursor = HoverCursor(e);
					break;
				case Mode.ResizeCol:
					g.Cols[_item].Width = Math.Max(0, g.Cols[_item].WidthDisplay + e.X - EdgeX(_item));
					break;
				case Mode.ResizeRow:
					g.Rows[_item].Height = Math.Max(0, g.Rows[_item].HeightDisplay + e.Y - EdgeY(_item));
					break;
				case Mode.ColHeader:
				case Mode.RowHeader:
					if (Math.Abs(e.X - _ptDown.X) + Math.Abs(e.Y - _ptDown.Y) <= Near) break;
					bool cols = _mode == Mode.ColHeader;
					if (!Allows((int)g.AllowDragging, cols)) break;
					_mode = cols ? Mode.DragCol : Mode.DragRow;
					g.Cursor = Cursors.Hand;
					g.OnBeforeDragRowCol(cols ? new DragRowColEventArgs(-1, _col) : new DragRowColEventArgs(_row, -1));
					break;
				case Mode.Select:
					if (!down) break;
					Point cell = g.GetCellAt(e.X, e.Y, true);
					if (cell.Y < g.Rows.Fixed || cell.X < g.Cols.Fixed) break;
					if (g.SelectionMode == SelectionModeEnum.ListBox)
						SelectListTo(cell.Y, g.Col);
					else
						g.ExtendSelection(cell.Y, cell.X, true);
					break;
			}
		}
		// the right (bottom) edge of a column (row) on the screen
		int EdgeX(int col)
		{
			Rectangle rc = _grid.GetCellRectDisplay(0, col);
			return rc.Right;
		}
		int EdgeY(int row)
		{
			Rectangle rc = _grid.GetCellRectDisplay(row, 0);
			return rc.Bottom;
		}
		Cursor HoverCursor(MouseEventArgs e)
		{
			C1FlexGridBase g = _grid;
			Point cell = g.GetCellAt(e.X, e.Y, true);
			if (cell.Y >= 0 && cell.Y < g.Rows.Fixed && Allows((int)g.AllowResizing, true) && EdgeAt(g.Cols, e.X, true) >= 0)
				return Cursors.VSplit;
			if (cell.X >= 0 && cell.X < g.Cols.Fixed && Allows((int)g.AllowResizing, false) && EdgeAt(g.Rows, e.Y, false) >= 0)
				return Cursors.HSplit;
			return Cursors.Default;
		}

		internal void HandleUp()
		{
			C1FlexGridBase g = _grid;
			Mode mode = _mode;
			ResetMouse();
			Point cell = g.GetCellAt(_ptLast.X, _ptLast.Y, true);
			switch (mode)
			{
				case Mode.ResizeCol:
					g.OnAfterResizeRowCol(new RowColEventArgs(-1, _item));
					break;
				case Mode.ResizeRow:
					g.OnAfterResizeRowCol(new RowColEventArgs(_item, -1));
					break;
				case Mode.ColHeader:
					// a click in place on a column header sorts it, or else selects the column
					if (g.AllowSorting != AllowSortingEnum.None)
						g.MouseSort(_col);
					else if (g.Rows.Count > g.Rows.Fixed)
						g.Select(g.Rows.Fixed, _col, g.Rows.Count - 1, _col, false);
					break;
				case Mode.DragCol:
					if (cell.X >= g.Cols.Fixed && cell.X != _col)
					{
						Move(g.Cols, _col, cell.X);
						g.OnAfterDragRowCol(new DragRowColEventArgs(-1, cell.X));
					}
					break;
				case Mode.DragRow:
					if (cell.Y >= g.Rows.Fixed && cell.Y != _row)
					{
						Move(g.Rows, _row, cell.Y);
						g.OnAfterDragRowCol(new DragRowColEventArgs(cell.Y, -1));
					}
					break;
				case Mode.FreezeCol:
					Freeze(g.Cols, cell.X, _ptLast.X - g.GetCellRectDisplay(0, Math.Max(cell.X, 0)).X, true);
					break;
				case Mode.FreezeRow:
					Freeze(g.Rows, cell.Y, _ptLast.Y - g.GetCellRectDisplay(Math.Max(cell.Y, 0), 0).Y, false);
					break;
			}
		}
		// moves a column or row (with its cells) to another place
		static void Move(RowColCollection coll, int from, int to)
		{
			object item = coll._items[from];
			coll._items.RemoveAt(from);
			coll._items.Insert(to, item);
			coll.OnChanged(coll is RowCollection ? GridChangedTypeEnum.RowMoved : GridChangedTypeEnum.LayoutChanged);
		}
		// sets the frozen count to the edge nearest to the point, offset pixels into item
		void Freeze(RowColCollection coll, int item, int offset, bool cols)
		{
			if (item < 0) return;
			if (offset > coll[item].SizeDisplay / 2) item++;
			int frozen = Math.Max(0, Math.Min(item - coll.Fixed, coll.Count - coll.Fixed));
			if (frozen == coll.Frozen) return;
			// the events name the first item that scrolls
			int first = coll.Fixed + frozen;
			RowColEventArgs e = cols ? new RowColEventArgs(-1, first) : new RowColEventArgs(first, -1);
			_grid.OnBeforeFreezeRowCol(e);
			if (e.Cancel) return;
			coll.Frozen = frozen;
			_grid.OnAfterFreezeRowCol(e);
		}
	}
}
