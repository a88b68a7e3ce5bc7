/*
 * Checks the grid's auto-size methods against text widths measured with the grid's own Graphics
 * and font. OnForm docks a 4 by 4 grid on a shown 500 by 300 form and pumps messages so the
 * control has a handle before it measures; each test disposes that form when done.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

// AutoSizeCols, AutoSizeCol, AutoSizeRows, AutoSizeRow
public class AutoSizeTests
{
	// a value whose text is null
	class NoText
	{
		public override string ToString() { return null; }
	}
	static C1FlexGrid OnForm()
	{
		Form f = new Form();
		f.ClientSize = new Size(500, 300);
		C1FlexGrid g = new C1FlexGrid();
		g.Dock = DockStyle.Fill;
		f.Controls.Add(g);
		g.Rows.Count = 4;
		g.Cols.Count = 4;
		f.Show();
		Application.DoEvents();
		return g;
	}
	static int TextWidth(C1FlexGrid g, string s)
	{
		// Rounded up, so a measured 87.3 pixels counts as 88.
		using (Graphics gr = g.CreateGraphics())
			return (int)Math.Ceiling(gr.MeasureString(s, g.Font).Width);
	}

	[Fact]
	public void AutoSizeCols_FitsTheWidestText_AndSameSizeGivesAllTheWidest()
	{
		C1FlexGrid g = OnForm();
		string wide = "A rather long piece of text";
		g[1, 1] = "short";
		g[2, 1] = wide;
		g[1, 2] = "mid text";
		g.AutoSizeCols();
		int w = g.Cols[1].Width;
		// The range allows for cell padding without fixing its exact size: at least 4 and under 20
		// pixels more than the text.
		Assert.True(w >= TextWidth(g, wide) + 4 && w < TextWidth(g, wide) + 20, "width " + w);
		Assert.True(g.Cols[2].Width < w);

		// a hidden row does not count
		g.Rows[2].Height = 0;
		g.AutoSizeCol(1);
		Assert.True(g.Cols[1].Width < w);

		g.AutoSizeCols(0, 1, 3, 2, 0, AutoSizeFlags.SameSize);
		Assert.Equal(g.Cols[1].Width, g.Cols[2].Width);
		Assert.True(g.Cols[2].Width >= TextWidth(g, wide));
		g.FindForm().Dispose();
	}

	[Fact]
	public void AutoSizeRows_GrowsARowForWrappedText_AndLeavesOthersAtTheDefault()
	{
		C1FlexGrid g = OnForm();
		g.Cols[1].Width = 60;
		CellStyle wrap = g.Styles.Add("Wrap");
		wrap.WordWrap = true;
		g.SetCellStyle(1, 1, wrap);
		g[1, 1] = "several words that wrap over lines";
		g[2, 1] = "one";
		g.AutoSizeRows();
		// Column 1 is only 60 pixels wide, so the long text wraps; a height above twice the
		// default means more than two default rows.
		Assert.True(g.Rows[1].HeightDisplay > 2 * g.Rows.DefaultSize);
		// A height of -1 means the row keeps the default size, so the one-word row gets no
		// explicit height.
		Assert.Equal(-1, g.Rows[2].Height);
		// The height is reset first so the single-row call has to grow the row again on its own.
		g.Rows[1].Height = -1;
		g.AutoSizeRow(1);
		Assert.True(g.Rows[1].HeightDisplay > 2 * g.Rows.DefaultSize);
		g.FindForm().Dispose();
	}

	[Fact]
	public void AutoSizeCols_WithACellWhoseTextIsNull_KeepsGoing()
	{
		C1FlexGrid g = OnForm();
		g[1, 1] = new NoText();
		g[2, 1] = "text";
		g.AutoSizeCols();
		Assert.True(g.Cols[1].Width >= TextWidth(g, "text"));
		g.FindForm().Dispose();
	}

	[Fact]
	public void AutoSizeCols_LeavesRoomForTheTree()
	{
		C1FlexGrid g = OnForm();
		g[1, 1] = "East";
		g[2, 1] = "East";
		g.Cols[1].Width = 10;
		g.AutoSizeCol(1);
		int plain = g.Cols[1].Width;
		g.Tree.Column = 1;
		g.Subtotal(AggregateEnum.Count, 0, 1, 2, "{0}");
		g.AutoSizeCol(1);
		// Subtotal with the tree on column 1 adds node rows, and the column must grow by exactly
		// one Tree.Indent: a plain width of 40 with an indent of 15 should become 55.
		Assert.Equal(plain + g.Tree.Indent, g.Cols[1].Width);
		g.FindForm().Dispose();
	}
}
