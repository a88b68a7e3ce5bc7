/*
 * Checks FindRow on a grid whose column 1 holds five fruit names and whose int column 2 holds 10
 * to 50. Text searches vary the prefix or whole match, case and wrap, value searches convert the
 * value to the column type, and one search names a column that is not there.
 */
using System;
using C1.Win.C1FlexGrid;
using Xunit;

// FindRow by text and by value
public class FindTests
{
	static C1FlexGrid Grid()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Rows.Count = 6;
		g.Cols.Count = 3;
		g.Cols[2].DataType = typeof(int);
		string[] names = { "Apple", "banana", "Apricot", "Cherry", "apple" };
		for (int i = 0; i < names.Length; i++)
		{
			g[i + 1, 1] = names[i];
			g[i + 1, 2] = (i + 1) * 10;
		}
		return g;
	}

	[Fact]
	public void FindRow_ByText_PrefixOrWhole_WithCaseAndWrap()
	{
		C1FlexGrid g = Grid();
		// The three flags after the column read as case-sensitive, whole match and wrap; ignoring
		// case, "ap" matches the start of "Apple" in row 1.
		Assert.Equal(1, g.FindRow("ap", 1, 1, false, false, false));
		Assert.Equal(3, g.FindRow("Ap", 2, 1, true, false, false));
		Assert.Equal(5, g.FindRow("apple", 2, 1, true, true, false));
		// Row 1 "Apple" lies before the start row and wrap is off, so a whole match of "App" finds
		// nothing.
		Assert.Equal(-1, g.FindRow("App", 2, 1, true, true, false));
		Assert.Equal(-1, g.FindRow("Banana", 3, 1, false, true, false));
		// With wrap on, the search runs past row 5 and back to row 2, "banana", which matches when
		// case is ignored.
		Assert.Equal(2, g.FindRow("Banana", 3, 1, false, true, true));
	}

	[Fact]
	public void FindRow_ByValue_TakesTheValueToTheColumnType()
	{
		C1FlexGrid g = Grid();
		Assert.Equal(3, g.FindRow(30, 1, 2, false));
		// The text "40" is taken to int 40 and found in row 4; a long 31 matches no row, even with
		// wrap.
		Assert.Equal(4, g.FindRow("40", 1, 2, false));
		Assert.Equal(-1, g.FindRow(30L + 1, 1, 2, true));
		// Starting at row 2 with wrap on, 10.0 is found only after wrapping back to row 1.
		Assert.Equal(1, g.FindRow(10.0, 2, 2, true));
	}

	[Fact]
	public void FindRow_InAColumnThatDoesNotExist_Throws()
	{
		C1FlexGrid g = Grid();
		// The grid has three columns, 0 to 2, so column 3 is out of range.
		Assert.Throws<ArgumentOutOfRangeException>(delegate { g.FindRow("a", 1, 3, false, false, false); });
	}
}
