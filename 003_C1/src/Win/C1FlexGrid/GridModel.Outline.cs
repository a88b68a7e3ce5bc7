using System;
using System.Collections;
using C1.Win.C1FlexGrid.Util;

namespace C1.Win.C1FlexGrid
{
	// statistics, subtotals and searching
	public partial class GridModel
	{
		/// <summary>
		/// A statistic of the cells of a range (r1 = r2 = -1: of the selected rows). Sum, Average,
		/// Max and Min take the cells that hold numbers (numeric text too), Count every cell that
		/// holds a value; ExcludeNodes leaves out outline node rows. No numbers give 0.
		/// </summary>
		internal double Aggregate(AggregateEnum function, CellRange rg, AggregateFlags flags)
		{
			bool selRows = rg.r1 == -1 && rg.r2 == -1;
			if (selRows)
			{
				rg.r1 = _rows.Fixed;
				rg.r2 = _rows.Count - 1;
			}
			rg = Bound(rg);
			double sum = 0, min = double.MaxValue, max = double.MinValue;
			int count = 0, numbers = 0;
			for (int r = rg.r1; r <= rg.r2; r++)
			{
				if (selRows && !_rows[r].Selected) continue;
				if ((flags & AggregateFlags.ExcludeNodes) != 0 && _rows[r].Node != null) continue;
				for (int c = rg.c1; c <= rg.c2; c++)
				{
					object v = GetData(r, c);
					if (v == null || (v is string && ((string)v).Length == 0)) continue;
					count++;
					double d = Types.CoerceDouble(v);
					if (double.IsNaN(d)) continue;
					numbers++;
					sum += d;
					min = Math.Min(min, d);
					max = Math.Max(max, d);
				}
			}
			switch (function)
			{
				case AggregateEnum.Sum: return sum;
				case AggregateEnum.Count: return count;
				case AggregateEnum.Average: return numbers == 0 ? 0 : sum / numbers;
				case AggregateEnum.Max: return numbers == 0 ? 0 : max;
				case AggregateEnum.Min: return numbers == 0 ? 0 : min;
			}
			return 0;
		}

		/// <summary>
		/// Groups the data rows by the text of columns groupFrom to groupTo (-1: all rows between
		/// nodes of this level or a lower one form one group) and gives each group a node row of the
		/// level, above or below its data (SubtotalPosition), holding the caption in column groupTo
		/// (or the tree column) and the aggregate of column totalOn. A node of the level already next
		/// to a group is reused, so several columns can be totalled. Function None removes every
		/// node row.
		/// </summary>
		internal void Subtotal(AggregateEnum function, int level, int groupFrom, int groupTo, int totalOn, string caption)
		{
			if (function == AggregateEnum.None)
			{
				for (int r = _rows.Count - 1; r >= _rows.Fixed; r--)
					if (_rows[r].Node != null)
						_rows.Remove(r);
				_tree.UpdateVisibility();
				return;
			}
			if (level < 0) level = 0;
			bool below = _subtotalPosition == SubtotalPositionEnum.BelowData;
			// groups as { first row, last row, node row or -1 }
			ArrayList groups = new ArrayList();
			int first = -1, last = -1, head = -1, headNode = -1, groupNode = -1;
			string key = null;
			for (int r = _rows.Fixed; r <= _rows.Count; r++)
			{
				Node nd = r < _rows.Count ? _rows[r].Node : null;
				if (r < _rows.Count && nd == null)
				{
					string k = GroupKey(r, groupFrom, groupTo);
					if (first >= 0 && k == key)
					{
						last = r;
						continue;
					}
					if (first >= 0)
						groups.Add(new int[] { first, below ? r - 1 : last, below ? -1 : groupNode });
					first = head >= 0 && !below ? head : r;
					last = r;
					key = k;
					groupNode = headNode;
					head = headNode = -1;
					continue;
				}
				if (r < _rows.Count && nd.Level > level)
				{
					// deeper nodes stay within the group: the next one's head, or this one's tail
					if (head < 0) head = r;
					continue;
				}
				// the end, or a node of this level or a lower one, closes the group
				bool same = r < _rows.Count && nd.Level == level;
				if (first >= 0)
					groups.Add(new int[] { first, below ? r - 1 : last, below ? (same ? r : -1) : groupNode });
				first = -1;
				head = -1;
				headNode = same && !below ? r : -1;
			}

			for (int i = groups.Count - 1; i >= 0; i--)
			{
				int[] g = (int[])groups[i];
				int nodeRow = g[2];
				if (nodeRow < 0)
				{
					nodeRow = below ? g[1] + 1 : g[0];
					Row nr = _rows.Insert(nodeRow);
					nr._node = new Node(nr, level);
					if (!below) { g[0]++; g[1]++; }
					int capCol = groupTo >= 0 ? groupTo : Math.Max(_tree.Column, _cols.Fixed);
					string value = groupTo >= 0 ? GetDataDisplay(FirstData(g[0], g[1]), groupTo) : "";
					string text = caption == null ? value : caption.IndexOf("{0}") >= 0 ? string.Format(caption, value) : caption;
					if (capCol < _cols.Count)
						SetData(nodeRow, capCol, text, false);
				}
				if (totalOn >= 0 && totalOn < _cols.Count)
					SetData(nodeRow, totalOn, Aggregate(function, new CellRange(this, g[0], totalOn, g[1], totalOn), AggregateFlags.ExcludeNodes), false);
			}
			_tree.UpdateVisibility();
		}
		string GroupKey(int row, int from, int to)
		{
			if (from < 0 || to < 0) return "";
			string key = "";
			for (int c = Math.Min(from, to); c <= Math.Max(from, to) && c < _cols.Count; c++)
				key += GetDataDisplay(row, c) + "\0";
			return key;
		}
		// the first data (non-node) row of a group
		int FirstData(int r1, int r2)
		{
			for (int r = r1; r <= r2; r++)
				if (_rows[r].Node == null) return r;
			return r1;
		}

		/// <summary>
		/// The first row from rowStart whose text in the column matches (starts with the text, or
		/// equals it with fullMatch); wrap goes on from the first data row. -1 if none.
		/// </summary>
		internal int FindRow(string strFind, int rowStart, int col, bool caseSensitive, bool fullMatch, bool wrap)
		{
			CheckCol(col);
			if (strFind == null) strFind = "";
			StringComparison cmp = caseSensitive ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase;
			return Find(rowStart, wrap, delegate(int r)
			{
				string s = GetDataDisplay(r, col);
				return fullMatch ? string.Equals(s, strFind, cmp) : s.StartsWith(strFind, cmp);
			});
		}
		/// <summary>The first row from rowStart whose value in the column equals the value (taken to the column's type).</summary>
		internal int FindRow(object objFind, int rowStart, int col, bool wrap)
		{
			CheckCol(col);
			object v = objFind == DBNull.Value ? null : objFind;
			Type t = _cols[col].DataType;
			if (v != null && t != null && !t.IsInstanceOfType(v))
				v = Types.Coerce(v, t) ?? v;
			return Find(rowStart, wrap, delegate(int r) { return object.Equals(GetData(r, col), v); });
		}
		void CheckCol(int col)
		{
			if (col < 0 || col >= _cols.Count)
				throw new ArgumentOutOfRangeException("col", col, "No such column.");
		}
		int Find(int rowStart, bool wrap, Predicate<int> match)
		{
			if (rowStart < 0) rowStart = 0;
			for (int r = rowStart; r < _rows.Count; r++)
				if (match(r)) return r;
			if (wrap)
				for (int r = _rows.Fixed; r < rowStart && r < _rows.Count; r++)
					if (match(r)) return r;
			return -1;
		}
	}
}
