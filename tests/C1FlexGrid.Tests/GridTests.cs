/*
 * Exercises the grid's layout, drawing, data and styles. Layout and drawing tests put the grid on
 * a shown form, render it to a bitmap and compare pixels at cell rectangles. Data tests use a bare
 * grid: coercion to column types, error reporting, the Clip text, Clear, AddItem/RemoveItem, style
 * inheritance and the style string round trip. Each form-based test disposes its form at the end.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

public class GridTests
{
	// a grid of rows x cols on a shown form of the given client size
	static C1FlexGrid OnForm(int rows, int cols, int width, int height)
	{
		Form f = new Form();
		f.ClientSize = new Size(width, height);
		C1FlexGrid g = new C1FlexGrid();
		g.Dock = DockStyle.Fill;
		f.Controls.Add(g);
		g.Rows.Count = rows;
		g.Cols.Count = cols;
		f.Show();
		// Lets the shown form process its pending messages, so the grid has its size and layout
		// before cells are measured or drawn.
		Application.DoEvents();
		return g;
	}
	static Bitmap Draw(Control c)
	{
		Bitmap bmp = new Bitmap(c.Width, c.Height);
		// Renders the whole control, fixed rows included, into the bitmap at control coordinates,
		// so GetCellRect results can be used as pixel positions.
		c.DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
		return bmp;
	}
	static void Close(Control c)
	{
		// Disposing the form also disposes the grid it contains.
		c.FindForm().Dispose();
	}

	[Fact]
	public void GridOnForm_DrawsCellStylesAndScrolls()
	{
		C1FlexGrid g = OnForm(40, 4, 300, 200);
		CellStyle red = g.Styles.Add("Red");
		red.BackColor = Color.Red;
		red.Border.Color = Color.Blue;
		g.SetCellStyle(5, 2, red);
		Rectangle rc = g.GetCellRect(5, 2, false);
		using (Bitmap bmp = Draw(g))
		{
			// Pixels are sampled 3 pixels inside the cell, away from the border lines at its right
			// and bottom edges.
			Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(rc.X + 3, rc.Y + 3).ToArgb());
			// the flat border: right and bottom lines
			Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(rc.Right - 1, rc.Y + 3).ToArgb());
			Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(rc.X + 3, rc.Bottom - 1).ToArgb());
		}

		g.TopRow = 20;
		Assert.Equal(20, g.TopRow);
		// ScrollPosition is negative once the grid has scrolled down.
		Assert.True(g.ScrollPosition.Y < 0);
		Rectangle rc20 = g.GetCellRect(20, 2, false);
		// After scrolling, row 20 is drawn right below the fixed header row 0.
		Assert.Equal(g.Rows[0].Bottom, rc20.Y);
		g.SetCellStyle(20, 2, red);
		using (Bitmap bmp = Draw(g))
		{
			Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(rc20.X + 3, rc20.Y + 3).ToArgb());
			// the header row stays
			Assert.Equal(SystemColors.Control.ToArgb(), bmp.GetPixel(rc20.X + 3, 3).ToArgb());
		}
		Close(g);
	}

	[Fact]
	public void HeaderRowsStayOverRowsScrolledUnderThem_WhenAllColumnsAreFixed()
	{
		C1FlexGrid g = OnForm(40, 3, 300, 200);
		// All three columns are fixed, so every cell, header or data, is a fixed cell.
		g.Cols.Fixed = 3;
		CellStyle red = g.Styles.Add("Red");
		red.BackColor = Color.Red;
		for (int r = 1; r < 40; r++)
			for (int c = 0; c < 3; c++)
				g.SetCellStyle(r, c, red);
		// scroll half a row, so the top row lies partly under the header
		g.ScrollPosition = new Point(0, -(5 * g.Rows.DefaultSize + g.Rows.DefaultSize / 2));
		Rectangle head = g.GetCellRect(0, 2, false);
		using (Bitmap bmp = Draw(g))
			Assert.Equal(SystemColors.Control.ToArgb(), bmp.GetPixel(head.X + 3, head.Bottom - 3).ToArgb());
		Close(g);
	}

	[Fact]
	public void CountsFixedFrozenAndSizes_PlaceCells()
	{
		C1FlexGrid g = OnForm(10, 5, 300, 200);
		g.Rows.Fixed = 2;
		g.Cols.Frozen = 1;
		g.Cols[0].Width = 30;
		g.Cols[1].Width = 50;
		g.Rows[1].Height = 40;
		// Column 2 starts after columns 0 and 1: 30 + 50 = 80.
		Assert.Equal(80, g.Cols[2].Left);
		Assert.Equal(80 + g.Cols.DefaultSize, g.Cols[2].Right);
		// Row 2 starts below row 0 at the default height and row 1 at 40.
		Assert.Equal(g.Rows.DefaultSize + 40, g.Rows[2].Top);
		Assert.Equal(new Rectangle(80, g.Rows[2].Top, g.Cols.DefaultSize, g.Rows.DefaultSize), g.GetCellRect(2, 2, false));

		// counts below the fixed and frozen items take them down; Fixed above Count grows it
		g.Cols.Count = 1;
		// Only one column is left; it stays fixed, and the frozen count drops to 0.
		Assert.Equal(1, g.Cols.Fixed);
		Assert.Equal(0, g.Cols.Frozen);
		// Asking for 12 fixed rows in a 10-row grid raises Count to 12.
		g.Rows.Fixed = 12;
		Assert.Equal(12, g.Rows.Count);
		Close(g);
	}

	[Fact]
	public void GetCellRect_ShowScrollsTheCellIntoView()
	{
		C1FlexGrid g = OnForm(100, 20, 300, 200);
		Rectangle rc = g.GetCellRect(60, 15, true);
		Rectangle view = g.ClientRectangle;
		Assert.True(view.Contains(rc), rc + " in " + view);
		// The rectangle is in client coordinates: the row's top plus the negative scroll offset.
		Assert.Equal(g.Rows[60].Top + g.ScrollPosition.Y, rc.Y);
		Close(g);
	}

	[Fact]
	public void SetData_CoercesToTheColumnType()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Cols[1].DataType = typeof(int);
		g.Cols[2].DataType = typeof(decimal);
		g.Cols[2].Format = "0.00";
		// The text "12" is stored as the int 12 because column 1 is typed int.
		g[1, 1] = "12";
		Assert.Equal(12, g[1, 1]);
		// The double 2.5 becomes the decimal 2.5m, which the "0.00" format shows as "2.50".
		g.SetData(1, 2, 2.5);
		Assert.Equal(2.5m, g.GetData(1, 2));
		Assert.Equal("2.50", g.GetDataDisplay(1, 2));
		// header cells keep their text; empty text clears a typed cell
		g[0, 1] = "Count";
		Assert.Equal("Count", g[0, 1]);
		g[1, 1] = "";
		Assert.Null(g[1, 1]);
		// A cell holding null displays as empty text.
		Assert.Equal("", g.GetDataDisplay(1, 1));
		// without coercion the value is stored as given
		Assert.True(g.SetData(2, 1, "x", false));
		Assert.Equal("x", g[2, 1]);
	}

	[Fact]
	public void SetData_ThatCannotBeCoerced_KeepsTheValueAndReportsAGridError()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Cols[1].DataType = typeof(int);
		g[1, 1] = 5;
		GridErrorEventArgs seen = null;
		g.GridError += (s, e) => seen = e;
		// "abc" cannot become an int: SetData returns false and the old value 5 stays.
		Assert.False(g.SetData(1, 1, "abc"));
		Assert.Equal(5, g[1, 1]);
		Assert.NotNull(seen);
		// GridError is raised with Handled already true, so without further handlers the error is
		// not thrown.
		Assert.True(seen.Handled);

		// a handler that clears Handled gets the error thrown
		g.GridError += (s, e) => e.Handled = false;
		// Both handlers run, and the second clears Handled, so the ArgumentException reaches the
		// caller.
		Assert.Throws<ArgumentException>(() => g.SetData(1, 1, "abc"));
	}

	[Fact]
	public void Clip_ReadsAndWritesTheSelectionWithTheSeparators()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Cols[2].DataType = typeof(int);
		g.Select(1, 1, 2, 2);
		// Tabs split columns and newlines split rows, filling the 2 by 2 selection; "1" and "2" go
		// into the int column as ints.
		g.Clip = "a\t1\nb\t2";
		Assert.Equal("a", g[1, 1]);
		Assert.Equal(2, g[2, 2]);
		Assert.Equal("a\t1\nb\t2", g.Clip);

		// a single cell takes all the text; a range only what fits it
		g.Select(5, 1);
		// From cell (5,1) the three values fill columns 1 to 3, and the trailing newline adds no
		// row 6.
		g.Clip = "x\ty\tz\n";
		Assert.Equal("z", g[5, 3]);
		Assert.Null(g[6, 1]);
		g.Select(8, 3, 8, 4);
		// The range covers only columns 3 and 4 of row 8, so "r" and the second line "s" are
		// dropped.
		g.Clip = "p\tq\tr\ns";
		Assert.Equal("q", g[8, 4]);
		Assert.Null(g[8, 5]);
		Assert.Null(g[9, 3]);

		// The first character separates columns and the second separates rows.
		g.ClipSeparators = ",;";
		g.Select(1, 1, 2, 2);
		Assert.Equal("a,1;b,2", g.Clip);
		// The same character cannot separate both columns and rows.
		Assert.Throws<ArgumentException>(() => g.ClipSeparators = ",,");
	}

	[Fact]
	public void Clear_RemovesContentOrStyles()
	{
		C1FlexGrid g = new C1FlexGrid();
		CellStyle s = g.Styles.Add("S");
		g[1, 1] = "a";
		g[2, 2] = "b";
		g.SetCellStyle(1, 1, s);
		g.SetCellCheck(2, 2, CheckEnum.Checked);
		// Clearing Content removes values and check boxes in rows 1 to 2, columns 1 to 2, but
		// keeps the cell style.
		g.Clear(ClearFlags.Content, 1, 1, 2, 2);
		Assert.Null(g[1, 1]);
		Assert.Equal(CheckEnum.None, g.GetCellCheck(2, 2));
		Assert.Equal(s, g.GetCellStyle(1, 1));
		g[3, 3] = "c";
		// Clear with no arguments also removes the cell styles.
		g.Clear();
		Assert.Null(g.GetCellStyle(1, 1));
		Assert.Null(g[3, 3]);
	}

	[Fact]
	public void AddItemAndRemoveItem()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Rows.Count = 1;
		g.Cols.Count = 3;
		g.Cols[1].DataType = typeof(int);
		// Appends a row from tab-separated text: "a" to column 0, "7" as an int to column 1, "c"
		// to column 2; "extra" has no column and is dropped.
		g.AddItem("a\t7\tc\textra");
		// Inserts a row at index 1 and fills it from column 1, so the row added before moves down
		// to row 2.
		g.AddItem(new object[] { "5", "d" }, 1, 1);
		Assert.Equal(3, g.Rows.Count);
		Assert.Equal(5, g[1, 1]);
		Assert.Equal("d", g[1, 2]);
		Assert.Equal("a", g[2, 0]);
		Assert.Equal(7, g[2, 1]);
		g.RemoveItem(1);
		Assert.Equal(2, g.Rows.Count);
		Assert.Equal(7, g[1, 1]);
		// With no index the last row is removed, leaving only the header row.
		g.RemoveItem();
		Assert.Equal(1, g.Rows.Count);
	}

	[Fact]
	public void CellStyles_InheritFromNormalUntilSet()
	{
		C1FlexGrid g = new C1FlexGrid();
		CellStyle s = g.Styles.Add("Mine");
		// A new style defines nothing of its own and takes every element from Normal.
		Assert.Equal(StyleElementFlags.None, s.DefinedElements);
		g.Styles.Normal.ForeColor = Color.Blue;
		// The undefined ForeColor follows the change made to Normal.
		Assert.Equal(Color.Blue, s.ForeColor);
		s.ForeColor = Color.Green;
		s.TextAlign = TextAlignEnum.RightBottom;
		Assert.Equal(StyleElementFlags.ForeColor | StyleElementFlags.TextAlign, s.DefinedElements);
		Assert.Equal(Color.Blue, g.Styles.Normal.ForeColor);
		// a value equal to the inherited one is not kept
		s.ForeColor = Color.Blue;
		Assert.Equal(StyleElementFlags.TextAlign, s.DefinedElements);
		// Clear drops every element the style defined, so TextAlign returns to the inherited
		// GeneralCenter.
		s.Clear();
		Assert.Equal(TextAlignEnum.GeneralCenter, s.TextAlign);

		g.SetCellStyle(1, 1, s);
		Assert.Equal(s, g.GetCellStyle(1, 1));
		Assert.Throws<ArgumentException>(() => g.Styles.Add("Mine"));
		// Renaming a style to a name already in use is refused, as is adding a second style with
		// that name.
		Assert.Throws<ArgumentException>(() => s.Name = "Normal");
	}

	[Fact]
	public void StyleString_RoundTrips_MarginsFontColorsAndBorder()
	{
		C1FlexGrid g = new C1FlexGrid();
		CellStyle s = g.Styles.Add("A");
		s.Margins = new Margins(3, 4, 1, 2);
		s.Font = new Font(FontFamily.GenericSansSerif, 11f, FontStyle.Italic);
		s.BackColor = Color.FromArgb(10, 20, 30);
		s.WordWrap = true;
		s.Border.Style = BorderStyleEnum.Double;
		// Changes made through b show up in the built string, so Border hands back the style's own
		// border object.
		CellBorder b = s.Border;
		b.Width = 2;
		b.Direction = BorderDirEnum.Vertical;
		string text = s.BuildString();

		CellStyle t = g.Styles.Add("B");
		// ParseString returns true when the text is read into the style.
		Assert.True(t.ParseString(text));
		Assert.Equal(new Margins(3, 4, 1, 2), t.Margins);
		Assert.Equal(s.Font, t.Font);
		Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), t.BackColor.ToArgb());
		Assert.True(t.WordWrap);
		Assert.Equal(BorderStyleEnum.Double, t.Border.Style);
		Assert.Equal(BorderDirEnum.Vertical, t.Border.Direction);
		Assert.Equal(2, t.Border.Width);
		// Building the string again from the parsed style gives the same text.
		Assert.Equal(text, t.BuildString());
	}

	[Fact]
	public void CheckBoxes_OfBoolColumnsHoldTheValue_OthersSitBesideIt()
	{
		C1FlexGrid g = new C1FlexGrid();
		g.Cols[1].DataType = typeof(bool);
		// a bool column shows its values as check boxes and stores checks as values
		Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(1, 1));
		g.SetCellCheck(1, 1, CheckEnum.Checked);
		Assert.Equal(true, g[1, 1]);
		// The text "false" is stored as the bool false and shows as an unchecked box.
		g[2, 1] = "false";
		Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(2, 1));
		// other cells hold the check box beside their value
		g[1, 2] = "x";
		// In a column that is not bool, the check state is kept apart from the cell's value "x".
		g.SetCellCheck(1, 2, CheckEnum.TSGrayed);
		Assert.Equal(CheckEnum.TSGrayed, g.GetCellCheck(1, 2));
		Assert.Equal("x", g[1, 2]);
	}

	[Fact]
	public void CheckBoxAndImageAreDrawn()
	{
		C1FlexGrid g = OnForm(5, 4, 300, 200);
		g.Cols[1].DataType = typeof(bool);
		g.Cols[1].Width = 60;
		g[1, 1] = true;
		// An 8 by 8 image filled with lime, easy to tell apart from the cell background.
		Bitmap img = new Bitmap(8, 8);
		using (Graphics gr = Graphics.FromImage(img)) gr.Clear(Color.Lime);
		g.SetCellImage(2, 2, img);
		Rectangle rc = g.GetCellRect(2, 2, false);
		Rectangle rcChk = g.GetCellRect(1, 1, false);
		using (Bitmap bmp = Draw(g))
		{
			// image on the left, centred vertically, after the 2-pixel margin
			Assert.Equal(Color.Lime.ToArgb(), bmp.GetPixel(rc.X + 4, rc.Y + rc.Height / 2).ToArgb());
			// the check glyph's box: a gray frame where the text would start
			int dark = 0;
			// Counts dark pixels over the check-box cell, leaving out its last pixel row, where
			// the first test found the bottom border line; more than 5 shows a box was drawn.
			for (int x = rcChk.X; x < rcChk.Right; x++)
				for (int y = rcChk.Y; y < rcChk.Bottom - 1; y++)
					if (bmp.GetPixel(x, y).GetBrightness() < 0.3) dark++;
			Assert.True(dark > 5);
		}
		Close(g);
	}
}
