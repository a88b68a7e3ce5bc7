using System;
using System.Collections;
using System.Drawing;
using System.Text;
using C1.Win.C1FlexGrid.Util;
using C1.Win.C1FlexGrid.Util.Styles;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The data of a grid: rows and columns, the cells' values, styles, images and check boxes,
	/// the selection and the styles. Tells its views of every change through OnGridChanged; one
	/// model may back several grids (DataSource).
	/// </summary>
	public partial class GridModel
	{
		// what one cell holds
		internal class Cell
		{
			internal object Data;
			internal Style Style;
			internal Image Image;
			internal CheckEnum Check;
			internal bool IsEmpty { get { return Data == null && Style == null && Image == null && Check == CheckEnum.None; } }
		}

		internal RowCollection _rows;
		internal ColumnCollection _cols;
		internal CellStyleCollection _styles;
		internal GridSelHandler _selHandler;
		internal GridTree _tree;
		internal GridDataSource _dataSource;
		internal string _dataMember = "";
		internal Column _mouseSortCol;
		internal bool _transparent;
		internal string _clipSeparators = "\t\n";
		internal string _comboList, _editMask;
		internal SubtotalPositionEnum _subtotalPosition;
		Image _buttonImage;
		bool _redraw = true;

		public event GridChangedEventHandler OnGridChanged;

		public GridModel(int rows, int cols, int fixedRows, int fixedCols)
		{
			_styles = new CellStyleCollection(this);
			int rowSize = System.Windows.Forms.Control.DefaultFont.Height + 3;
			_rows = new RowCollection(this, rows, fixedRows, rowSize);
			_cols = new ColumnCollection(this, cols, fixedCols, 5 * rowSize);
			_selHandler = new GridSelHandler(this);
			_tree = new GridTree(this);
		}

		#region notification
		internal void Notify(GridChangedTypeEnum type, int r1, int c1, int r2, int c2)
		{
			if (OnGridChanged != null)
				OnGridChanged(this, new GridChangedEventArgs(type, r1, c1, r2, c2));
		}
		// rows or columns were added, removed or resized
		internal void OnLayoutChanged(GridChangedTypeEnum type)
		{
			if (_selHandler != null) _selHandler.Clamp();
			Notify(type, -1, -1, -1, -1);
		}
		/// <summary>Whether views paint; turning it on brings them up to date.</summary>
		internal bool Redraw
		{
			get { return _redraw; }
			set
			{
				if (_redraw == value) return;
				_redraw = value;
				if (value) Notify(GridChangedTypeEnum.LayoutChanged, -1, -1, -1, -1);
			}
		}
		internal Image ButtonImage
		{
			get { return _buttonImage; }
			set { _buttonImage = value; Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		#endregion

		#region cells
		internal bool IsBadRowCol(int row, int col)
		{
			return row < 0 || row >= _rows.Count || col < 0 || col >= _cols.Count;
		}
		Cell GetCell(int row, int col, bool create)
		{
			if (IsBadRowCol(row, col))
				throw new ArgumentOutOfRangeException(string.Format("Cell ({0}, {1}) is outside the grid.", row, col));
			Row r = _rows[row];
			Column c = _cols[col];
			Cell cell = (Cell)r._cells[c];
			if (cell == null && create)
				r._cells[c] = cell = new Cell();
			return cell;
		}
		void Changed(int row, int col, Cell cell)
		{
			if (cell.IsEmpty)
				_rows[row]._cells.Remove(_cols[col]);
			Notify(GridChangedTypeEnum.RepaintCell, row, col, row, col);
		}

		internal object GetData(int row, int col)
		{
			object bound;
			if (_dataSource != null && _dataSource.GetValue(row, col, out bound))
				return bound;
			Cell cell = GetCell(row, col, false);
			return cell == null ? null : cell.Data;
		}
		/// <summary>
		/// Stores a value. With coerce, a value for a data cell of a typed column is converted to
		/// the column's DataType (empty text stores null); false if it cannot be.
		/// </summary>
		internal bool SetData(int row, int col, object data, bool coerce)
		{
			Cell cell = GetCell(row, col, true);
			if (data == DBNull.Value) data = null;
			Type t = _cols[col].DataType;
			if (coerce && data != null && t != null && !t.IsInstanceOfType(data) && !IsCellFixed(row, col))
			{
				if (data is string && ((string)data).Length == 0)
					data = null;
				else
				{
					object v = Types.Coerce(data, t);
					if (v == null)
					{
						Changed(row, col, cell);
						return false;
					}
					data = v;
				}
			}
			if (_dataSource != null && _dataSource.IsBound(row, col))
			{
				bool done = _dataSource.SetValue(row, col, data);
				// the list may have reloaded the grid (a filter took the row out)
				if (!IsBadRowCol(row, col)) Changed(row, col, cell);
				return done;
			}
			cell.Data = data;
			Changed(row, col, cell);
			return true;
		}
		/// <summary>The value as shown: formatted by the column's Format; "" for none.</summary>
		internal string GetDataDisplay(int row, int col)
		{
			object v = GetData(row, col);
			if (v == null) return "";
			string fmt = _cols[col].Format;
			if (fmt != null && fmt.Length > 0 && v is IFormattable && !IsCellFixed(row, col))
				return ((IFormattable)v).ToString(fmt, null);
			return v.ToString();
		}
		internal string GetDataDisplay(int row, int col, out Image img, out CheckEnum chk)
		{
			img = GetCellImage(row, col);
			chk = GetCellCheck(row, col);
			return GetDataDisplay(row, col);
		}

		internal Style GetCellStyle(int row, int col)
		{
			Cell cell = GetCell(row, col, false);
			return cell == null ? null : cell.Style;
		}
		internal void SetCellStyle(int row, int col, Style s)
		{
			Cell cell = GetCell(row, col, true);
			cell.Style = s;
			Changed(row, col, cell);
		}
		internal Image GetCellImage(int row, int col)
		{
			Cell cell = GetCell(row, col, false);
			return cell == null ? null : cell.Image;
		}
		internal void SetCellImage(int row, int col, Image img)
		{
			Cell cell = GetCell(row, col, true);
			cell.Image = img;
			Changed(row, col, cell);
		}

		/// <summary>Whether the cell's value shows as a check box: data cells of bool columns.</summary>
		internal bool ShowValueAsCheck(int row, int col)
		{
			return _cols[col].DataType == typeof(bool) && !IsCellFixed(row, col);
		}
		/// <summary>The cell's own check box, or for a bool cell its value as one.</summary>
		internal CheckEnum GetCellCheck(int row, int col)
		{
			Cell cell = GetCell(row, col, false);
			if (cell != null && cell.Check != CheckEnum.None)
				return cell.Check;
			if (ShowValueAsCheck(row, col))
				return true.Equals(GetData(row, col)) ? CheckEnum.Checked : CheckEnum.Unchecked;
			return CheckEnum.None;
		}
		/// <summary>Sets the check box; a bool cell stores it as its value.</summary>
		internal void SetCellCheck(int row, int col, CheckEnum check)
		{
			if (ShowValueAsCheck(row, col) && check != CheckEnum.None)
			{
				SetData(row, col, check == CheckEnum.Checked || check == CheckEnum.TSChecked, true);
				return;
			}
			Cell cell = GetCell(row, col, true);
			cell.Check = check;
			Changed(row, col, cell);
		}
		#endregion

		#region styles
		internal Style GetStyle(CellStyleEnum e)
		{
			return _styles[e]._style;
		}
		/// <summary>
		/// The style a cell is drawn with: its own, else the style of its area (fixed, frozen,
		/// alternate or normal rows).
		/// </summary>
		internal Style GetStyleDisplay(int row, int col)
		{
			Style s = GetCellStyle(row, col);
			if (s != null) return s;
			if (IsCellFixed(row, col)) return GetStyle(CellStyleEnum.Fixed);
			if (IsCellFrozen(row, col)) return GetStyle(CellStyleEnum.Frozen);
			if ((row - _rows.Fixed) % 2 == 1) return GetStyle(CellStyleEnum.Alternate);
			return GetStyle(CellStyleEnum.Normal);
		}
		#endregion

		#region cell states
		internal bool IsCellFixed(int row, int col)
		{
			return row < _rows.Fixed || col < _cols.Fixed;
		}
		internal bool IsCellFrozen(int row, int col)
		{
			return !IsCellFixed(row, col) &&
				(row < _rows.Fixed + _rows.Frozen || col < _cols.Fixed + _cols.Frozen);
		}
		internal bool IsCellCursor(int row, int col)
		{
			CellRange rg = _selHandler._range;
			return row == rg.r1 && col == rg.c1;
		}
		internal bool IsCellSelected(int row, int col)
		{
			if (_selHandler.SelectionMode == SelectionModeEnum.ListBox)
				return row >= 0 && row < _rows.Count && _rows[row].Selected;
			return _selHandler.GetRange().Contains(row, col);
		}
		/// <summary>The cell's rectangle in the content (not scrolled).</summary>
		internal Rectangle GetCellRect(int row, int col)
		{
			return new Rectangle(_cols[col].Left, _rows[row].Top, _cols[col].WidthDisplay, _rows[row].HeightDisplay);
		}
		#endregion

		#region sorting
		/// <summary>
		/// Shows the sort glyph on a column header (col -1 or order None: on none); the column
		/// takes the order unless it is UseColSort (the column keeps its own).
		/// </summary>
		internal void ShowSortAt(SortFlags order, int col)
		{
			if (col < 0 || col >= _cols.Count || order == SortFlags.None)
				_mouseSortCol = null;
			else
			{
				_mouseSortCol = _cols[col];
				if ((order & SortFlags.UseColSort) == 0)
					_mouseSortCol.Sort = order;
			}
			Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1);
		}
		/// <summary>
		/// Sorts the rows of a range by its columns, the left one first: each in the order given,
		/// or with UseColSort in the column's own Sort (a column sorted None is no key); a bound
		/// grid has its list sorted by the range's columns.
		/// </summary>
		internal void Sort(SortFlags order, CellRange rg)
		{
			rg = Bound(rg);
			if (IsDataBound())
			{
				_dataSource.Sort(order, rg.c1, rg.c2);
				return;
			}
			ArrayList keys = new ArrayList();
			for (int c = rg.c1; c <= rg.c2; c++)
			{
				SortFlags f = (order & SortFlags.UseColSort) != 0 ? _cols[c].Sort : order;
				if ((f & (SortFlags.Ascending | SortFlags.Descending)) != 0)
					keys.Add(new object[] { _cols[c], f });
			}
			if (keys.Count > 0)
				Sort(rg.r1, rg.r2 - rg.r1 + 1, new RowComparer(keys));
		}
		/// <summary>
		/// Sorts count rows from index with a comparer of Row objects (Row.Index still gives each
		/// row's place before the sort); rows it finds equal keep their order.
		/// </summary>
		internal void Sort(int index, int count, IComparer compare)
		{
			if (count < 2 || index < 0 || index + count > _rows.Count) return;
			Row[] rows = new Row[count];
			_rows._items.CopyTo(index, rows, 0, count);
			_rows.Update();
			Array.Sort(rows, new StableComparer(compare));
			for (int i = 0; i < count; i++)
				_rows._items[index + i] = rows[i];
			_rows.OnChanged(GridChangedTypeEnum.RowMoved);
		}
		class StableComparer : IComparer
		{
			IComparer _cmp;
			internal StableComparer(IComparer cmp) { _cmp = cmp; }
			public int Compare(object x, object y)
			{
				int r = _cmp.Compare(x, y);
				return r != 0 ? r : ((Row)x)._index - ((Row)y)._index;
			}
		}
		// compares rows by the values of key columns; values of no common order by their text
		class RowComparer : IComparer
		{
			ArrayList _keys;
			internal RowComparer(ArrayList keys) { _keys = keys; }
			public int Compare(object x, object y)
			{
				foreach (object[] key in _keys)
				{
					Cell a = (Cell)((Row)x)._cells[key[0]], b = (Cell)((Row)y)._cells[key[0]];
					object va = a == null ? null : a.Data, vb = b == null ? null : b.Data;
					SortFlags f = (SortFlags)key[1];
					int r = Types.Compare(va, vb);
					if (r == -2)
						r = string.Compare(va.ToString(), vb.ToString(), (f & SortFlags.IgnoreCase) != 0);
					else if (va is string && vb is string && (f & SortFlags.IgnoreCase) != 0)
						r = string.Compare((string)va, (string)vb, true);
					if (r != 0)
						return (f & SortFlags.Descending) != 0 ? -r : r;
				}
				return 0;
			}
		}
		#endregion

		#region clip and clear
		// the range within the grid, corners in order
		CellRange Bound(CellRange rg)
		{
			rg.Normalize();
			rg.r1 = Math.Max(rg.r1, 0);
			rg.c1 = Math.Max(rg.c1, 0);
			rg.r2 = Math.Min(rg.r2, _rows.Count - 1);
			rg.c2 = Math.Min(rg.c2, _cols.Count - 1);
			return rg;
		}
		/// <summary>
		/// The range as text: cells as shown, separated by the first clip separator, rows by the
		/// second; skipHidden leaves out hidden rows and columns.
		/// </summary>
		internal string GetClipRange(CellRange rg, bool skipHidden)
		{
			rg = Bound(rg);
			StringBuilder sb = new StringBuilder();
			bool firstRow = true;
			for (int r = rg.r1; r <= rg.r2; r++)
			{
				if (skipHidden && _rows[r].HeightDisplay == 0) continue;
				if (!firstRow) sb.Append(_clipSeparators[1]);
				firstRow = false;
				AppendRow(sb, r, rg.c1, rg.c2, skipHidden);
			}
			return sb.ToString();
		}
		void AppendRow(StringBuilder sb, int r, int c1, int c2, bool skipHidden)
		{
			bool first = true;
			for (int c = c1; c <= c2; c++)
			{
				if (skipHidden && _cols[c].WidthDisplay == 0) continue;
				if (!first) sb.Append(_clipSeparators[0]);
				first = false;
				sb.Append(GetDataDisplay(r, c));
			}
		}
		/// <summary>The selected rows (list box selection) as text, data columns only.</summary>
		internal string GetClipSelRows(bool skipHidden)
		{
			StringBuilder sb = new StringBuilder();
			bool first = true;
			for (int r = _rows.Fixed; r < _rows.Count; r++)
			{
				if (!_rows[r].Selected || (skipHidden && _rows[r].HeightDisplay == 0)) continue;
				if (!first) sb.Append(_clipSeparators[1]);
				first = false;
				AppendRow(sb, r, _cols.Fixed, _cols.Count - 1, skipHidden);
			}
			return sb.ToString();
		}
		/// <summary>
		/// Puts text (as from GetClipRange) into the cells from the range's top left: within the
		/// range, or for a single cell as far as the text reaches in the grid.
		/// </summary>
		internal void SetClipRange(CellRange rg, string text, bool skipHidden)
		{
			if (text == null) text = "";
			bool single = rg.IsSingleCell;
			rg.Normalize();
			string[] rows = text.Split(_clipSeparators[1]);
			int nRows = rows.Length;
			if (nRows > 1 && rows[nRows - 1].Length == 0) nRows--;
			int r = rg.r1;
			for (int i = 0; i < nRows; i++, r++)
			{
				while (skipHidden && r < _rows.Count && _rows[r].HeightDisplay == 0) r++;
				if (r >= _rows.Count || (!single && r > rg.r2)) break;
				string[] cells = rows[i].Split(_clipSeparators[0]);
				int c = rg.c1;
				for (int j = 0; j < cells.Length; j++, c++)
				{
					while (skipHidden && c < _cols.Count && _cols[c].WidthDisplay == 0) c++;
					if (c >= _cols.Count || (!single && c > rg.c2)) break;
					SetData(r, c, cells[j], true);
				}
			}
		}
		/// <summary>Clears the content (values, images, check boxes) and/or the styles of a range.</summary>
		internal void Clear(ClearFlags flags, CellRange rg)
		{
			rg = Bound(rg);
			for (int r = rg.r1; r <= rg.r2; r++)
			{
				Row row = _rows[r];
				for (int c = rg.c1; c <= rg.c2; c++)
				{
					Cell cell = (Cell)row._cells[_cols[c]];
					if (cell == null) continue;
					if ((flags & ClearFlags.Content) != 0)
					{
						cell.Data = null;
						cell.Image = null;
						cell.Check = CheckEnum.None;
					}
					if ((flags & ClearFlags.Style) != 0)
						cell.Style = null;
					if (cell.IsEmpty)
						row._cells.Remove(_cols[c]);
				}
			}
			Notify(GridChangedTypeEnum.RepaintRange, rg.r1, rg.c1, rg.r2, rg.c2);
		}
		#endregion

		#region data binding
		internal bool IsDataBound()
		{
			return _dataSource != null;
		}
		internal object GetDataSource()
		{
			return _dataSource == null ? null : _dataSource._source;
		}
		/// <summary>Binds to a data source; null unbinds.</summary>
		internal void SetDataSource(C1FlexGridBase grid, object value)
		{
			if (value == null)
			{
				if (_dataSource == null) return;
				_dataSource.Detach();
				_dataSource = null;
				Notify(GridChangedTypeEnum.LayoutChanged, -1, -1, -1, -1);
				return;
			}
			if (value is C1FlexGridBase || value is GridModel)
			{
				grid.DataSource = value;
				return;
			}
			GridDataSource ds = new GridDataSource(this, grid, value, _dataMember);
			if (_dataSource != null) _dataSource.Detach();
			_dataSource = ds;
			ds.Load(true);
			if (grid != null) grid.OnDataRefresh(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1));
		}
		internal string GetDataMember()
		{
			return _dataMember;
		}
		internal void SetDataMember(C1FlexGridBase grid, string value)
		{
			_dataMember = value == null ? "" : value;
			if (_dataSource != null)
				SetDataSource(grid, _dataSource._source);
		}
		internal void SetDataBinding(C1FlexGridBase grid, object dataSource, string dataMember)
		{
			_dataMember = dataMember == null ? "" : dataMember;
			SetDataSource(grid, dataSource);
		}
		#endregion

		#region statistics and outline
		internal SubtotalPositionEnum SubtotalPosition
		{
			get { return _subtotalPosition; }
			set { _subtotalPosition = value; }
		}
		/// <summary>The row at the far end of a node's children (the node's row when it has none).</summary>
		internal int CheckNodeChildren(int row, int level)
		{
			return _tree.LastChild(row, level);
		}
		#endregion
	}
}
