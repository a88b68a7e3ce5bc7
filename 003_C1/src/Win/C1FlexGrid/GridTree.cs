using System;
using System.Drawing;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The outline tree: the column it is drawn in (-1: none) and its indent. Rows become nodes
	/// with the outline work, which is not written yet; data rows take no indent.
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
			int max = -1;
			foreach (Row r in _grid._rows._items)
				if (r.Node != null && r.Node.Level > max)
					max = r.Node.Level;
			return (max + 1) * _indent;
		}
		/// <summary>Left/right keys on a row: data rows do not collapse or expand; the row stays.</summary>
		internal int HandleKey(int row, MoveCursorEnum move)
		{
			if (row < 0 || row >= _grid._rows.Count || _grid._rows[row].Node == null) return row;
			throw new NotImplementedException("Outline nodes are not written yet.");
		}
		internal void DrawButtonBar(Graphics g, C1.Win.C1FlexGrid.Util.Styles.Style s, Rectangle rc, string str, Image img)
		{
			throw new NotImplementedException("Outline nodes are not written yet.");
		}
		internal void DrawNode(C1FlexGridBase grid, Graphics g, Rectangle rc, Node nd, int row)
		{
			throw new NotImplementedException("Outline nodes are not written yet.");
		}
	}
}
