using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1Chart;
using Xunit;

/// <summary>The type editors, each run from a property grid on a chart's object, as its button does.</summary>
public class EditorTests
{
	#region helpers
	static C1Chart Chart()
	{
		C1Chart c = new C1Chart();
		ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
		s.Label = "first";
		s.X.CopyDataIn(new double[] { 1, 2, 3 });
		s.Y.CopyDataIn(new double[] { 4, c.ChartGroups[0].ChartData.Hole, 6 });
		return c;
	}

	static Control Find(Control c, Predicate<Control> match) { return DesignerTests.Find(c, match); }

	static Button ButtonOf(Control f, string text) { return (Button)Find(f, c => c is Button && c.Text == text); }

	/// <summary>
	/// Acts on the first other form that shows. The check is posted to the host from another
	/// thread: the grid's drop-down loop dispatches posted calls but runs no timers.
	/// </summary>
	static void WhenShown(Form host, Action<Form> act)
	{
		bool done = false;
		System.Threading.Thread t = new System.Threading.Thread(() =>
		{
			while (!done)
			{
				System.Threading.Thread.Sleep(50);
				try
				{
					host.BeginInvoke((MethodInvoker)delegate
					{
						if (done) return;
						foreach (Form f in new ArrayList(Application.OpenForms))
							if (f != host && f.Visible) { done = true; act(f); return; }
					});
				}
				catch (InvalidOperationException) { return; } // the host closed first
			}
		});
		t.IsBackground = true;
		t.Start();
	}

	/// <summary>Shows o in a property grid on a form and runs the editor of the property at path as its button does; act works the editor's window.</summary>
	static void Edit(object o, string[] path, Action<Form> act)
	{
		using (Form host = new Form())
		{
			PropertyGrid pg = new PropertyGrid();
			pg.Dock = DockStyle.Fill;
			host.Controls.Add(pg);
			host.Show();
			pg.SelectedObject = o;
			Application.DoEvents();
			GridItem g = pg.SelectedGridItem;
			while (g.Parent != null) g = g.Parent;
			foreach (string label in path)
			{
				GridItem next = null;
				foreach (GridItem c in Items(g)) if (c.Label == label) next = c;
				Assert.True(next != null, label);
				g = next;
			}
			object view = Find(pg, c => c is System.Windows.Forms.Design.IWindowsFormsEditorService);
			WhenShown(host, act);
			g.GetType().GetMethod("EditValue", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).Invoke(g, new object[] { view });
		}
	}

	static ArrayList Items(GridItem g)
	{
		ArrayList r = new ArrayList();
		foreach (GridItem c in g.GridItems)
			if (c.GridItemType == GridItemType.Category) r.AddRange(Items(c)); else r.Add(c);
		return r;
	}

	static void Pick(Form dropDown, object item)
	{
		ListBox lb = (ListBox)Find(dropDown, c => c is ListBox);
		lb.SelectedItem = item;
		typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(lb, new object[] { EventArgs.Empty });
	}
	#endregion

	/// <summary>The compass of a vertical axis offers its two sides only.</summary>
	[Fact]
	public void AxisCompassFromItsSides()
	{
		C1Chart c = Chart();
		string[] offered = null;
		Edit(c.ChartArea.AxisY, new[] { "Compass" }, f =>
		{
			ListBox lb = (ListBox)Find(f, k => k is ListBox);
			offered = new string[lb.Items.Count];
			lb.Items.CopyTo(offered, 0);
			Pick(f, "East");
		});
		Assert.Equal(new[] { "East", "West" }, offered);
		Assert.Equal(CompassEnum.East, c.ChartArea.AxisY.Compass);
	}

	/// <summary>A data array's type from the list; its values read back in that type.</summary>
	[Fact]
	public void DataTypeFromTheList()
	{
		C1Chart c = Chart();
		ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList[0];
		Edit(s.X, new[] { "DataType" }, f => Pick(f, typeof(long)));
		Assert.Equal(typeof(long), s.X.DataType);
		Assert.Equal(new long[] { 1, 2, 3 }, (long[])s.X.CopyDataOut());
	}

	/// <summary>The series' data as a table by chart type: the hole shows empty and stays a hole; an edit comes back.</summary>
	[Fact]
	public void SeriesDataTableKeepsHolesAndTakesEdits()
	{
		C1Chart c = Chart();
		c.ChartGroups[0].ChartType = Chart2DTypeEnum.HiLo;
		ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList[0];
		string[] columns = null;
		object holeCell = 0;
		Edit(s, new[] { "SeriesData" }, f =>
		{
			DataGridView grid = (DataGridView)Find(f, k => k is DataGridView);
			columns = new string[grid.Columns.Count];
			for (int i = 0; i < columns.Length; i++) columns[i] = grid.Columns[i].HeaderText;
			holeCell = grid.Rows[1].Cells[1].Value;
			grid.Rows[2].Cells[1].Value = "7.5";
			grid.Rows[0].Cells[2].Value = "1";
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Equal(new[] { "X", "Y(High)", "Y1(Low)" }, columns);
		Assert.Null(holeCell);
		double[] y = (double[])s.Y.CopyDataOut(typeof(double));
		Assert.Equal(4, y[0]);
		Assert.True(s.IsHole(y[1]));
		Assert.Equal(7.5, y[2]);
		double[] y1 = (double[])s.Y1.CopyDataOut(typeof(double));
		Assert.Equal(1, y1[0]);
		Assert.True(s.IsHole(y1[1]) && s.IsHole(y1[2]));
	}

	/// <summary>One array of a series: a single column, written back on OK; Cancel keeps the data.</summary>
	[Fact]
	public void OneArrayAsAColumn()
	{
		C1Chart c = Chart();
		ChartDataSeries s = c.ChartGroups[0].ChartData.SeriesList[0];
		int cols = 0;
		Edit(s, new[] { "X" }, f =>
		{
			DataGridView grid = (DataGridView)Find(f, k => k is DataGridView);
			cols = grid.Columns.Count;
			grid.Rows[0].Cells[0].Value = "10";
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Equal(1, cols);
		Assert.Equal(new double[] { 10, 2, 3 }, (double[])s.X.CopyDataOut(typeof(double)));
		Edit(s, new[] { "X" }, f =>
		{
			((DataGridView)Find(f, k => k is DataGridView)).Rows[0].Cells[0].Value = "99";
			ButtonOf(f, "Cancel").PerformClick();
		});
		Assert.Equal(10.0, s.X[0]);
	}

	/// <summary>Series: one added and moved up; the new one is set up as the collection's own.</summary>
	[Fact]
	public void SeriesCollectionAddAndMoveUp()
	{
		C1Chart c = Chart();
		ChartDataSeriesCollection list = c.ChartGroups[0].ChartData.SeriesList;
		Edit(c.ChartGroups[0].ChartData, new[] { "SeriesList" }, f =>
		{
			ButtonOf(f, "Add").PerformClick();
			ButtonOf(f, "Up").PerformClick(); // the new one, selected, goes first
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Equal(2, list.Count);
		Assert.Equal("first", list[1].Label);
		Assert.StartsWith("series ", list[0].Label);
	}

	[Fact]
	public void LabelsAndValueLabelsAdded()
	{
		C1Chart c = Chart();
		Edit(c.ChartLabels, new[] { "LabelsCollection" }, f =>
		{
			ButtonOf(f, "Add").PerformClick();
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Single(c.ChartLabels.LabelsCollection);
		Assert.NotNull(c.ChartLabels[0].Style);
		Edit(c.ChartArea.AxisX, new[] { "ValueLabels" }, f =>
		{
			ButtonOf(f, "Add").PerformClick();
			ButtonOf(f, "Add").PerformClick();
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Equal(2, c.ChartArea.AxisX.ValueLabels.Count);
		c.ChartArea.AxisX.ValueLabels[1].Text = "Feb";
		Assert.Same(c.ChartArea.AxisX.ValueLabels[1], c.ChartArea.AxisX.ValueLabels["Feb"]);
	}

	/// <summary>The groups can be neither added nor removed; Down moves the shown group later in drawing order.</summary>
	[Fact]
	public void GroupsReorderedByDown()
	{
		C1Chart c = Chart();
		ChartGroup g0 = c.ChartGroups[0];
		Edit(c.ChartGroups, new[] { "ChartGroupsCollection" }, f =>
		{
			((Button)Find(f, k => k.Name == "Down")).PerformClick();
			ButtonOf(f, "OK").PerformClick();
		});
		Assert.Same(g0, c.ChartGroups[1]);
		Assert.Equal(2, c.ChartGroups.Count);
	}

	/// <summary>The area's margins typed as text in the grid.</summary>
	[Fact]
	public void MarginsFromText()
	{
		C1Chart c = Chart();
		Margin m = (Margin)TypeDescriptor.GetConverter(typeof(Margin)).ConvertFromInvariantString("Top=5, Left=6, Bottom=7, Right=8");
		c.ChartArea.Margins = m;
		Assert.Equal(6, c.ChartArea.Margins.Left);
		Assert.Equal(8, c.ChartArea.Margins.Right);
	}
}
