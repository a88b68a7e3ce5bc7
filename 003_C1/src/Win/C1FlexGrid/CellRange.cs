using System;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// A range of cells, from the anchor (r1, c1) to the moving corner (r2, c2). A value type:
	/// copies may be changed freely.
	/// </summary>
	public struct CellRange
	{
		internal GridModel _grid;
		public int r1, c1, r2, c2;

		public CellRange(GridModel grid, int row, int col) : this(grid, row, col, row, col)
		{
		}
		public CellRange(GridModel grid, int row1, int col1, int row2, int col2)
		{
			_grid = grid;
			r1 = row1; c1 = col1; r2 = row2; c2 = col2;
		}

		/// <summary>Orders the corners so that r1 &lt;= r2 and c1 &lt;= c2.</summary>
		public void Normalize()
		{
			int t;
			if (r1 > r2) { t = r1; r1 = r2; r2 = t; }
			if (c1 > c2) { t = c1; c1 = c2; c2 = t; }
		}

		public bool IsSingleCell
		{
			get { return r1 == r2 && c1 == c2; }
		}

		/// <summary>Whether the cell lies in the range, whichever way its corners run.</summary>
		public bool Contains(int row, int col)
		{
			return row >= Math.Min(r1, r2) && row <= Math.Max(r1, r2) &&
				   col >= Math.Min(c1, c2) && col <= Math.Max(c1, c2);
		}
	}
}
