using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The cell editor: a text box (a masked one with EditMask), a combo box for a ComboList, a
	/// cell button ("..." alone, "|..." beside a text box) that raises CellButtonClick, check boxes
	/// toggled by click and space. FinishEditing stores the text through the column's DataType.
	/// </summary>
	internal class GridEditHandler
	{
		C1FlexGridBase _grid;
		internal Control _editor;
		internal int _row = -1, _col = -1;
		EditorTypeEnum _type;

		internal GridEditHandler(C1FlexGridBase grid)
		{
			_grid = grid;
		}
		internal bool IsActive()
		{
			return _editor != null;
		}

		/// <summary>
		/// Opens the editor of a cell that is not fixed: with a typed character (force false: only a
		/// printable one) as its text, or with '\r' on the cell's value. On a check box cell a space
		/// toggles it.
		/// </summary>
		internal bool StartEditing(int row, int col, char key, bool force)
		{
			if (!force && key < ' ') return false;
			if (!FinishEditing(false) || _grid._grid.IsCellFixed(row, col) || !_grid.CanStartEdit(row, col)) return false;
			if (key == ' ' && _grid.GetCellCheck(row, col) != CheckEnum.None)
				return ToggleCheck(row, col);
			EditorTypeEnum type = GetEditorType(row, col);
			if (type == EditorTypeEnum.None || type == EditorTypeEnum.PopUp)
			{
				if (type == EditorTypeEnum.PopUp && key == '\r')
				{
					_grid.OnCellButtonClick(row, col);
					return true;
				}
				return false;
			}
			if (_grid.OnStartEdit(row, col)) return false;

			object value = _grid.GetData(row, col);
			string text = _grid.EditMask != null ? _grid.GetDataDisplay(row, col) : value == null ? "" : value.ToString();
			Control ed;
			if (type == EditorTypeEnum.DropDown)
			{
				ComboBox cb = new ComboBox();
				string list = _grid.ComboList;
				// a list that starts with '|' may also take text of its own
				cb.DropDownStyle = list.StartsWith("|") ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
				foreach (string item in list.Split('|'))
					if (item.Length > 0) cb.Items.Add(item);
				if (key >= ' ') text = FindItem(cb, key.ToString(), text);
				cb.SelectedIndex = cb.Items.IndexOf(text);
				if (cb.DropDownStyle == ComboBoxStyle.DropDown) cb.Text = text;
				cb.DropDown += delegate { _grid.OnComboDropDown(_row, _col); };
				cb.DropDownClosed += delegate { _grid.OnComboCloseUp(_row, _col); };
				ed = cb;
			}
			else
			{
				TextBox tb;
				if (_grid.EditMask != null)
				{
					MaskedTextBox mb = new MaskedTextBox(_grid.EditMask);
					ed = mb;
					mb.Text = key >= ' ' ? key.ToString() : text;
					mb.TextAlign = _grid.GetCellStyleDisplay(row, col).GetEditorAlign(mb.Text);
				}
				else
				{
					ed = tb = new TextBox();
					tb.Text = key >= ' ' ? key.ToString() : text;
					tb.TextAlign = _grid.GetCellStyleDisplay(row, col).GetEditorAlign(tb.Text);
				}
				TextBoxBase tbb = (TextBoxBase)ed;
				tbb.BorderStyle = BorderStyle.None;
				// typed: the caret after the typed character (in a mask, its last filled position)
				if (key >= ' ') tbb.SelectionStart = ed is MaskedTextBox ? ((MaskedTextBox)ed).MaskedTextProvider.LastAssignedPosition + 1 : tbb.Text.Length; else tbb.SelectAll();
			}
			Font font = _grid.GetStyleDisplay(row, col).GetAttribute("Font") as Font;
			if (font != null) ed.Font = font;
			ed.KeyDown += EditorKeyDown;
			ed.KeyPress += EditorKeyPress;
			ed.KeyUp += EditorKeyUp;
			ed.TextChanged += delegate { if (_editor != null) _grid.OnChangeEdit(); };
			ed.PreviewKeyDown += delegate(object s, PreviewKeyDownEventArgs e)
			{
				if (e.KeyCode == Keys.Tab && _grid.KeyActionTab != KeyActionEnum.None) e.IsInputKey = true;
			};
			ed.LostFocus += delegate { if (_editor == ed && !ed.ContainsFocus) FinishEditing(false); };

			_row = row;
			_col = col;
			_type = type;
			_editor = ed;
			_grid.OnSetupEditor(row, col);
			UpdatePosition();
			_grid.Controls.Add(ed);
			ed.Focus();
			_grid.Invalidate(row, col);
			return true;
		}
		// the first item that starts with the typed text, else the cell's text
		static string FindItem(ComboBox cb, string typed, string text)
		{
			if (cb.DropDownStyle == ComboBoxStyle.DropDown) return typed;
			foreach (string item in cb.Items)
				if (item.StartsWith(typed, StringComparison.CurrentCultureIgnoreCase)) return item;
			return text;
		}

		/// <summary>
		/// A click on a cell: on its check box toggles it, on its button drops the list down or
		/// raises CellButtonClick; a double click opens the editor.
		/// </summary>
		internal bool StartEditing(int row, int col, Point ptMouse, bool dblClick)
		{
			Rectangle rc = _grid.GetCellRectDisplay(row, col);
			if (_grid.GetCellCheck(row, col) != CheckEnum.None &&
				_grid.GetCheckRect(row, col, _grid.GetStyleDisplay(row, col), rc).Contains(ptMouse))
				return _grid.CanStartEdit(row, col) && ToggleCheck(row, col);
			EditorTypeEnum type = GetEditorType(row, col);
			if (type != EditorTypeEnum.None && type != EditorTypeEnum.TextBox && _grid.CellHasButton(row, col) &&
				GetButtonRect(rc).Contains(ptMouse) && _grid.CanStartEdit(row, col))
			{
				if (type != EditorTypeEnum.DropDown)
				{
					_grid.OnCellButtonClick(row, col);
					return true;
				}
				if (!StartEditing(row, col, '\r', true)) return false;
				ComboBox cb = _editor as ComboBox;
				if (cb != null) cb.DroppedDown = true;
				return true;
			}
			return dblClick && StartEditing(row, col, '\r', true);
		}
		// toggles a check box (and those of the selection around it) unless ValidateEdit cancels
		bool ToggleCheck(int row, int col)
		{
			if (_grid.OnValidateEdit(row, col)) return false;
			_grid.ToggleCellCheck(row, col, true);
			_grid.OnAfterEdit(row, col);
			return true;
		}

		/// <summary>
		/// Ends editing: stores the editor's text (coerced to the column's DataType) unless
		/// cancelled. False, with the editor kept, when ValidateEdit cancels, an edit mask is not
		/// filled or the value cannot be stored (GridError).
		/// </summary>
		internal bool FinishEditing(bool cancel)
		{
			Control ed = _editor;
			if (ed == null) return true;
			int row = _row, col = _col;
			if (!cancel)
			{
				MaskedTextBox mb = ed as MaskedTextBox;
				bool valid = mb == null || mb.MaskCompleted;
				if (_grid.OnValidateEdit(row, col, valid) || !_grid.SetData(row, col, ed.Text))
				{
					if (_editor == ed) ed.Focus();
					return false;
				}
			}
			_editor = null;
			_row = _col = -1;
			bool focus = ed.ContainsFocus;
			_grid.Controls.Remove(ed);
			ed.Dispose();
			if (focus) _grid.Focus();
			_grid.Invalidate();
			if (!cancel) _grid.OnAfterEdit(row, col);
			return true;
		}

		// keys in the editor: the KeyDownEdit handler first; Escape cancels; Enter, Tab and (in a
		// text box) Up and Down finish and then move as they do in the grid
		internal void EditorKeyDown(object sender, KeyEventArgs e)
		{
			if (_editor == null) return;
			if (_grid.OnKeyDownEdit(_row, _col, e))
			{
				e.Handled = true;
				return;
			}
			switch (e.KeyCode)
			{
				case Keys.Escape:
					e.Handled = true;
					FinishEditing(true);
					break;
				case Keys.Up:
				case Keys.Down:
					if (_editor is ComboBox || e.Modifiers != Keys.None) break;
					goto case Keys.Enter;
				case Keys.Tab:
					if (_grid.KeyActionTab == KeyActionEnum.None) break;
					goto case Keys.Enter;
				case Keys.Enter:
					e.Handled = true;
					if (FinishEditing(false))
						_grid._kbdHandler.OnKeyDown(e);
					break;
			}
		}
		internal void EditorKeyPress(object sender, KeyPressEventArgs e)
		{
			if (_editor == null) return;
			if (_grid.OnKeyPressEdit(_row, _col, e) || e.KeyChar == '\r' || e.KeyChar == '\x1b' || e.KeyChar == '\t')
				e.Handled = true;
		}
		internal void EditorKeyUp(object sender, KeyEventArgs e)
		{
			if (_editor != null && _grid.OnKeyUpEdit(_row, _col, e))
				e.Handled = true;
		}

		/// <summary>Puts the editor over its cell (a text box beside the cell's button).</summary>
		internal void UpdatePosition()
		{
			if (_editor == null) return;
			Rectangle rc = _grid.GetCellRectEditor(_row, _col);
			if (_type == EditorTypeEnum.PopEdit)
				rc.Width -= GetButtonRect(rc).Width;
			_editor.Bounds = rc;
		}
		/// <summary>
		/// The editor of a cell: none for a check box cell; by the grid's ComboList "..." a
		/// button, "|..." text with a button, other lists a drop-down; else a text box.
		/// </summary>
		internal EditorTypeEnum GetEditorType(int row, int col)
		{
			string list = _grid.ComboList;
			if (_grid._grid.ShowValueAsCheck(row, col)) return EditorTypeEnum.None;
			if (list == null) return EditorTypeEnum.TextBox;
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
