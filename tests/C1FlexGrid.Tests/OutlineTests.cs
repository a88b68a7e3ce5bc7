/*
 * Tests the outline tree built by Subtotal: node rows with totals and captions, collapsing and
 * expanding by keys, properties and clicks, the level buttons, and Aggregate. The grids are
 * KeyGrid subclasses on a shown form, so key and mouse input can be sent straight to the protected
 * handlers. Sales gives five data rows in regions East and West; Outlined adds a grand total at
 * level 0 and a total for each region at level 1 above the data. Row numbers in the asserts follow
 * that layout.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

// outline tree, subtotals and aggregates
public class OutlineTests
{
	/// <summary>
	/// Subclass that raises the grid's protected key and mouse handlers directly, so input reaches
	/// the grid without a real window message.
	/// </summary>
	internal class KeyGrid : C1FlexGrid
	{
		public void Press(Keys k) { OnKeyDown(new KeyEventArgs(k)); }
		public void ClickAt(int row, int col)
		{
			Rectangle rc = GetCellRect(row, col, false);
			// A press and release at the cell's centre, as one left click.
			MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, rc.X + rc.Width / 2, rc.Y + rc.Height / 2, 0);
			OnMouseDown(e);
			OnMouseUp(e);
		}
		public void ClickAt(Point pt)
		{
			MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0);
			OnMouseDown(e);
			OnMouseUp(e);
		}
	}

	// region, product, amount rows, grouped by region, on a shown form
	internal static KeyGrid Sales()
	{
		Form f = new Form();
		f.ClientSize = new Size(400, 300);
		KeyGrid g = new KeyGrid();
		g.Dock = DockStyle.Fill;
		f.Controls.Add(g);
		g.Rows.Count = 1;
		g.Cols.Count = 4;
		g.Cols[3].DataType = typeof(int);
		// The leading tab leaves column 0, the row header, empty, so region, product and amount
		// land in columns 1 to 3.
		foreach (string s in new[] { "East\tApples\t10", "East\tPears\t20", "West\tApples\t5", "West\tPlums\t7", "West\tFigs\t3" })
			g.AddItem("\t" + s);
		f.Show();
		Application.DoEvents();
		return g;
	}
	// grand total (level 0) and a total per region (level 1), above the data, tree in column 1
	static KeyGrid Outlined()
	{
		KeyGrid g = Sales();
		g.Tree.Column = 1;
		// Group column -1 makes one level-0 node over all the rows, summing column 3.
		g.Subtotal(AggregateEnum.Sum, 0, -1, 3, "Grand Total");
		// Groups on column 1, the region, and fills {0} in the caption with the group's value.
		g.Subtotal(AggregateEnum.Sum, 1, 1, 3, "Total {0}");
		return g;
	}

	[Fact]
	public void Subtotal_AddsNodeRowsWithTotalsAndCaptions_AndNoneRemovesThem()
	{
		KeyGrid g = Outlined();
		// 1 header, 5 data rows, 1 grand total and 2 region totals: row 1 grand total, row 2 Total
		// East with data in rows 3 to 4, row 5 Total West with data in rows 6 to 8.
		Assert.Equal(9, g.Rows.Count);
		Assert.Equal(0, g.Rows[1].Node.Level);
		Assert.Equal("Grand Total", g[1, 1]);
		// 10 + 20 + 5 + 7 + 3 = 45; the totals are stored as double.
		Assert.Equal(45.0, g[1, 3]);
		Assert.Equal(1, g.Rows[2].Node.Level);
		Assert.Equal("Total East", g[2, 1]);
		Assert.Equal(30.0, g[2, 3]);
		Assert.Null(g.Rows[3].Node);
		Assert.Equal("Total West", g[5, 1]);
		Assert.Equal(15.0, g[5, 3]);
		Assert.Equal("Figs", g[8, 2]);

		// another total of the same level goes into the same node rows
		g.Subtotal(AggregateEnum.Count, 1, 1, 2);
		Assert.Equal(9, g.Rows.Count);
		Assert.Equal(2.0, g[2, 2]);
		Assert.Equal(3.0, g[5, 2]);

		// AggregateEnum.None removes all node rows, leaving the header and the 5 data rows.
		g.Subtotal(AggregateEnum.None);
		Assert.Equal(6, g.Rows.Count);
		for (int r = 0; r < 6; r++)
			Assert.Null(g.Rows[r].Node);
		Assert.Equal("East", g[1, 1]);
		g.FindForm().Dispose();
	}

	[Fact]
	public void SubtotalBelowData_PutsNodesAfterTheirRows_AndCollapsesUpward()
	{
		KeyGrid g = Sales();
		g.SubtotalPosition = SubtotalPositionEnum.BelowData;
		// Max of the amount for each region: 20 for East, 7 for West.
		g.Subtotal(AggregateEnum.Max, 0, 1, 3, "Top {0}");
		// East, East, Top East, West x3, Top West
		Assert.Equal(8, g.Rows.Count);
		Assert.Equal("Top East", g[3, 1]);
		Assert.Equal(20.0, g[3, 3]);
		Assert.Equal("Top West", g[7, 1]);
		Assert.Equal(7.0, g[7, 3]);
		// Below the data a node hides the rows above it: rows 4 to 6, the West data, go to zero
		// height while the East total stays.
		g.Rows[7].Node.Collapsed = true;
		Assert.Equal(0, g.Rows[4].HeightDisplay);
		Assert.Equal(0, g.Rows[6].HeightDisplay);
		Assert.True(g.Rows[3].HeightDisplay > 0);
		g.FindForm().Dispose();
	}

	[Fact]
	public void CollapseAndExpand_ByKeys_HideChildrenAndRaiseEvents()
	{
		KeyGrid g = Outlined();
		List<string> log = new List<string>();
		g.BeforeCollapse += delegate(object s, RowColEventArgs e) { log.Add("before " + e.Row + "," + e.Col); };
		g.AfterCollapse += delegate(object s, RowColEventArgs e) { log.Add("after " + e.Row); };
		g.Select(2, 1);
		// Left on an expanded node collapses it, raising BeforeCollapse with the row and column,
		// then AfterCollapse.
		g.Press(Keys.Left);
		Assert.True(g.Rows[2].Node.Collapsed);
		Assert.Equal(0, g.Rows[3].HeightDisplay);
		Assert.Equal(0, g.Rows[4].HeightDisplay);
		// With rows 3 and 4 hidden, Total West follows straight after Total East.
		Assert.Equal(g.Rows[2].Bottom, g.Rows[5].Top);
		Assert.Equal(new[] { "before 2,1", "after 2" }, log);

		// left on a collapsed node goes to its parent; right in the last column expands
		g.Press(Keys.Left);
		Assert.Equal(1, g.Row);
		// Column 3 is the last of the four columns.
		g.Select(2, 3);
		g.Press(Keys.Right);
		Assert.False(g.Rows[2].Node.Collapsed);
		Assert.True(g.Rows[3].HeightDisplay > 0);
		// left on a data row goes to its node
		g.Select(7, 1);
		g.Press(Keys.Left);
		// Row 7 is West data, so Left goes to Total West in row 5.
		Assert.Equal(5, g.Row);
		g.FindForm().Dispose();
	}

	[Fact]
	public void Collapse_CancelledInBeforeCollapse_KeepsRowsShown()
	{
		KeyGrid g = Outlined();
		bool after = false;
		// Cancelling in BeforeCollapse leaves the node open and AfterCollapse is not raised.
		g.BeforeCollapse += delegate(object s, RowColEventArgs e) { e.Cancel = true; };
		g.AfterCollapse += delegate { after = true; };
		g.Rows[2].Node.Collapsed = true;
		Assert.False(g.Rows[2].Node.Collapsed);
		Assert.False(after);
		Assert.True(g.Rows[3].HeightDisplay > 0);
		g.FindForm().Dispose();
	}

	[Fact]
	public void CollapsedNodeInsideACollapsedParent_StaysCollapsedWhenTheParentOpens()
	{
		KeyGrid g = Outlined();
		g.Rows[2].Node.Collapsed = true;
		// Collapsing the grand total hides every row under it, rows 2 to 8.
		g.Rows[1].Node.Collapsed = true;
		for (int r = 2; r < 9; r++)
			Assert.Equal(0, g.Rows[r].HeightDisplay);
		g.Rows[1].Node.Collapsed = false;
		Assert.True(g.Rows[2].HeightDisplay > 0);
		// Total East shows again but keeps its own collapsed state, so its data in row 3 stays
		// hidden, while West data shows.
		Assert.Equal(0, g.Rows[3].HeightDisplay);
		Assert.True(g.Rows[6].HeightDisplay > 0);
		g.FindForm().Dispose();
	}

	[Fact]
	public void ClickOnTheNodeSymbol_TogglesIt_AndTheDrawingShowsTheSymbol()
	{
		KeyGrid g = Outlined();
		g.Cols[1].Width = 150;
		Rectangle rc = g.GetCellRect(5, 1, false);
		int indent = g.Tree.Indent;
		// the level-1 symbol's box is the second indent of the cell
		g.ClickAt(new Point(rc.X + indent + indent / 2, rc.Y + rc.Height / 2));
		Assert.True(g.Rows[5].Node.Collapsed);
		// A point in the third indent is past the level-1 symbol, so HandleClick does not handle
		// it.
		Assert.False(g.Tree.HandleClick(g, 5, 1, new Point(rc.X + 3 * indent, rc.Y + 2)));

		// The bitmap the grid draws for a collapsed node, taken from the shared glyph table.
		Bitmap glyph = (Bitmap)C1FlexGridBase._glyphs[(int)GlyphEnum.Collapsed];
		// Top-left corner of the glyph centred in the second indent of the cell, where the click
		// above landed.
		int x = rc.X + indent + indent / 2 - glyph.Width / 2, y = rc.Y + rc.Height / 2 - glyph.Height / 2;
		using (Bitmap bmp = new Bitmap(g.Width, g.Height))
		{
			g.DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
			for (int i = 0; i < glyph.Width; i++)
				for (int j = 0; j < glyph.Height; j++)
					Assert.Equal(glyph.GetPixel(i, j).ToArgb(), bmp.GetPixel(x + i, y + j).ToArgb());
		}
		g.FindForm().Dispose();
	}

	[Fact]
	public void ButtonBar_LevelButtonShowsTheOutlineToThatLevel()
	{
		KeyGrid g = Outlined();
		// The Complete style shows level buttons in the header cell of the tree column, one indent
		// wide each.
		g.Tree.Style = TreeStyleFlags.Complete;
		Rectangle rc = g.GetCellRect(0, 1, false);
		// button "1": the grand total open, the region totals closed; button "2": all open
		g.ClickAt(new Point(rc.X + g.Tree.Indent / 2, rc.Y + 4));
		Assert.False(g.Rows[1].Node.Collapsed);
		Assert.True(g.Rows[2].Node.Collapsed);
		Assert.Equal(0, g.Rows[3].HeightDisplay);
		g.ClickAt(new Point(rc.X + g.Tree.Indent * 3 / 2, rc.Y + 4));
		Assert.False(g.Rows[2].Node.Collapsed);
		// The outline has only two levels, so the third indent holds no button.
		Assert.False(g.Tree.HandleClick(g, 0, 1, new Point(rc.X + 2 * g.Tree.Indent + 2, rc.Y + 4)));
		using (Bitmap bmp = new Bitmap(g.Width, g.Height))
			g.DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
		g.FindForm().Dispose();
	}

	[Fact]
	public void Aggregate_OverARange_AndOverTheSelectedRows()
	{
		KeyGrid g = Sales();
		// Puts numeric text into the product column, in East Pears' row.
		g[2, 2] = "12.5";
		Assert.Equal(45, g.Aggregate(AggregateEnum.Sum, 1, 3, 5, 3));
		// 45 over 5 rows is 9.
		Assert.Equal(9, g.Aggregate(AggregateEnum.Average, 1, 3, 5, 3));
		Assert.Equal(20, g.Aggregate(AggregateEnum.Max, 1, 3, 5, 3));
		// The corners are given in reverse order and still cover rows 1 to 5.
		Assert.Equal(3, g.Aggregate(AggregateEnum.Min, 5, 3, 1, 3));
		// text counts, but only numbers (numeric text too) are summed
		Assert.Equal(10, g.Aggregate(AggregateEnum.Count, 1, 2, 5, 3));
		// 45 from column 3 plus 12.5 from the numeric text in column 2.
		Assert.Equal(57.5, g.Aggregate(AggregateEnum.Sum, 1, 2, 5, 3));
		// Column 1 holds only region names, so there is no number and Max gives 0.
		Assert.Equal(0, g.Aggregate(AggregateEnum.Max, 1, 1, 5, 1));

		g.Rows[2].Selected = true;
		g.Rows[4].Selected = true;
		// Row arguments of -1 take the selected rows, 2 and 4: 20 + 7 = 27.
		Assert.Equal(27, g.Aggregate(AggregateEnum.Sum, -1, 3, -1, 3));

		g.Tree.Column = 1;
		g.Subtotal(AggregateEnum.Sum, 0, -1, 3, null);
		// Row 1 is now the grand-total node holding 45, so summing rows 1 to 6 counts the data
		// twice: 90; ExcludeNodes leaves 45.
		Assert.Equal(90, g.Aggregate(AggregateEnum.Sum, 1, 3, 6, 3));
		Assert.Equal(45, g.Aggregate(AggregateEnum.Sum, 1, 3, 6, 3, AggregateFlags.ExcludeNodes));
		g.FindForm().Dispose();
	}
}
