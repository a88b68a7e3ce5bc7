/*
 * Tests selection, keyboard and mouse input, resizing, dragging, freezing, sorting and auto search
 * on a grid on a shown form. UserGrid feeds key and mouse events straight into the control's
 * protected handlers and fills each data cell (r,c) with r*10+c, so (3,2) holds 32 and moved or
 * sorted values show where cells went. Held modifiers come from OnKeyDown and end with Release,
 * and Up resets the grid's last-click time so that successive clicks are not taken as double
 * clicks. Tests read state through Row, Col, RowSel, ColSel, Selection and Clip, or through pixels
 * from Snap.
 */
using System;
using System.Collections;
using System.Linq;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

// forms and text drawing under Mono are not safe across threads
[assembly: CollectionBehavior(DisableTestParallelization = true)]

// A grid on a shown form, driven through the control's own key and mouse handlers.
class UserGrid : C1FlexGrid
{
	internal static UserGrid OnForm(int rows, int cols)
	{
		Form f = new Form();
		f.ClientSize = new Size(400, 200);
		UserGrid g = new UserGrid();
		g.Dock = DockStyle.Fill;
		f.Controls.Add(g);
		g.Rows.Count = rows;
		g.Cols.Count = cols;
		for (int r = 1; r < rows; r++)
			for (int c = 1; c < cols; c++)
				g[r, c] = r * 10 + c;
		f.Show();
		Application.DoEvents();
		// Focus gives the grid the keyboard, so it handles keys and draws the focus rectangle.
		g.Focus();
		return g;
	}
	internal void Close() { FindForm().Dispose(); }
	internal void Key(Keys k)
	{
		OnKeyDown(new KeyEventArgs(k));
		OnKeyUp(new KeyEventArgs(k));
	}
	internal void Type(string text)
	{
		foreach (char ch in text) OnKeyPress(new KeyPressEventArgs(ch));
	}
	// holds Shift or Ctrl down for the clicks that follow (the grid learns it from the keys)
	internal void Hold(Keys modifier)
	{
		OnKeyDown(new KeyEventArgs(modifier));
	}
	internal void Release()
	{
		// A KeyUp with no key ends the modifier set by Hold.
		OnKeyUp(new KeyEventArgs(Keys.None));
	}
	internal void Down(Point pt)
	{
		OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0));
	}
	internal void MoveTo(Point pt)
	{
		OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, pt.X, pt.Y, 0));
	}
	internal void Up(Point pt)
	{
		OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0));
		// the next press is a new click, not the second of a double click
		typeof(C1FlexGridBase).GetField("_lastClick", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(this, DateTime.MinValue);
	}
	internal void Click(Point pt) { Down(pt); Up(pt); }
	internal void Drag(Point from, Point to)
	{
		Down(from);
		// The move through the midpoint and then to the end lets the grid follow the drag before
		// the button is released.
		MoveTo(new Point((from.X + to.X) / 2, (from.Y + to.Y) / 2));
		MoveTo(to);
		Up(to);
	}
	internal void DoubleClick(Point pt)
	{
		Down(pt);
		// The first release skips the reset of the last click time, so the second press comes soon
		// enough to count as a double click.
		OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0));
		Down(pt);
		Up(pt);
	}
	internal Point Center(int row, int col)
	{
		Rectangle rc = GetCellRect(row, col, false);
		return new Point(rc.X + rc.Width / 2, rc.Y + rc.Height / 2);
	}
	internal Bitmap Snap()
	{
		Bitmap bmp = new Bitmap(Width, Height);
		DrawToBitmap(bmp, new Rectangle(Point.Empty, bmp.Size));
		return bmp;
	}
}

public class SelectionTests
{
	/// <summary>
	/// Formats a range as "r1,c1-r2,c2".
	/// </summary>
	static string Range(CellRange rg) { return string.Format("{0},{1}-{2},{3}", rg.r1, rg.c1, rg.r2, rg.c2); }

	[Fact]
	public void Select_SetsCursorAndRange_RaisingTheEventsInOrder()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		ArrayList log = new ArrayList();
		g.LeaveCell += delegate { log.Add("Leave"); };
		g.BeforeRowColChange += delegate(object s, RangeEventArgs e) { log.Add("BeforeRC " + Range(e.NewRange)); };
		g.BeforeSelChange += delegate { log.Add("BeforeSel"); };
		g.EnterCell += delegate { log.Add("Enter"); };
		g.AfterRowColChange += delegate { log.Add("AfterRC"); };
		g.SelChange += delegate { log.Add("Sel"); };

		// Row and Col take the first pair, the cursor, and RowSel and ColSel take the second;
		// Selection is given with the smaller row and column first.
		g.Select(5, 3, 2, 1);
		Assert.Equal("Leave,BeforeRC 5,3-2,1,BeforeSel,Enter,AfterRC,Sel", string.Join(",", (string[])log.ToArray(typeof(string))));
		Assert.Equal(new[] { 5, 3, 2, 1 }, new[] { g.Row, g.Col, g.RowSel, g.ColSel });
		Assert.Equal("2,1-5,3", Range(g.Selection));
		Assert.Equal("5,3-5,3", Range(g.CursorCell));

		// only the moving corner changes: no cell change
		log.Clear();
		// Only the moving corner changes, so the cursor cell and Selection's corner at column 1
		// stay as they were.
		g.RowSel = 7;
		Assert.Equal("BeforeSel,Sel", string.Join(",", (string[])log.ToArray(typeof(string))));
		Assert.Equal("5,1-7,3", Range(g.Selection));

		// a cancelled row/col change leaves everything
		g.BeforeRowColChange += delegate(object s, RangeEventArgs e) { e.Cancel = true; };
		// The handler cancels the change, so the cursor stays on row 5 and the selection is kept.
		g.Row = 2;
		Assert.Equal(5, g.Row);
		Assert.Equal(7, g.RowSel);
		g.Close();
	}

	[Fact]
	public void SelectionModes_LimitAndWidenTheSelection()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		g.SelectionMode = SelectionModeEnum.Cell;
		// In Cell mode the selection shrinks to the cursor cell.
		g.Select(2, 2, 5, 4);
		Assert.Equal("2,2-2,2", Range(g.Selection));

		g.SelectionMode = SelectionModeEnum.Row;
		g.Select(3, 2, 6, 2);
		// In Row mode only the cursor row is selected, across the data columns 1 to 4.
		Assert.Equal("3,1-3,4", Range(g.Selection));
		Assert.Equal("31\t32\t33\t34", g.Clip);

		g.SelectionMode = SelectionModeEnum.ColumnRange;
		g.Select(3, 2, 3, 3);
		// ColumnRange widens the selection to all data rows, 1 to 9, of columns 2 and 3.
		Assert.Equal("1,2-9,3", Range(g.Selection));

		// list box: a click selects a row alone, Ctrl+click adds or drops one, Shift+click a run
		g.SelectionMode = SelectionModeEnum.ListBox;
		g.Click(g.Center(2, 2));
		g.Hold(Keys.ControlKey | Keys.Control);
		g.Click(g.Center(4, 2));
		g.Release();
		// Clip joins the selected rows 2 and 4 with a newline.
		Assert.Equal("21\t22\t23\t24\n41\t42\t43\t44", g.Clip);
		g.Hold(Keys.ControlKey | Keys.Control);
		g.Click(g.Center(2, 3));
		g.Release();
		Assert.False(g.Rows[2].Selected);
		// A Ctrl+click on a selected row unselects it but still moves the cursor there.
		Assert.Equal(2, g.Row);
		g.Hold(Keys.ShiftKey | Keys.Shift);
		g.Click(g.Center(5, 1));
		g.Release();
		// Shift+click selects the run from the cursor row 2 to row 5.
		Assert.Equal(new[] { false, true, true, true, true }, new[] { g.Rows[1].Selected, g.Rows[2].Selected, g.Rows[3].Selected, g.Rows[4].Selected, g.Rows[5].Selected });
		// keys move the selected row
		g.Key(Keys.Down);
		Assert.Equal(3, g.Row);
		// Moving with a key leaves only the new cursor row selected.
		Assert.Equal("31\t32\t33\t34", g.Clip);
		g.Close();
	}

	[Fact]
	public void Highlight_AndFocusRectangle_AreDrawn()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		g.Styles.Highlight.BackColor = Color.Navy;
		g.Select(2, 2, 3, 3);
		Assert.True(g.Focused);
		using (Bitmap bmp = g.Snap())
		{
			Rectangle cur = g.GetCellRect(2, 2, false), other = g.GetCellRect(3, 3, false), off = g.GetCellRect(4, 4, false);
			// the cursor cell shows the focus rectangle, not the highlight
			Assert.NotEqual(Color.Navy.ToArgb(), bmp.GetPixel(cur.X + 5, cur.Y + 5).ToArgb());
			// Pixels are sampled 5 pixels inside each cell, clear of grid lines and the focus
			// rectangle.
			Assert.Equal(Color.Navy.ToArgb(), bmp.GetPixel(other.X + 5, other.Y + 5).ToArgb());
			Assert.NotEqual(Color.Navy.ToArgb(), bmp.GetPixel(off.X + 5, off.Y + 5).ToArgb());
		}
		// With Never the selected cells are drawn without the highlight.
		g.HighLight = HighLightEnum.Never;
		using (Bitmap bmp = g.Snap())
		{
			Rectangle other = g.GetCellRect(3, 3, false);
			Assert.NotEqual(Color.Navy.ToArgb(), bmp.GetPixel(other.X + 5, other.Y + 5).ToArgb());
		}
		g.Close();
	}

	[Fact]
	public void Keys_MoveAndExtendTheCursor_AndScrollItIntoView()
	{
		UserGrid g = UserGrid.OnForm(40, 5);
		g.Select(1, 1);
		g.Key(Keys.Right);
		g.Key(Keys.Down);
		Assert.Equal(new[] { 2, 2 }, new[] { g.Row, g.Col });
		g.Key(Keys.Down | Keys.Shift);
		g.Key(Keys.Right | Keys.Shift);
		// Shift extends the selection from the cursor at (2,2) without moving the cursor.
		Assert.Equal("2,2-3,3", Range(g.Selection));
		g.Key(Keys.End);
		// End goes to the last column, 4, on the same row.
		Assert.Equal(new[] { 2, 4 }, new[] { g.Row, g.Col });
		g.Key(Keys.Home);
		Assert.Equal(1, g.Col);

		int scrolls = 0;
		g.AfterScroll += delegate { scrolls++; };
		g.Key(Keys.PageDown);
		Assert.True(g.Row > 5);
		// PageDown moves the cursor down by about a page but leaves it on a row still in view.
		Assert.True(g.Row <= g.BottomRow);
		g.Key(Keys.End | Keys.Control);
		Assert.Equal(new[] { 39, 4 }, new[] { g.Row, g.Col });
		// Ctrl+End goes to the last cell and scrolls it into view, raising AfterScroll.
		Assert.Equal(39, g.BottomRow);
		Assert.True(scrolls > 0);
		g.Key(Keys.Home | Keys.Control);
		Assert.Equal(new[] { 1, 1 }, new[] { g.Row, g.Col });
		Assert.Equal(1, g.TopRow);
		g.Key(Keys.PageUp);
		// PageUp on the first data row stays there.
		Assert.Equal(1, g.Row);
		g.Close();
	}

	[Fact]
	public void EnterAndTab_MoveAsTheKeyActionsSay()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.Select(1, 3);
		g.Key(Keys.Enter);
		// By default Enter moves down one row.
		Assert.Equal(new[] { 2, 3 }, new[] { g.Row, g.Col });
		g.KeyActionEnter = KeyActionEnum.MoveAcross;
		g.Key(Keys.Enter);
		// across from the last column: the first of the next row
		Assert.Equal(new[] { 3, 1 }, new[] { g.Row, g.Col });
		g.KeyActionEnter = KeyActionEnum.None;
		g.Key(Keys.Enter);
		// With None, Enter does not move the cursor.
		Assert.Equal(new[] { 3, 1 }, new[] { g.Row, g.Col });

		g.KeyActionTab = KeyActionEnum.MoveAcross;
		g.Key(Keys.Tab);
		Assert.Equal(2, g.Col);
		g.Key(Keys.Tab | Keys.Shift);
		g.Key(Keys.Tab | Keys.Shift);
		// Shift+Tab goes back: from (3,2) to (3,1), then to the last column of row 2.
		Assert.Equal(new[] { 2, 3 }, new[] { g.Row, g.Col });
		g.Close();
	}

	[Fact]
	public void KeyUp_ReachesTheGridsHandlers()
	{
		UserGrid g = UserGrid.OnForm(5, 3);
		Keys up = Keys.None;
		g.KeyUp += delegate(object s, KeyEventArgs e) { up = e.KeyCode; };
		g.Key(Keys.Down);
		// The grid raises KeyUp with the key code of the released key.
		Assert.Equal(Keys.Down, up);
		g.Close();
	}

	[Fact]
	public void Mouse_SelectsByClickShiftClickAndDrag_UnlessBeforeMouseDownCancels()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		HitTestInfo hit = g.HitTest(g.Center(3, 2).X, g.Center(3, 2).Y);
		// HitTest maps the centre point back to row 3, column 2.
		Assert.Equal(new[] { 3, 2 }, new[] { hit.Row, hit.Column });

		g.Click(g.Center(3, 2));
		Assert.Equal("3,2-3,2", Range(g.Selection));
		g.Hold(Keys.ShiftKey | Keys.Shift);
		g.Click(g.Center(5, 4));
		g.Release();
		Assert.Equal("3,2-5,4", Range(g.Selection));
		g.Drag(g.Center(2, 1), g.Center(4, 3));
		// A drag puts the cursor where it started and the moving corner where it ended.
		Assert.Equal(new[] { 2, 1, 4, 3 }, new[] { g.Row, g.Col, g.RowSel, g.ColSel });
		// a row header selects its row
		g.Click(g.Center(4, 0));
		// A click in row header column 0 selects the whole row across the data columns.
		Assert.Equal("4,1-4,4", Range(g.Selection));

		// Cancels any press below the centre of row 6, so the click on row 7 leaves the cursor on
		// row 4.
		g.BeforeMouseDown += delegate(object s, BeforeMouseDownEventArgs e) { e.Cancel = e.Y > g.Center(6, 1).Y; };
		g.Click(g.Center(7, 1));
		Assert.Equal(4, g.Row);
		g.Close();
	}

	[Fact]
	public void Mouse_ResizesColumnsAndRows_AsAllowResizingPermits()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		int w = g.Cols[2].WidthDisplay;
		Rectangle head = g.GetCellRect(0, 2, false);
		ArrayList log = new ArrayList();
		g.BeforeResizeColumn += delegate(object s, RowColEventArgs e) { log.Add("before " + e.Col); };
		g.AfterResizeColumn += delegate(object s, RowColEventArgs e) { log.Add("after " + e.Col); };
		// Dragging the right edge of column 2's header by 30 pixels widens the column by 30.
		g.Drag(new Point(head.Right, head.Y + 5), new Point(head.Right + 30, head.Y + 5));
		Assert.Equal(w + 30, g.Cols[2].WidthDisplay);
		Assert.Equal("before 2,after 2", string.Join(",", (string[])log.ToArray(typeof(string))));

		// a resize is cancelled by BeforeResizeColumn and by Escape while dragging
		g.BeforeResizeColumn += delegate(object s, RowColEventArgs e) { e.Cancel = e.Col == 3; };
		head = g.GetCellRect(0, 3, false);
		g.Drag(new Point(head.Right, head.Y + 5), new Point(head.Right + 20, head.Y + 5));
		// The column starts at the same default width w as column 2, and the cancelled resize
		// leaves it there.
		Assert.Equal(w, g.Cols[3].WidthDisplay);
		head = g.GetCellRect(0, 1, false);
		g.Down(new Point(head.Right, head.Y + 5));
		g.MoveTo(new Point(head.Right + 25, head.Y + 5));
		// Escape pressed mid-drag drops the resize, so the release changes nothing.
		g.Key(Keys.Escape);
		g.Up(new Point(head.Right + 25, head.Y + 5));
		Assert.Equal(w, g.Cols[1].WidthDisplay);

		// rows are not resized by default; with Both they are
		int h = g.Rows[3].HeightDisplay;
		Rectangle rh = g.GetCellRect(3, 0, false);
		// The drag starts on the bottom edge of row 3 in the row header.
		g.Drag(new Point(rh.X + 5, rh.Bottom), new Point(rh.X + 5, rh.Bottom + 10));
		Assert.Equal(h, g.Rows[3].HeightDisplay);
		g.AllowResizing = AllowResizingEnum.Both;
		g.Drag(new Point(rh.X + 5, rh.Bottom), new Point(rh.X + 5, rh.Bottom + 10));
		Assert.Equal(h + 10, g.Rows[3].HeightDisplay);
		g.Close();
	}

	[Fact]
	public void Mouse_DragsColumnsAndRowsWithTheirCells_AsAllowDraggingPermits()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		string dragged = "";
		g.BeforeDragColumn += delegate(object s, DragRowColEventArgs e) { dragged += "from " + e.Col; };
		g.AfterDragColumn += delegate(object s, DragRowColEventArgs e) { dragged += " to " + e.Col; };
		g.Drag(g.Center(0, 1), g.Center(0, 3));
		Assert.Equal("from 1 to 3", dragged);
		// Column 1 moved to position 3, so row 1 now reads 12, 13, 11, 14; the events report the
		// start column, then the end column.
		Assert.Equal(new object[] { 12, 13, 11, 14 }, new[] { g[1, 1], g[1, 2], g[1, 3], g[1, 4] });

		// rows only with Rows or Both
		g.Drag(g.Center(2, 0), g.Center(4, 0));
		// Row dragging is off by default, so row 2 stays in place.
		Assert.Equal(22, g[2, 1]);
		g.AllowDragging = AllowDraggingEnum.Both;
		g.Drag(g.Center(2, 0), g.Center(4, 0));
		// Row 2 moved to position 4 and rows 3 and 4 moved up one.
		Assert.Equal(new object[] { 32, 42, 22 }, new[] { g[2, 1], g[3, 1], g[4, 1] });
		g.AllowDragging = AllowDraggingEnum.None;
		// without dragging a header click sorts instead
		g.Drag(g.Center(0, 1), g.Center(0, 3));
		// The header drag with dragging off acts as a click and sorts column 1 ascending, putting
		// 12, 22, 32, 42 back in order.
		Assert.Equal(new object[] { 12, 22, 32, 42 }, new[] { g[1, 1], g[2, 1], g[3, 1], g[4, 1] });
		g.Close();
	}

	[Fact]
	public void Mouse_MovesTheFrozenBoundary_WhenAllowFreezingPermits()
	{
		UserGrid g = UserGrid.OnForm(10, 5);
		Rectangle c0 = g.GetCellRect(3, 0, false), c2 = g.GetCellRect(3, 2, false);
		// Drag from the right edge of column 0 to just inside the right edge of column 2, with
		// freezing still off.
		g.Drag(new Point(c0.Right, c0.Y + 5), new Point(c2.Right - 2, c2.Y + 5));
		Assert.Equal(0, g.Cols.Frozen);
		g.AllowFreezing = AllowFreezingEnum.Columns;
		int first = -1;
		g.AfterFreezeColumn += delegate(object s, RowColEventArgs e) { first = e.Col; };
		g.Drag(new Point(c0.Right, c0.Y + 5), new Point(c2.Right - 2, c2.Y + 5));
		Assert.Equal(2, g.Cols.Frozen);
		// AfterFreezeColumn reports column 3 once two columns are frozen.
		Assert.Equal(3, first);
		g.BeforeFreezeColumn += delegate(object s, RowColEventArgs e) { e.Cancel = true; };
		g.Drag(new Point(c2.Right, c2.Y + 5), new Point(c0.Right + 2, c0.Y + 5));
		// BeforeFreezeColumn cancels, so the drag back leaves two frozen columns.
		Assert.Equal(2, g.Cols.Frozen);
		g.Close();
	}

	[Fact]
	public void Sort_ByOneColumn_SeveralColumns_AndAComparer_KeepingEqualRowsInOrder()
	{
		UserGrid g = UserGrid.OnForm(6, 3);
		string[] names = { "pear", "fig", "pear", "apple", "fig" };
		int[] qty = { 2, 3, 1, 2, 1 };
		for (int i = 0; i < 5; i++) { g[i + 1, 1] = names[i]; g[i + 1, 2] = qty[i]; }
		// Returns the values of column c in rows 1 to 5, joined with spaces.
		Func<int, string> col = c => string.Join(" ", new[] { 1, 2, 3, 4, 5 }.Select(r => Convert.ToString(g[r, c])));

		g.Sort(SortFlags.Descending, 2);
		Assert.Equal("3 2 2 1 1", col(2));
		// Rows with equal quantities keep their earlier order: pear (row 1) before apple (row 4),
		// pear (row 3) before fig (row 5).
		Assert.Equal("fig pear apple pear fig", col(1));
		// Sorts by columns 1 through 2: names first, then quantity within each name.
		g.Sort(SortFlags.Ascending, 1, 2);
		Assert.Equal("apple fig fig pear pear", col(1));
		Assert.Equal("2 1 3 1 2", col(2));
		// by a comparer of rows (longest name first)
		g.Sort(new ByLength(g));
		Assert.Equal("apple pear pear fig fig", col(1));
		// Equal lengths keep the previous order: pear 1 before pear 2, fig 1 before fig 3.
		Assert.Equal("2 1 2 1 3", col(2));
		string[] cased = { "b", "A", "B", "a", "c" };
		for (int i = 0; i < 5; i++) g[i + 1, 1] = cased[i];
		g.Sort(SortFlags.Ascending | SortFlags.IgnoreCase, 1);
		// Ignoring case, "A" and "a" tie and keep their order, as do "b" and "B".
		Assert.Equal("A a b B c", col(1));
		g.Close();
	}
	class ByLength : IComparer
	{
		C1FlexGridBase _g;
		internal ByLength(C1FlexGridBase g) { _g = g; }
		public int Compare(object x, object y)
		{
			// The rows come as Row objects; a positive result when y's name is longer puts longer
			// names first.
			return ((string)_g[((Row)y).Index, 1]).Length - ((string)_g[((Row)x).Index, 1]).Length;
		}
	}

	[Fact]
	public void HeaderClick_SortsAndTogglesWithTheGlyph_UnlessBeforeSortCancels()
	{
		UserGrid g = UserGrid.OnForm(5, 3);
		int[] v = { 3, 1, 4, 2 };
		for (int i = 0; i < 4; i++) g[i + 1, 2] = v[i];
		g.Click(g.Center(0, 2));
		// The first header click sorts ascending.
		Assert.Equal(new object[] { 1, 2, 3, 4 }, new[] { g[1, 2], g[2, 2], g[3, 2], g[4, 2] });
		Rectangle head = g.GetCellRect(0, 2, false);
		using (Bitmap bmp = g.Snap())
			Assert.True(GlyphDrawn(bmp, new Rectangle(head.Right - 16, head.Y, 16, head.Height)));
		g.Click(g.Center(0, 2));
		Assert.Equal(new object[] { 4, 3, 2, 1 }, new[] { g[1, 2], g[2, 2], g[3, 2], g[4, 2] });
		Assert.Equal(SortFlags.Descending, g.Cols[2].Sort);

		g.ShowSort = false;
		using (Bitmap bmp = g.Snap())
			Assert.False(GlyphDrawn(bmp, new Rectangle(head.Right - 16, head.Y, 16, head.Height)));

		g.BeforeSort += delegate(object s, SortColEventArgs e) { e.Cancel = true; };
		g.Click(g.Center(0, 2));
		// BeforeSort cancels, so the click leaves the descending order, 4 first.
		Assert.Equal(4, g[1, 2]);

		// with no sorting a header click selects the column
		g.AllowSorting = AllowSortingEnum.None;
		g.Click(g.Center(0, 1));
		// The selection covers column 1 in the data rows, 1 to 4.
		Assert.Equal("1,1-4,1", Range(g.Selection));
		g.Close();
	}
	// whether a sort glyph (dark pixels) lies in the area
	static bool GlyphDrawn(Bitmap bmp, Rectangle rc)
	{
		for (int x = rc.Left; x < rc.Right; x++)
			for (int y = rc.Top; y < rc.Bottom; y++)
				if (bmp.GetPixel(x, y).GetBrightness() < 0.3f) return true;
		return false;
	}

	[Fact]
	public void MultiColumnHeaderClick_SortsByTheColumnsUpToTheClickedOne()
	{
		UserGrid g = UserGrid.OnForm(5, 3);
		object[,] v = { { "b", 2 }, { "a", 2 }, { "b", 1 }, { "a", 1 } };
		for (int i = 0; i < 4; i++) { g[i + 1, 1] = v[i, 0]; g[i + 1, 2] = v[i, 1]; }
		g.AllowSorting = AllowSortingEnum.MultiColumn;
		g.Click(g.Center(0, 2));
		// Clicking column 2's header sorts by column 1, then column 2, both ascending.
		Assert.Equal(new object[] { "a", 1, "a", 2, "b", 1, "b", 2 }, new[] { g[1, 1], g[1, 2], g[2, 1], g[2, 2], g[3, 1], g[3, 2], g[4, 1], g[4, 2] });
		// the glyph goes on the clicked column, and a second click there turns its order
		g.Click(g.Center(0, 2));
		// Only column 2 turns descending; column 1 stays ascending.
		Assert.Equal(new object[] { "a", 2, "a", 1, "b", 2, "b", 1 }, new[] { g[1, 1], g[1, 2], g[2, 1], g[2, 2], g[3, 1], g[3, 2], g[4, 1], g[4, 2] });
		g.Close();
	}

	[Fact]
	public void AutoSearch_MovesToTheRowStartingWithTheTypedText_UntilTheDelayPasses()
	{
		UserGrid g = UserGrid.OnForm(6, 3);
		string[] names = { "plum", "fig", "pear", "peach", "apple" };
		for (int i = 0; i < 5; i++) g[i + 1, 1] = names[i];
		g.Select(1, 1);
		g.AutoSearch = AutoSearchEnum.FromCursor;
		g.AutoSearchDelay = 0.2;
		// The search starts at the cursor row 1: "plum" does not start with "pea", and "pear" in
		// row 3 is the first that does.
		g.Type("pea");
		Assert.Equal(3, g.Row);
		// Typed keys are taken by the search, so no editor opens.
		Assert.Null(g.Editor);
		g.Type("c");
		// Typed within the delay, "c" extends the text to "peac", which first matches "peach".
		Assert.Equal(4, g.Row);
		// Waiting longer than the 0.2-second delay ends the search, so the next key starts a new
		// one.
		System.Threading.Thread.Sleep(300);
		// a new search from the cursor, wrapping past the end
		g.Type("f");
		// From row 4, "f" wraps past the end to "fig" in row 2.
		Assert.Equal(2, g.Row);
		g.AutoSearch = AutoSearchEnum.FromTop;
		System.Threading.Thread.Sleep(300);
		g.Type("p");
		// FromTop starts at row 1, and "plum" starts with "p".
		Assert.Equal(1, g.Row);
		g.Close();
	}
}
