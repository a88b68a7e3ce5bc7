/*
 * Saves grids to comma- and tab-separated text files and loads them back, checking that sizes,
 * fixed cells, quoted and escaped text, column types and the encoding are handled. Each test
 * writes to a new temporary file and deletes it in a finally block.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

// SaveGrid and LoadGrid
public class SaveLoadTests
{
	static string TempFile()
	{
		// A GUID in the name keeps each run's file apart from the others.
		return Path.Combine(Path.GetTempPath(), "grid-" + Guid.NewGuid().ToString("N") + ".txt");
	}
	static C1FlexGrid Grid(int rows, int cols)
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Rows.Count = rows;
		g.Cols.Count = cols;
		return g;
	}

	[Theory]
	[InlineData(FileFormatEnum.TextComma)]
	[InlineData(FileFormatEnum.TextTab)]
	public void SaveAndLoad_RoundTripsTheDataCells_InEachFormat(FileFormatEnum format)
	{
		C1FlexGrid a = Grid(4, 4);
		a[0, 1] = "Header";
		// A comma, quotes, a newline and a tab test the quoting of each format.
		a[1, 1] = "Müller, \"Jo\"";
		a[1, 2] = "two\nlines\tand tab";
		a[1, 3] = 42;
		a[3, 2] = "last";
		string file = TempFile();
		try
		{
			a.SaveGrid(file, format, false, Encoding.UTF8);
			C1FlexGrid b = Grid(2, 2);
			b[0, 1] = "Mine";
			b.Cols.Count = 5;
			b.Cols[3].DataType = typeof(int);
			// The third argument is false, so fixed cells are neither written nor read: b keeps
			// its header "Mine" and takes the size of the saved grid, 4 by 4.
			b.LoadGrid(file, format, false, Encoding.UTF8);
			Assert.Equal(4, b.Rows.Count);
			Assert.Equal(4, b.Cols.Count);
			Assert.Equal("Mine", b[0, 1]);
			Assert.Equal("Müller, \"Jo\"", b[1, 1]);
			Assert.Equal("two\nlines\tand tab", b[1, 2]);
			// Column 3 kept its int type through the load, so "42" comes back as the int 42.
			Assert.Equal(42, b[1, 3]);
			Assert.Null(b[2, 2]);
			Assert.Equal("last", b[3, 2]);
		}
		finally { File.Delete(file); }
	}

	[Fact]
	public void FixedCells_AreWrittenAndRead_AndTheDefaultEncodingIsAscii()
	{
		C1FlexGrid a = Grid(2, 3);
		a[0, 1] = "A";
		a[0, 2] = "B";
		a[1, 0] = "1";
		a[1, 1] = "x,y";
		a[1, 2] = "ü";
		string file = TempFile();
		try
		{
			a.SaveGrid(file, FileFormatEnum.TextComma, true);
			// With fixed cells and no encoding given, row 0 and column 0 are written, "x,y" is
			// quoted, lines end in CRLF and "ü" becomes "?".
			Assert.Equal(",A,B\r\n1,\"x,y\",?\r\n", File.ReadAllText(file));
			a.SaveGrid(file, FileFormatEnum.TextTab, true, Encoding.UTF8);
			C1FlexGrid b = Grid(5, 5);
			b.LoadGrid(file, FileFormatEnum.TextTab, true, Encoding.UTF8);
			Assert.Equal(2, b.Rows.Count);
			Assert.Equal(3, b.Cols.Count);
			Assert.Equal("B", b[0, 2]);
			Assert.Equal("1", b[1, 0]);
			Assert.Equal("ü", b[1, 2]);
		}
		finally { File.Delete(file); }
	}

	[Fact]
	public void UnknownFormat_IsRefused()
	{
		C1FlexGrid a = Grid(2, 2);
		// The cast value 7 is refused with an ArgumentException.
		Assert.Throws<ArgumentException>(delegate { a.SaveGrid(TempFile(), (FileFormatEnum)7); });
	}
}
