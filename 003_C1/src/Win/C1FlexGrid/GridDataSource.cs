using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// A bound data source: the list that the grid's binding context gives for the source and
	/// member (a DataTable's or DataSet table's view, a DataView, any list). Binding makes one
	/// column per item property, its name in the header, and one row per item; the cells of those
	/// rows and columns read and write the items. Changes of the list repaint or reload the grid
	/// and raise AfterDataRefresh.
	/// </summary>
	internal class GridDataSource
	{
		GridModel _grid;
		C1FlexGridBase _view;
		internal object _source;
		CurrencyManager _cm;
		IList _list;
		Hashtable _items = new Hashtable();	// Row -> list item
		Hashtable _props = new Hashtable();	// Column -> PropertyDescriptor

		internal GridDataSource(GridModel grid, C1FlexGridBase view, object source, string member)
		{
			BindingContext bc = view != null && view.BindingContext != null ? view.BindingContext : new BindingContext();
			_cm = bc[source, member] as CurrencyManager;
			if (_cm == null)
				throw new ArgumentException("The data source is not a list.", "DataSource");
			_grid = grid;
			_view = view;
			_source = source;
			_list = _cm.List;
			if (_list is IBindingList)
				((IBindingList)_list).ListChanged += new ListChangedEventHandler(OnListChanged);
		}
		internal void Detach()
		{
			if (_list is IBindingList)
				((IBindingList)_list).ListChanged -= new ListChangedEventHandler(OnListChanged);
		}

		/// <summary>
		/// Fills the grid from the list: with columns, one per item property (replacing the
		/// scrollable columns); always the rows, one per item (replacing the rows below the header).
		/// </summary>
		internal void Load(bool columns)
		{
			RowCollection rows = _grid._rows;
			ColumnCollection cols = _grid._cols;
			if (columns)
			{
				PropertyDescriptorCollection props = _cm.GetItemProperties();
				_props.Clear();
				cols.Count = cols.Fixed;
				cols.Count = cols.Fixed + props.Count;
				for (int i = 0; i < props.Count; i++)
				{
					Column c = cols[cols.Fixed + i];
					PropertyDescriptor pd = props[i];
					_props[c] = pd;
					c.Name = pd.Name;
					c.DataType = Nullable.GetUnderlyingType(pd.PropertyType) != null ? Nullable.GetUnderlyingType(pd.PropertyType) : pd.PropertyType;
					if (rows.Fixed > 0)
						_grid.SetData(0, cols.Fixed + i, pd.Name, false);
				}
			}
			_items.Clear();
			rows.Count = rows.Fixed;
			rows.Count = rows.Fixed + _list.Count;
			for (int i = 0; i < _list.Count; i++)
				_items[rows[rows.Fixed + i]] = _list[i];
			UpdateSortGlyph();
			if (_view != null && _view.AutoResize)
				_view.AutoSizeCols();
		}
		void OnListChanged(object sender, ListChangedEventArgs e)
		{
			if (e.ListChangedType == ListChangedType.ItemChanged)
				_grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1);
			else
				Load(e.ListChangedType == ListChangedType.PropertyDescriptorAdded ||
					e.ListChangedType == ListChangedType.PropertyDescriptorChanged ||
					e.ListChangedType == ListChangedType.PropertyDescriptorDeleted);
			if (_view != null)
				_view.OnDataRefresh(e);
		}

		/// <summary>Whether the cell belongs to a bound row and a bound column.</summary>
		internal bool IsBound(int row, int col)
		{
			return !_grid.IsBadRowCol(row, col) && _items.ContainsKey(_grid._rows[row]) && _props.ContainsKey(_grid._cols[col]);
		}
		internal bool GetValue(int row, int col, out object value)
		{
			value = null;
			if (!IsBound(row, col)) return false;
			value = ((PropertyDescriptor)_props[_grid._cols[col]]).GetValue(_items[_grid._rows[row]]);
			if (value == DBNull.Value) value = null;
			return true;
		}
		/// <summary>
		/// Writes a value to the item and ends its edit, so the list holds it at once; false when
		/// the property is read-only or the item refuses the value.
		/// </summary>
		internal bool SetValue(int row, int col, object value)
		{
			PropertyDescriptor pd = (PropertyDescriptor)_props[_grid._cols[col]];
			object item = _items[_grid._rows[row]];
			if (pd.IsReadOnly) return false;
			IEditableObject edit = item as IEditableObject;
			try
			{
				// data rows take DBNull for no value
				if (value == null && item is System.Data.DataRowView) value = DBNull.Value;
				pd.SetValue(item, value);
				if (edit != null) edit.EndEdit();
				return true;
			}
			catch (Exception x)
			{
				if (!(x is ArgumentException || x is InvalidCastException || x is FormatException || x is System.Data.DataException)) throw;
				if (edit != null) edit.CancelEdit();
				return false;
			}
		}

		/// <summary>
		/// Shows the sort glyph on the column the list is sorted by, the last key of several (none
		/// if unsorted).
		/// </summary>
		internal void UpdateSortGlyph()
		{
			IBindingList bl = _list as IBindingList;
			IBindingListView blv = _list as IBindingListView;
			PropertyDescriptor pd = null;
			ListSortDirection dir = ListSortDirection.Ascending;
			if (blv != null && blv.SupportsAdvancedSorting && blv.SortDescriptions != null && blv.SortDescriptions.Count > 0)
			{
				ListSortDescription last = blv.SortDescriptions[blv.SortDescriptions.Count - 1];
				pd = last.PropertyDescriptor;
				dir = last.SortDirection;
			}
			else if (bl != null && bl.SupportsSorting && bl.IsSorted)
			{
				pd = bl.SortProperty;
				dir = bl.SortDirection;
			}
			int col = -1;
			foreach (DictionaryEntry de in _props)
				if (pd != null && ((PropertyDescriptor)de.Value).Name == pd.Name)
					col = ((Column)de.Key).Index;
			_grid.ShowSortAt(col < 0 ? SortFlags.None : dir == ListSortDirection.Ascending ? SortFlags.Ascending : SortFlags.Descending, col);
		}
		/// <summary>
		/// Sorts the list by the bound columns col1 to col2 (each by its own Sort order with
		/// UseColSort); a list that sorts by one property only sorts by col2, one that cannot sort
		/// stays as it is.
		/// </summary>
		internal void Sort(SortFlags order, int col1, int col2)
		{
			IBindingList bl = _list as IBindingList;
			if (bl == null || !bl.SupportsSorting) return;
			ArrayList sorts = new ArrayList();
			for (int c = Math.Min(col1, col2); c <= Math.Max(col1, col2); c++)
			{
				PropertyDescriptor pd = (PropertyDescriptor)_props[_grid._cols[c]];
				SortFlags f = (order & SortFlags.UseColSort) != 0 ? _grid._cols[c].Sort : order;
				if (pd != null && (f & (SortFlags.Ascending | SortFlags.Descending)) != 0)
					sorts.Add(new ListSortDescription(pd, (f & SortFlags.Descending) != 0 ? ListSortDirection.Descending : ListSortDirection.Ascending));
			}
			if (sorts.Count == 0) return;
			IBindingListView blv = bl as IBindingListView;
			if (sorts.Count > 1 && blv != null && blv.SupportsAdvancedSorting)
				blv.ApplySort(new ListSortDescriptionCollection((ListSortDescription[])sorts.ToArray(typeof(ListSortDescription))));
			else
			{
				ListSortDescription last = (ListSortDescription)sorts[sorts.Count - 1];
				bl.ApplySort(last.PropertyDescriptor, last.SortDirection);
			}
		}
		/// <summary>Leaving the grid ends an edit still open on the current item.</summary>
		internal void OnLostFocus()
		{
			_cm.EndCurrentEdit();
		}
	}
}
