using System;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The grid's keyboard handling: arrows, Home/End (Ctrl: to the first/last row), PageUp/Down
	/// move the cursor (Shift extends the selection), Enter and Tab move as KeyActionEnter and
	/// KeyActionTab say, F2 opens the editor. Typed characters search the cursor's column
	/// (AutoSearch) or start editing the cell.
	/// </summary>
	internal class GridKbdHandler
	{
		C1FlexGridBase _grid;
		internal AutoSearchEnum AutoSearch = AutoSearchEnum.None;
		internal double AutoSearchDelay = 1.0;
		internal KeyActionEnum _actionEnter = KeyActionEnum.MoveDown, _actionTab = KeyActionEnum.None;
		string _search = "";
		DateTime _lastKey;
		Timer _timer;

		internal GridKbdHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		/// <summary>Whether typed characters are being searched for (until AutoSearchDelay passes).</summary>
		internal bool IsSearching()
		{
			return _search.Length > 0 && (DateTime.Now - _lastKey).TotalSeconds <= AutoSearchDelay;
		}

		internal bool OnKeyDown(KeyEventArgs e)
		{
			bool shift = e.Shift;
			switch (e.KeyCode)
			{
				case Keys.Up: return Move(MoveCursorEnum.CellUp, shift, e.Control);
				case Keys.Down: return Move(MoveCursorEnum.CellDown, shift, e.Control);
				case Keys.Left: return Move(MoveCursorEnum.CellLeft, shift, e.Control);
				case Keys.Right: return Move(MoveCursorEnum.CellRight, shift, e.Control);
				case Keys.PageUp: return Move(MoveCursorEnum.PageUp, shift, e.Control);
				case Keys.PageDown: return Move(MoveCursorEnum.PageDown, shift, e.Control);
				case Keys.Home:
					if (e.Control) _grid.MoveSelection(MoveCursorEnum.HomeUp, shift);
					return Move(MoveCursorEnum.HomeLeft, shift, false);
				case Keys.End:
					if (e.Control) _grid.MoveSelection(MoveCursorEnum.EndDown, shift);
					return Move(MoveCursorEnum.EndRight, shift, false);
				case Keys.Enter:
					return Action(_actionEnter, false);
				case Keys.Tab:
					return Action(_actionTab, shift);
				case Keys.F2:
					return _grid.StartEditing(_grid.Row, _grid.Col, '\r', true);
			}
			return false;
		}
		// Enter and Tab: down, or across to the next cell (Shift: back)
		bool Action(KeyActionEnum action, bool back)
		{
			switch (action)
			{
				case KeyActionEnum.MoveDown:
					return Move(back ? MoveCursorEnum.CellUp : MoveCursorEnum.CellDown, false, false);
				case KeyActionEnum.MoveAcross:
					return Move(back ? MoveCursorEnum.CellPrev : MoveCursorEnum.CellNext, false, false);
			}
			return false;
		}
		bool Move(MoveCursorEnum move, bool extend, bool control)
		{
			C1FlexGridBase g = _grid;
			if (g.SelectionMode != SelectionModeEnum.ListBox)
			{
				g.MoveSelection(move, extend);
				return true;
			}
			// list box: the cursor's row is selected alone (Shift: added; Ctrl moves only the cursor)
			g.MoveSelection(move, false);
			if (!control && g.Row >= 0)
				g.SelectList(g.Row, g.Col, true, extend ? g.Rows : null);
			return true;
		}

		internal void OnKeyPress(KeyPressEventArgs e)
		{
			char ch = e.KeyChar;
			if (ch < ' ') return;
			if (AutoSearch != AutoSearchEnum.None)
			{
				Search(ch);
				e.Handled = true;
				return;
			}
			int row = _grid.Row, col = _grid.Col;
			if (row < 0 || col < 0) return;
			// a space toggles the check boxes of the whole selection, which stays
			if (ch == ' ' && _grid.GetCellCheck(row, col) != CheckEnum.None)
				e.Handled = _grid.EditHandler.StartEditing(row, col, ch, false);
			else if (_grid.StartEditing(row, col, ch, false))
				e.Handled = true;
		}
		// adds the character to the text searched for and moves to the first row that starts with it
		void Search(char ch)
		{
			C1FlexGridBase g = _grid;
			if (!IsSearching()) _search = "";
			_search += ch;
			_lastKey = DateTime.Now;
			int col = g.Col;
			if (col < 0 || g.Rows.Count <= g.Rows.Fixed) return;
			int start = AutoSearch == AutoSearchEnum.FromTop || g.Row < g.Rows.Fixed ? g.Rows.Fixed : g.Row;
			int row = g.FindRow(_search, start, col, false, false, true);
			if (row >= 0) g.Select(row, col, true);
			g.Invalidate(g.Row, col);
			// the search style goes when the delay has passed
			if (_timer == null)
			{
				_timer = new Timer();
				_timer.Tick += delegate
				{
					_timer.Stop();
					_search = "";
					if (g.Row >= 0 && g.Col >= 0) g.Invalidate(g.Row, g.Col);
				};
			}
			_timer.Stop();
			_timer.Interval = Math.Max(1, (int)(AutoSearchDelay * 1000));
			_timer.Start();
		}
	}
}
