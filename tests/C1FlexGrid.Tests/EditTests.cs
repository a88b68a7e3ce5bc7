/*
 * Drives in-cell editing on a UserGrid of 10 rows and 4 columns: selecting, typing, clicking and
 * feeding keys straight to the edit handler, then checking which editor opens, what value is
 * stored and in what order events fire. The asserts rely on each cell starting with a value built
 * from its row and column, as in cell 2,2 holding 22 and cell 4,3 holding 43. Each test closes its
 * grid at the end.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

public class EditTests
{
	// keys pressed in the open editor go to the handlers its events call
	static void EditorKey(UserGrid g, Keys k)
	{
		g._editHandler.EditorKeyDown(g.Editor, new KeyEventArgs(k));
	}
	/// <summary>
	/// Aims 4 pixels inside the cell's right edge at half its height, where the cell button is
	/// expected; a cell at 100,20 sized 60 by 18 gives the point 156,29.
	/// </summary>
	static Point ButtonOf(UserGrid g, int row, int col)
	{
		Rectangle rc = g.GetCellRect(row, col, false);
		return new Point(rc.Right - 4, rc.Y + rc.Height / 2);
	}

	[Fact]
	public void Typing_OpensTheEditor_EnterCommitsThroughTheDataType_AndMovesDown()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		// With an int column the committed text "42" is stored as the int 42.
		g.Cols[2].DataType = typeof(int);
		List<string> log = new List<string>();
		g.StartEdit += delegate(object s, RowColEventArgs e) { log.Add("start " + e.Row + "," + e.Col); };
		g.SetupEditor += delegate { log.Add("setup " + g.Editor.Text); };
		g.ChangeEdit += delegate { log.Add("change " + g.Editor.Text); };
		g.ValidateEdit += delegate(object s, ValidateEditEventArgs e) { log.Add("validate " + g.Editor.Text); };
		g.AfterEdit += delegate(object s, RowColEventArgs e) { log.Add("after " + g[e.Row, e.Col]); };
		g.Select(2, 2);
		g.Type("4");
		Assert.IsType<TextBox>(g.Editor);
		Assert.Equal("4", g.Editor.Text);
		Assert.Equal(g.GetCellRect(2, 2, false).Location, g.Editor.Location);
		g.Editor.Text = "42";
		EditorKey(g, Keys.Enter);
		Assert.Null(g.Editor);
		Assert.Equal(42, g[2, 2]);
		Assert.Equal(3, g.Row);
		// Events run in the order start, setup (seeing the typed "4"), change, validate, after;
		// Enter also moved the cursor from row 2 to row 3.
		Assert.Equal(new[] { "start 2,2", "setup 4", "change 42", "validate 42", "after 42" }, log);
		g.Close();
	}

	[Fact]
	public void F2AndStartEditing_OpenOnTheValue_EscapeCancels_DoubleClickOpens()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.Select(2, 2);
		// F2 opens on the current value, and Escape closes without storing, so 22 stays.
		g.Key(Keys.F2);
		Assert.Equal("22", g.Editor.Text);
		g.Editor.Text = "x";
		EditorKey(g, Keys.Escape);
		Assert.Null(g.Editor);
		Assert.Equal(22, g[2, 2]);

		// StartEditing also moves the cursor to the cell it opens.
		Assert.True(g.StartEditing(3, 1));
		Assert.Equal(3, g.Row);
		g.Editor.Text = "y";
		Assert.True(g.FinishEditing());
		Assert.Equal("y", g[3, 1]);

		g.DoubleClick(g.Center(4, 3));
		Assert.Equal("43", g.Editor.Text);
		// a click elsewhere commits first
		g.Editor.Text = "z";
		g.Click(g.Center(5, 3));
		Assert.Null(g.Editor);
		Assert.Equal("z", g[4, 3]);
		g.Close();
	}

	[Fact]
	public void AllowEditing_OfGridColumnAndRow_AndBeforeEditOrStartEditCancel_KeepTheEditorClosed()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		// Column 1 and row 2 are locked separately; cell 3,2 lies in neither, so it still opens.
		g.Cols[1].AllowEditing = false;
		g.Rows[2].AllowEditing = false;
		Assert.False(g.StartEditing(3, 1));
		Assert.False(g.StartEditing(2, 2));
		Assert.True(g.StartEditing(3, 2));
		g.FinishEditing();
		// a fixed cell, also when the cursor stays on it
		g[0, 2] = "Qty";
		Assert.False(g.StartEditing(0, 2));
		// With one row left only the fixed row remains, so the typing below happens while the
		// cursor is on a fixed cell, and Qty must stay.
		g.Rows.Count = 1;
		g.AddItem("\t5");
		g.Type("z");
		Assert.Null(g.Editor);
		Assert.Equal("Qty", g[0, 2]);
		g.Rows.Count = 10;
		// Turning off editing for the whole grid blocks typing into a normal cell too.
		g.AllowEditing = false;
		g.Select(3, 2);
		g.Type("a");
		Assert.Null(g.Editor);
		g.AllowEditing = true;

		bool cancelStart = false;
		// BeforeEdit refuses column 3 from the start; StartEdit refuses only once cancelStart is
		// set, so cell 3,2 fails only after the flag changes.
		g.BeforeEdit += delegate(object s, RowColEventArgs e) { e.Cancel = e.Col == 3; };
		g.StartEdit += delegate(object s, RowColEventArgs e) { e.Cancel = cancelStart; };
		Assert.False(g.StartEditing(3, 3));
		cancelStart = true;
		Assert.False(g.StartEditing(3, 2));
		Assert.Null(g.Editor);
		g.Close();
	}

	[Fact]
	public void ValidateEditCancel_AndAValueThatCannotBeConverted_KeepTheEditorOpen()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.Cols[2].DataType = typeof(int);
		string error = null;
		g.GridError += delegate(object s, GridErrorEventArgs e) { error = e.Row + "," + e.Col; };
		Assert.True(g.StartEditing(2, 2));
		g.Editor.Text = "abc";
		// "abc" cannot become an int: GridError reports cell 2,2, the editor stays open, the row
		// stays 2 and the stored value stays 22.
		EditorKey(g, Keys.Enter);
		Assert.Equal("2,2", error);
		Assert.NotNull(g.Editor);
		Assert.Equal(2, g.Row);
		Assert.Equal(22, g[2, 2]);

		// Only the text "13" is refused, so "14" later commits.
		g.ValidateEdit += delegate(object s, ValidateEditEventArgs e) { e.Cancel = g.Editor.Text == "13"; };
		g.Editor.Text = "13";
		Assert.False(g.FinishEditing());
		Assert.Equal("13", g.Editor.Text);
		// a mouse click is held back while the editor cannot close
		g.Click(g.Center(5, 1));
		// The click on row 5 is held back, so the cursor stays on row 2.
		Assert.Equal(2, g.Row);
		g.Editor.Text = "14";
		Assert.True(g.FinishEditing());
		Assert.Equal(14, g[2, 2]);
		g.Close();
	}

	[Fact]
	public void ComboList_DropsDownFromTheCellButton_AndStoresTheChosenItem()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		List<string> log = new List<string>();
		g.ComboDropDown += delegate { log.Add("drop"); };
		g.ComboCloseUp += delegate { log.Add("close"); };
		// A pipe-separated list gives a drop-down-list combo; clicking the cell button opens it
		// already dropped down.
		g.ComboList = "red|green|blue";
		g.Select(2, 2);
		g.Click(ButtonOf(g, 2, 2));
		ComboBox cb = Assert.IsType<ComboBox>(g.Editor);
		Assert.Equal(ComboBoxStyle.DropDownList, cb.DropDownStyle);
		Assert.Equal(3, cb.Items.Count);
		Assert.Equal("blue", cb.Items[2]);
		Assert.True(cb.DroppedDown);
		cb.DroppedDown = false;
		// Index 2 is "blue"; the log must show one drop and one close-up.
		cb.SelectedIndex = 2;
		EditorKey(g, Keys.Enter);
		Assert.Equal("blue", g[2, 2]);
		Assert.Equal(new[] { "drop", "close" }, log);

		// typing picks the first item that starts with the key
		g.Select(3, 2);
		g.Type("g");
		Assert.Equal("green", g.Editor.Text);
		g.FinishEditing();
		// a list that starts with '|' takes other text as well
		g.ComboList = "|red|green";
		g.Select(4, 2);
		g.Type("x");
		// Because the list starts with a pipe, the combo is editable and the free text "x" is
		// stored.
		Assert.Equal(ComboBoxStyle.DropDown, ((ComboBox)g.Editor).DropDownStyle);
		g.FinishEditing();
		Assert.Equal("x", g[4, 2]);
		g.Close();
	}

	[Fact]
	public void CellButtons_RaiseCellButtonClick_PopEditAlsoEditsText()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		List<string> clicks = new List<string>();
		g.CellButtonClick += delegate(object s, RowColEventArgs e) { clicks.Add(e.Row + "," + e.Col); };
		// "..." shows only a button: clicking it raises CellButtonClick without opening an editor,
		// and typing opens none.
		g.ComboList = "...";
		g.Select(2, 2);
		g.Click(ButtonOf(g, 2, 2));
		Assert.Null(g.Editor);
		g.Click(g.Center(2, 1));
		g.Type("a");
		Assert.Null(g.Editor);

		// "|..." gives a text editor beside the button; the editor must end left of the button
		// point, and clicking the button commits "b" and raises the event for cell 3,2.
		g.ComboList = "|...";
		g.Select(3, 2);
		g.Type("b");
		TextBox tb = Assert.IsType<TextBox>(g.Editor);
		Assert.True(tb.Right <= ButtonOf(g, 3, 2).X);
		g.Click(ButtonOf(g, 3, 2));
		Assert.Equal(new[] { "2,2", "3,2" }, clicks);
		Assert.Equal("b", g[3, 2]);
		g.Close();
	}

	[Fact]
	public void EditMask_KeepsTheEditorUntilTheMaskIsFilled()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.EditMask = "00-00";
		g.Select(2, 2);
		g.Type("1");
		MaskedTextBox mb = Assert.IsType<MaskedTextBox>(g.Editor);
		// The typed digit fills the first mask position, so the caret sits at 1.
		Assert.Equal(1, mb.SelectionStart);
		mb.Text = "123";
		EditorKey(g, Keys.Enter);
		// "123" leaves the 00-00 mask unfilled, so Enter keeps the same editor; "1234" fills it
		// and the value is stored with the literal as "12-34".
		Assert.Same(mb, g.Editor);
		mb.Text = "1234";
		EditorKey(g, Keys.Enter);
		Assert.Null(g.Editor);
		Assert.Equal("12-34", g[2, 2]);
		g.Close();
	}

	[Fact]
	public void TheEditor_AlignsItsTextAsTheCellsStyleDoes()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.Select(2, 2);
		g.Type("4");
		Assert.Equal(HorizontalAlignment.Right, ((TextBox)g.Editor).TextAlign);
		g.FinishEditing(true);
		g.Type("x");
		Assert.Equal(HorizontalAlignment.Left, ((TextBox)g.Editor).TextAlign);
		g.FinishEditing(true);
		CellStyle center = g.Styles.Add("Center");
		center.TextAlign = TextAlignEnum.CenterCenter;
		g.SetCellStyle(3, 2, center);
		g.EditMask = "00-00";
		Assert.True(g.StartEditing(3, 2));
		// A centered cell style also centers a masked editor's text.
		Assert.Equal(HorizontalAlignment.Center, ((MaskedTextBox)g.Editor).TextAlign);
		g.Close();
	}

	[Fact]
	public void CheckBoxes_ToggleByClickOnTheGlyphAndBySpace_UnlessValidateEditCancels()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		g.Cols[3].DataType = typeof(bool);
		g.Cols[3].Width = 80;
		g.Select(2, 3);
		Rectangle rc = g.GetCellRect(2, 3, false);
		// The glyph rectangle comes from the cell's display style and rectangle; clicking its
		// center toggles the value to true without opening an editor, while a click 20 pixels to
		// its right only selects.
		Rectangle glyph = g.GetCheckRect(2, 3, g.GetStyleDisplay(2, 3), rc);
		Point onGlyph = new Point(glyph.X + glyph.Width / 2, glyph.Y + glyph.Height / 2);
		Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(2, 3));
		g.Click(onGlyph);
		Assert.Equal(true, g[2, 3]);
		Assert.Null(g.Editor);
		// off the glyph the click only selects
		g.Click(new Point(glyph.Right + 20, onGlyph.Y));
		Assert.Equal(true, g[2, 3]);

		// space toggles every check box of the selection
		g.Select(3, 3, 5, 3);
		g.Type(" ");
		// Space sets all three cells of the selection to true and leaves RowSel at 5.
		Assert.Equal(new object[] { true, true, true }, new[] { g[3, 3], g[4, 3], g[5, 3] });
		Assert.Equal(5, g.RowSel);

		CheckEnum next = CheckEnum.None;
		// ValidateEdit receives the state the box would take, Checked, in e.Checkbox; cancelling
		// keeps the cell Unchecked.
		g.ValidateEdit += delegate(object s, ValidateEditEventArgs e) { next = e.Checkbox; e.Cancel = true; };
		g.Select(6, 3);
		g.Type(" ");
		Assert.Equal(CheckEnum.Checked, next);
		Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(6, 3));

		// a check box of its own beside a cell's text, three states
		g.SetCellCheck(7, 1, CheckEnum.TSChecked);
		// A three-state box moves from TSChecked to TSUnchecked.
		Assert.Equal(CheckEnum.TSUnchecked, g.GetNextCheckValue(7, 1));
		g.Close();
	}

	[Fact]
	public void KeyEditEvents_SeeTheEditorsKeys_AndHandledStopsTheGrid()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		List<string> log = new List<string>();
		bool handle = true;
		// A handled Enter (key code 13) is logged but does not commit, so the editor stays open;
		// KeyUpEdit also reports the edited cell.
		g.KeyDownEdit += delegate(object s, KeyEditEventArgs e) { log.Add("down " + (int)e.KeyCode); e.Handled = handle; };
		g.KeyPressEdit += delegate(object s, KeyPressEditEventArgs e) { log.Add("press " + e.KeyChar); };
		g.KeyUpEdit += delegate(object s, KeyEditEventArgs e) { log.Add("up " + e.KeyCode + " " + e.Row + "," + e.Col); };
		g.Select(2, 2);
		g.Type("q");
		EditorKey(g, Keys.Enter);
		Assert.NotNull(g.Editor);
		g._editHandler.EditorKeyPress(g.Editor, new KeyPressEventArgs('w'));
		g._editHandler.EditorKeyUp(g.Editor, new KeyEventArgs(Keys.W));
		// With Handled now false, the next Enter commits and closes the editor.
		handle = false;
		EditorKey(g, Keys.Enter);
		Assert.Null(g.Editor);
		Assert.Equal(new[] { "down 13", "press w", "up W 2,2", "down 13" }, log);
		g.Close();
	}

	[Fact]
	public void FocusMovingToAnotherControl_CommitsTheEdit()
	{
		UserGrid g = UserGrid.OnForm(10, 4);
		TextBox other = new TextBox();
		g.FindForm().Controls.Add(other);
		g.Select(2, 2);
		g.Type("n");
		Assert.True(g.Editor.Focused);
		other.Focus();
		// The pumped messages deliver the focus change; the editor then closes and "n" is stored
		// in cell 2,2.
		Application.DoEvents();
		Assert.Null(g.Editor);
		Assert.Equal("n", g[2, 2]);
		g.Close();
	}
}
