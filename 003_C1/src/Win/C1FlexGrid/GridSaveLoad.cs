using System;
using System.Text;

namespace C1.Win.C1FlexGrid
{
	/// <summary>Saving and loading grids (not written yet).</summary>
	internal class GridSaveLoad
	{
		internal static void SaveGrid(C1FlexGridBase grid, string fileName, FileFormatEnum format, bool fixedCells, Encoding encoding)
		{
			throw new NotImplementedException("Saving grids is not written yet.");
		}
		internal static void LoadGrid(C1FlexGridBase grid, string fileName, FileFormatEnum format, bool fixedCells, Encoding encoding)
		{
			throw new NotImplementedException("Loading grids is not written yet.");
		}
	}
}
