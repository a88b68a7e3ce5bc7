/*
 * Binds the grid to a DataTable, a DataView, a DataSet member, a plain List, another grid and a
 * grid's model, then checks that values flow both ways and that changes to the source reach the
 * grid. OnForm shows an OutlineTests.KeyGrid, whose ClickAt and _grid the sort and sharing tests
 * use. Grid rows are data rows plus one fixed header row, and column 0 is a fixed column, so data
 * starts at index 1 in both directions.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;

// DataSource, DataMember and SetDataBinding
public class BindingTests
{
	static OutlineTests.KeyGrid OnForm()
	{
		Form f = new Form();
		f.ClientSize = new Size(400, 300);
		OutlineTests.KeyGrid g = new OutlineTests.KeyGrid();
		g.Dock = DockStyle.Fill;
		f.Controls.Add(g);
		f.Show();
		Application.DoEvents();
		return g;
	}
	static DataTable People()
	{
		DataTable t = new DataTable("People");
		t.Columns.Add("Name", typeof(string));
		t.Columns.Add("Age", typeof(int));
		t.Rows.Add("Ann", 31);
		t.Rows.Add("Bob", 25);
		t.Rows.Add("Cid", 47);
		// Accepting the changes leaves every row Unchanged, so one grid edit can be seen as the
		// row turning Modified.
		t.AcceptChanges();
		return t;
	}

	[Fact]
	public void DataTable_FillsTheGrid_EditsFlowBack_AndChangesRefreshIt()
	{
		C1FlexGrid g = OnForm();
		DataTable t = People();
		int refreshes = 0;
		g.AfterDataRefresh += delegate { refreshes++; };
		g.DataSource = t;
		Assert.Same(t, g.DataSource);
		Assert.Equal(1, refreshes);
		// Four rows is the header plus three people; three columns is the fixed column plus Name
		// and Age.
		Assert.Equal(4, g.Rows.Count);
		Assert.Equal(3, g.Cols.Count);
		Assert.Equal("Name", g[0, 1]);
		Assert.Equal("Age", g.Cols[2].Name);
		Assert.Equal(typeof(int), g.Cols[2].DataType);
		Assert.True(g.Cols[1].Width > 0);
		Assert.Equal("Bob", g[2, 1]);
		Assert.Equal(25, g[2, 2]);

		// the grid writes into the table, converting to the column's type
		Assert.True(g.SetData(2, 2, "26"));
		Assert.Equal(26, t.Rows[1]["Age"]);
		Assert.Equal(DataRowState.Modified, t.Rows[1].RowState);
		// A null written through the grid is stored as DBNull.Value in the table and reads back
		// from the grid as null.
		g[3, 1] = null;
		Assert.Equal(DBNull.Value, t.Rows[2]["Name"]);
		Assert.Null(g[3, 1]);

		// the table's changes show in the grid
		t.Rows[0]["Name"] = "Amy";
		Assert.Equal("Amy", g[1, 1]);
		int before = refreshes;
		t.Rows.Add("Dan", 60);
		Assert.Equal(5, g.Rows.Count);
		Assert.Equal("Dan", g[4, 1]);
		Assert.True(refreshes > before);
		g.FindForm().Dispose();
	}

	[Fact]
	public void DataView_ShowsItsRowsInItsOrder_AndAHeaderClickSortsIt()
	{
		OutlineTests.KeyGrid g = OnForm();
		DataView v = new DataView(People());
		// The filter keeps Ann (31) and Cid (47), and the descending sort puts Cid first; the grid
		// takes the view's sort as its sort glyph on the Age column.
		v.RowFilter = "Age > 26";
		v.Sort = "Age DESC";
		g.DataSource = v;
		Assert.Equal(3, g.Rows.Count);
		Assert.Equal("Cid", g[1, 1]);
		Assert.Equal("Ann", g[2, 1]);
		Assert.Same(g.Cols[2], g._grid._mouseSortCol);
		Assert.Equal(SortFlags.Descending, g.Cols[2].Sort);

		// a click on a header sorts the view, a second one the other way
		g.ClickAt(0, 1);
		// The first click sorts Name ascending, which puts Ann before Cid; the second click
		// reverses it and writes DESC into the view's Sort.
		Assert.Equal("Ann", g[1, 1]);
		Assert.Same(g.Cols[1], g._grid._mouseSortCol);
		g.ClickAt(0, 1);
		Assert.Equal("Cid", g[1, 1]);
		Assert.Equal(SortFlags.Descending, g.Cols[1].Sort);
		Assert.Contains("DESC", v.Sort);

		// with several keys the glyph goes on the clicked column
		g.AllowSorting = AllowSortingEnum.MultiColumn;
		// In MultiColumn mode the click adds Age as a second key, so the view's Sort holds two
		// comma-separated parts.
		g.ClickAt(0, 2);
		Assert.Same(g.Cols[2], g._grid._mouseSortCol);
		Assert.Equal(2, v.Sort.Split(',').Length);

		// an edit that takes the last row out of the filter takes it out of the grid
		g[2, 2] = 20;
		// Setting Ann's age to 20 fails the Age > 26 filter, so only the header and Cid remain.
		Assert.Equal(2, g.Rows.Count);
		Assert.Equal("Cid", g[1, 1]);
		g.FindForm().Dispose();
	}

	public class Pet { public string Name { get; set; } }

	[Fact]
	public void Sort_ReordersABoundTable_AndAListThatCannotSortStaysAsItIs()
	{
		OutlineTests.KeyGrid g = OnForm();
		g.DataSource = People();
		// Ascending on Age gives Bob 25, Ann 31, Cid 47.
		g.Sort(SortFlags.Ascending, 2);
		Assert.Equal("Bob Ann Cid", g[1, 1] + " " + g[2, 1] + " " + g[3, 1]);
		g.Sort(SortFlags.Descending, 1);
		Assert.Equal("Cid Bob Ann", g[1, 1] + " " + g[2, 1] + " " + g[3, 1]);

		// List<T> does not implement IBindingList and so cannot sort; the header click and the
		// Sort call must leave Rex first.
		g.DataSource = new System.Collections.Generic.List<Pet> { new Pet { Name = "Rex" }, new Pet { Name = "Ace" } };
		g.ClickAt(0, 1);
		g.Sort(SortFlags.Ascending, 1);
		Assert.Equal("Rex", g[1, 1]);
		g.FindForm().Dispose();
	}

	[Fact]
	public void SetDataBinding_ToADataSetMember_AndDataMember()
	{
		C1FlexGrid g = OnForm();
		DataSet ds = new DataSet();
		ds.Tables.Add(People());
		DataTable pets = ds.Tables.Add("Pets");
		pets.Columns.Add("Pet");
		pets.Rows.Add("Cat");
		// The People member gives the header plus three rows; switching DataMember to Pets gives
		// the header plus one row and one data column.
		g.SetDataBinding(ds, "People");
		Assert.Equal(4, g.Rows.Count);
		Assert.Equal("Ann", g[1, 1]);
		g.DataMember = "Pets";
		Assert.Equal(2, g.Rows.Count);
		Assert.Equal(2, g.Cols.Count);
		Assert.Equal("Cat", g[1, 1]);
		g.FindForm().Dispose();
	}

	[Fact]
	public void AnotherGridOrModel_SharesTheData()
	{
		C1FlexGrid a = OnForm(), b = OnForm(), c = OnForm();
		a[1, 1] = "shared";
		// With a grid as its source, b shows a's cells and raises CellChanged exactly once for a's
		// edit.
		b.DataSource = a;
		Assert.Equal("shared", b[1, 1]);
		int changed = 0;
		b.CellChanged += delegate { changed++; };
		a[2, 2] = "from a";
		Assert.Equal("from a", b[2, 2]);
		Assert.Equal(1, changed);

		// Binding to a's model makes writes through c land in a.
		c.SetDataBinding(a._grid, null);
		c[3, 3] = "from c";
		Assert.Equal("from c", a[3, 3]);
		foreach (C1FlexGrid g in new[] { a, b, c })
			g.FindForm().Dispose();
	}

	[Fact]
	public void Unbinding_StopsFollowingTheTable()
	{
		C1FlexGrid g = OnForm();
		DataTable t = People();
		g.DataSource = t;
		g.DataSource = null;
		int refreshes = 0;
		g.AfterDataRefresh += delegate { refreshes++; };
		// After unbinding, rows added to the table must raise no AfterDataRefresh on the grid.
		t.Rows.Add("Eve", 20);
		Assert.Equal(0, refreshes);
		Assert.Null(g.DataSource);
		g.FindForm().Dispose();
	}

	[Fact]
	public void ValueTheTableRefuses_IsNotStored_AndReportsAGridError()
	{
		C1FlexGrid g = OnForm();
		DataTable t = People();
		// With nulls refused by the Age column, SetData returns false, GridError fires and 31
		// stays in both the table and the grid.
		t.Columns["Age"].AllowDBNull = false;
		g.DataSource = t;
		bool error = false;
		g.GridError += delegate(object s, GridErrorEventArgs e) { error = true; };
		Assert.False(g.SetData(1, 2, null));
		Assert.True(error);
		Assert.Equal(31, t.Rows[0]["Age"]);
		Assert.Equal(31, g[1, 2]);
		g.FindForm().Dispose();
	}

	[Fact]
	public void BoolColumn_ShowsTheTablesValuesAsCheckBoxes()
	{
		C1FlexGrid g = OnForm();
		DataTable t = new DataTable();
		t.Columns.Add("Done", typeof(bool));
		t.Rows.Add(true);
		t.Rows.Add(false);
		g.DataSource = t;
		Assert.Equal(CheckEnum.Checked, g.GetCellCheck(1, 1));
		Assert.Equal(CheckEnum.Unchecked, g.GetCellCheck(2, 1));
		g.FindForm().Dispose();
	}

	[Fact]
	public void NotAList_IsRefused()
	{
		C1FlexGrid g = OnForm();
		// An int is not a list, so the assignment throws ArgumentException and DataSource stays
		// null.
		Assert.Throws<ArgumentException>(delegate { g.DataSource = 5; });
		Assert.Null(g.DataSource);
		g.FindForm().Dispose();
	}
}
