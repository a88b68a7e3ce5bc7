using System;
using System.Collections;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// A row or a column: its size (-1 takes the collection's default), position and settings.
	/// </summary>
	public abstract class RowCol
	{
		internal RowColCollection _coll;
		internal int _size = -1;
		internal int _index, _pos;
		internal bool _allowEditing = true;

		/// <summary>Position of the item in its collection.</summary>
		public int Index
		{
			get { _coll.Update(); return _index; }
		}
		internal int SizeDisplay
		{
			get { return _treeHidden ? 0 : _size < 0 ? _coll._defaultSize : _size; }
		}
		// a row under a collapsed outline node shows with no height
		internal bool _treeHidden;
		internal int Position
		{
			get { _coll.Update(); return _pos; }
		}
		internal int End
		{
			get { return Position + SizeDisplay; }
		}
		internal void SetSize(int value)
		{
			if (value < 0) value = -1;
			if (_size == value) return;
			_size = value;
			_coll.OnChanged(GridChangedTypeEnum.LayoutChanged);
		}
		public bool AllowEditing
		{
			get { return _allowEditing; }
			set { _allowEditing = value; }
		}
	}

	/// <summary>
	/// The rows or the columns of a grid: the first Fixed items are headers, the next Frozen ones
	/// do not scroll.
	/// </summary>
	public abstract class RowColCollection
	{
		internal GridModel _grid;
		internal ArrayList _items = new ArrayList();
		internal int _fixed, _frozen, _defaultSize;
		bool _dirty = true;

		internal RowColCollection(GridModel grid, int count, int fixedCount, int defaultSize)
		{
			_grid = grid;
			_defaultSize = defaultSize;
			for (int i = 0; i < count; i++)
				_items.Add(NewItem());
			_fixed = Math.Min(fixedCount, count);
		}
		internal abstract RowCol NewItem();

		internal RowCol At(int index)
		{
			return (RowCol)_items[index];
		}
		public RowCol this[int index]
		{
			get { return At(index); }
		}

		public int Count
		{
			get { return _items.Count; }
			set
			{
				if (value < 0) value = 0;
				if (value == _items.Count) return;
				bool added = value > _items.Count;
				while (_items.Count < value)
					_items.Add(NewItem());
				if (!added)
				{
					for (int i = value; i < _items.Count; i++)
						OnRemove(At(i));
					_items.RemoveRange(value, _items.Count - value);
					if (_fixed > value) _fixed = value;
					if (_fixed + _frozen > value) _frozen = value - _fixed;
				}
				OnChanged(added ? AddedType : GridChangedTypeEnum.LayoutChanged);
			}
		}
		/// <summary>Number of header items; the collection grows to hold them.</summary>
		public int Fixed
		{
			get { return _fixed; }
			set
			{
				if (value < 0) value = 0;
				if (value == _fixed) return;
				_fixed = value;
				Grow();
			}
		}
		/// <summary>Number of items after the headers that stay in view while the rest scrolls.</summary>
		public int Frozen
		{
			get { return _frozen; }
			set
			{
				if (value < 0) value = 0;
				if (value == _frozen) return;
				_frozen = value;
				Grow();
			}
		}
		void Grow()
		{
			if (_fixed + _frozen > Count)
				Count = _fixed + _frozen;
			else
				OnChanged(GridChangedTypeEnum.LayoutChanged);
		}
		/// <summary>Size of the items that have none of their own.</summary>
		public int DefaultSize
		{
			get { return _defaultSize; }
			set
			{
				if (value < 0 || value == _defaultSize) return;
				_defaultSize = value;
				OnChanged(GridChangedTypeEnum.LayoutChanged);
			}
		}

		/// <summary>Index of the visible item at a position in the content, or -1.</summary>
		public int GetItemAt(int position)
		{
			Update();
			int lo = 0, hi = _items.Count - 1;
			while (lo <= hi)
			{
				int mid = (lo + hi) / 2;
				RowCol rc = At(mid);
				if (position < rc._pos) hi = mid - 1;
				else if (position >= rc._pos + rc.SizeDisplay) lo = mid + 1;
				else return mid;
			}
			return -1;
		}

		internal virtual GridChangedTypeEnum AddedType
		{
			get { return GridChangedTypeEnum.LayoutChanged; }
		}
		internal virtual void OnRemove(RowCol item)
		{
		}
		internal void Insert(int index, RowCol item)
		{
			_items.Insert(index, item);
			OnChanged(AddedType);
		}
		internal void RemoveAt(int index)
		{
			OnRemove(At(index));
			_items.RemoveAt(index);
			if (_fixed > _items.Count) _fixed = _items.Count;
			if (_fixed + _frozen > _items.Count) _frozen = _items.Count - _fixed;
			OnChanged(GridChangedTypeEnum.LayoutChanged);
		}
		internal void OnChanged(GridChangedTypeEnum type)
		{
			_dirty = true;
			if (_grid != null) _grid.OnLayoutChanged(type);
		}
		// recompute indexes and positions after a change
		internal void Update()
		{
			if (!_dirty) return;
			int pos = 0;
			for (int i = 0; i < _items.Count; i++)
			{
				RowCol rc = At(i);
				rc._coll = this;
				rc._index = i;
				rc._pos = pos;
				pos += rc.SizeDisplay;
			}
			_dirty = false;
		}
	}

	/// <summary>A grid row; holds its cells.</summary>
	public class Row : RowCol
	{
		internal Hashtable _cells = new Hashtable();
		internal bool _selected;
		internal Node _node;

		public int Top { get { return Position; } }
		public int Bottom { get { return End; } }
		public int HeightDisplay { get { return SizeDisplay; } }
		/// <summary>Height in pixels; -1 takes the default.</summary>
		public int Height
		{
			get { return _size; }
			set { SetSize(value); }
		}
		/// <summary>Whether the row is selected (list box selection).</summary>
		public bool Selected
		{
			get { return _selected; }
			set
			{
				if (_selected == value) return;
				_selected = value;
				int r = Index;
				_coll._grid.Notify(GridChangedTypeEnum.RowSelected, r, -1, r, -1);
			}
		}
		/// <summary>The outline node of this row, or null for a data row.</summary>
		public Node Node { get { return _node; } }
	}

	/// <summary>A grid column: its size and the type, format and name of its data.</summary>
	public class Column : RowCol
	{
		string _name, _format;
		Type _dataType;
		internal SortFlags _sort;

		public int Left { get { return Position; } }
		public int Right { get { return End; } }
		public int WidthDisplay { get { return SizeDisplay; } }
		/// <summary>Width in pixels; -1 takes the default.</summary>
		public int Width
		{
			get { return _size; }
			set { SetSize(value); }
		}
		/// <summary>Name by which Cols[name] finds the column.</summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		/// <summary>Type the values of the column's cells are coerced to; null keeps them as given.</summary>
		public Type DataType
		{
			get { return _dataType; }
			set { _dataType = value; _coll._grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		/// <summary>Format string the column's values are shown with.</summary>
		public string Format
		{
			get { return _format; }
			set { _format = value; _coll._grid.Notify(GridChangedTypeEnum.RepaintGrid, -1, -1, -1, -1); }
		}
		/// <summary>Sort order of the column, used by sorts with SortFlags.UseColSort.</summary>
		public SortFlags Sort
		{
			get { return _sort; }
			set { _sort = value; }
		}
	}

	public class RowCollection : RowColCollection
	{
		internal RowCollection(GridModel grid, int count, int fixedCount, int defaultSize)
			: base(grid, count, fixedCount, defaultSize)
		{
		}
		internal override RowCol NewItem()
		{
			Row r = new Row();
			r._coll = this;
			return r;
		}
		internal override GridChangedTypeEnum AddedType
		{
			get { return GridChangedTypeEnum.RowAdded; }
		}
		public new Row this[int index]
		{
			get { return (Row)At(index); }
		}
		/// <summary>Inserts an empty row at the index (Count appends).</summary>
		public Row Insert(int index)
		{
			Row r = (Row)NewItem();
			Insert(index, r);
			return r;
		}
		public void Remove(int index)
		{
			RemoveAt(index);
		}
	}

	public class ColumnCollection : RowColCollection
	{
		internal ColumnCollection(GridModel grid, int count, int fixedCount, int defaultSize)
			: base(grid, count, fixedCount, defaultSize)
		{
		}
		internal override RowCol NewItem()
		{
			Column c = new Column();
			c._coll = this;
			return c;
		}
		// a removed column's cells go with it
		internal override void OnRemove(RowCol item)
		{
			foreach (Row r in _grid._rows._items)
				r._cells.Remove(item);
		}
		public new Column this[int index]
		{
			get { return (Column)At(index); }
		}
		public Column this[string name]
		{
			get
			{
				foreach (Column c in _items)
					if (c.Name == name)
						return c;
				throw new ArgumentException("No column is named '" + name + "'.");
			}
		}
		/// <summary>Index of the last column that shows, or -1.</summary>
		public int GetLastVisible()
		{
			for (int i = _items.Count - 1; i >= 0; i--)
				if (At(i).SizeDisplay > 0)
					return i;
			return -1;
		}
	}
}
