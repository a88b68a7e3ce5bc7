using System;

namespace C1.Win.C1FlexGrid
{
	/// <summary>A bound data source (binding is not written yet).</summary>
	internal class GridDataSource
	{
		internal object _source;
		internal void UpdateSortGlyph()
		{
			throw new NotImplementedException("Data binding is not written yet.");
		}
		internal void Sort(SortFlags order, int col1, int col2)
		{
			throw new NotImplementedException("Data binding is not written yet.");
		}
		internal void OnLostFocus()
		{
			throw new NotImplementedException("Data binding is not written yet.");
		}
	}
}
