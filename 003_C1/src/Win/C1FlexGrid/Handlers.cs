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
		internal CellRange GetRange()
		{
			return _range;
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
		internal void SelectList(C1FlexGridBase grid, int row, int col, bool select, RowCollection selRows)
		{
			throw new NotImplementedException("List box selection is not written yet.");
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

	/// <summary>
	/// The grid's mouse handling: selection, resizing, dragging and sorting by mouse are not
	/// written yet; a click only focuses the grid.
	/// </summary>
	internal class GridMouseHandler
	{
		C1FlexGridBase _grid;
		internal GridMouseHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		internal HitTestInfo HitTest(int x, int y)
		{
			Point pt = _grid.GetCellAt(x, y, true);
			return new HitTestInfo(x, y, pt.Y, pt.X);
		}
		internal void ResetMouse() { }
		internal void CancelDragResize() { }
		internal void HandleDown(MouseEventArgs e) { }
		internal void HandleDoubleClick() { }
		internal void HandleMove(MouseEventArgs e) { }
		internal void HandleUp() { }
	}

	/// <summary>
	/// The grid's keyboard handling and its settings; moving by keys and searching are not
	/// written yet, so no key is handled.
	/// </summary>
	internal class GridKbdHandler
	{
		C1FlexGridBase _grid;
		internal AutoSearchEnum AutoSearch = AutoSearchEnum.None;
		internal double AutoSearchDelay = 1.0;
		internal KeyActionEnum _actionEnter = KeyActionEnum.MoveDown, _actionTab = KeyActionEnum.None;

		internal GridKbdHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		internal bool IsSearching() { return false; }
		internal bool OnKeyDown(KeyEventArgs e) { return false; }
		internal void OnKeyPress(KeyPressEventArgs e) { }
	}

	/// <summary>
	/// The cell editor: which editor a cell takes and where its button goes. Opening the editors
	/// is not written yet.
	/// </summary>
	internal class GridEditHandler
	{
		C1FlexGridBase _grid;
		internal Control _editor;
		internal int _row = -1, _col = -1;

		internal GridEditHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		internal bool IsActive()
		{
			return _editor != null;
		}
		internal bool StartEditing(int row, int col, char key, bool force)
		{
			throw new NotImplementedException("Cell editors are not written yet.");
		}
		internal bool StartEditing(int row, int col, Point ptMouse, bool dblClick)
		{
			throw new NotImplementedException("Cell editors are not written yet.");
		}
		/// <summary>Ends editing; true when no editor is left open (none is).</summary>
		internal bool FinishEditing(bool cancel)
		{
			return _editor == null;
		}
		internal void UpdatePosition()
		{
			if (_editor != null)
				_editor.Bounds = _grid.GetCellRectEditor(_row, _col);
		}
		/// <summary>
		/// The editor of a cell by the grid's ComboList: none for check boxes, "..." a button,
		/// "|..." text with a button, other lists a drop-down, no list a text box.
		/// </summary>
		internal EditorTypeEnum GetEditorType(int row, int col)
		{
			string list = _grid.ComboList;
			if (list == null)
				return _grid._grid.ShowValueAsCheck(row, col) ? EditorTypeEnum.None : EditorTypeEnum.TextBox;
			if (list == "...") return EditorTypeEnum.PopUp;
			if (list == "|...") return EditorTypeEnum.PopEdit;
			return EditorTypeEnum.DropDown;
		}
		/// <summary>The button at the right of a cell, as wide as a scroll bar (at most the cell).</summary>
		internal Rectangle GetButtonRect(Rectangle rc)
		{
			int w = Math.Min(C1.Util.SystemInformation.VerticalScrollBarWidth, rc.Width);
			return new Rectangle(rc.Right - w, rc.Y, w, rc.Height);
		}
	}
}
