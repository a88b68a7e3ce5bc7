/*
 * Drives the chart's design-time features as a user would. A chart is created through a
 * DesignSurface host so that it is sited and has a designer, then verbs are invoked by caption
 * prefix. Verbs open modal dialogs that block the calling test, so each test first schedules its
 * dialog actions with WhenShown and only then invokes the verb. Private dialog controls are read
 * by field name through reflection with F. Property-grid items are found by label path, and
 * category rows are flattened away along that path.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using C1.Win.C1Chart;
using Xunit;

/// <summary>Design-time jobs: a chart on Mono's design surface, its verbs, the wizard and the type editors.</summary>
public class DesignerTests
{
	#region helpers
	/// <summary>A chart made by a design surface's host, and its designer.</summary>
	static C1Chart OnSurface(out IDesigner designer)
	{
		// Loading a UserControl root gives the host a root component, so CreateComponent can site
		// the chart and GetDesigner returns its designer.
		DesignSurface ds = new DesignSurface();
		ds.BeginLoad(typeof(UserControl));
		IDesignerHost host = (IDesignerHost)ds.GetService(typeof(IDesignerHost));
		C1Chart chart = (C1Chart)host.CreateComponent(typeof(C1Chart), "chart1");
		designer = host.GetDesigner(chart);
		// One three-point series gives the verbs and the wizard data to show, save and change.
		ChartDataSeries s = chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
		s.X.CopyDataIn(new double[] { 1, 2, 3 });
		s.Y.CopyDataIn(new double[] { 2, 5, 3 });
		return chart;
	}

	static void Verb(IDesigner d, string text)
	{
		// The first verb whose caption starts with the prefix is invoked. If no verb matches, an
		// ArgumentException carrying the prefix is thrown, so a renamed verb fails the test by
		// name.
		foreach (DesignerVerb v in d.Verbs)
			if (v.Text.StartsWith(text)) { v.Invoke(); return; }
		throw new ArgumentException(text);
	}

	static T F<T>(object o, string name)
	{
		// Looks up a non-public instance field on the runtime type of o and casts its value to T.
		// A wrong name makes GetField return null, and the call then fails.
		return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
	}

	static void Raise(Control c, string method)
	{
		// Calls the control's non-public method that takes a single EventArgs, passing
		// EventArgs.Empty.
		c.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance, null, new Type[] { typeof(EventArgs) }, null).Invoke(c, new object[] { EventArgs.Empty });
	}

	/// <summary>Acts on the first open form that matches, once it shows (for modal dialogs).</summary>
	static void WhenShown(Predicate<Form> match, Action<Form> act)
	{
		// This is a Windows Forms timer, so it ticks on the UI thread. A modal dialog's message
		// loop keeps those ticks coming while Verb is blocked.
		Timer t = new Timer();
		t.Interval = 50;
		t.Tick += delegate
		{
			// OpenForms is copied before the loop because act may close a form, which would
			// otherwise change the collection during enumeration.
			foreach (Form f in new ArrayList(Application.OpenForms))
				if (f.Visible && match(f)) { t.Stop(); t.Dispose(); act(f); return; }
		};
		t.Start();
	}

	internal static Control Find(Control c, Predicate<Control> match)
	{
		// Searches depth-first and in pre-order, so a matching control is returned before its own
		// children. If nothing matches, the result is null.
		foreach (Control k in c.Controls)
		{
			if (match(k)) return k;
			Control r = Find(k, match);
			if (r != null) return r;
		}
		return null;
	}

	/// <summary>The grid item of a property (by label path) in a property grid showing o.</summary>
	static GridItem Item(PropertyGrid pg, params string[] path)
	{
		GridItem g = pg.SelectedGridItem;
		while (g.Parent != null) g = g.Parent;
		foreach (string label in path)
		{
			GridItem next = null;
			foreach (GridItem c in All(g)) if (c.Label == label) { next = c; break; }
			// A label missing at any step throws an ArgumentException naming that label.
			if (next == null) throw new ArgumentException(label);
			g = next;
		}
		return g;
	}

	static ArrayList All(GridItem g)
	{
		ArrayList r = new ArrayList();
		foreach (GridItem c in g.GridItems)
		{
			// Category rows are replaced by their children, recursively, so a path never names a
			// category. For example, Item(pgSer, "Label") finds the Label row inside whatever
			// category holds it.
			if (c.GridItemType == GridItemType.Category) r.AddRange(All(c));
			else r.Add(c);
		}
		return r;
	}

	/// <summary>Runs the property's editor as the grid's "..." or drop-down button does.</summary>
	static void RunEditor(PropertyGrid pg, GridItem item)
	{
		object view = Find(pg, c => c is System.Windows.Forms.Design.IWindowsFormsEditorService);
		// GridItem exposes no public way to open an editor, so EditValue is found by reflection
		// and given the grid's editor service as its provider.
		item.GetType().GetMethod("EditValue", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).Invoke(item, new object[] { view });
	}

	/// <summary>Whether a button draws its caption: dark pixels inside its edge.</summary>
	static bool ShowsCaption(Button b)
	{
		using (Bitmap bm = new Bitmap(b.Width, b.Height))
		{
			b.DrawToBitmap(bm, new Rectangle(Point.Empty, b.Size));
			// A 3-pixel border is skipped so the button's frame is not counted. Any pixel darker
			// than 0.3 brightness counts as caption. A button 6 pixels wide or narrower always
			// gives false.
			for (int x = 3; x < b.Width - 3; x++)
				for (int y = 3; y < b.Height - 3; y++)
					if (bm.GetPixel(x, y).GetBrightness() < 0.3f) return true;
		}
		return false;
	}

	static PropertyGrid Grid(Form host, object selected)
	{
		PropertyGrid pg = new PropertyGrid();
		pg.Dock = DockStyle.Fill;
		host.Controls.Add(pg);
		// The host is shown before the object is selected, and DoEvents then processes pending
		// messages before the grid is returned.
		host.Show();
		pg.SelectedObject = selected;
		Application.DoEvents();
		return pg;
	}
	#endregion

	[Fact]
	public void ChartOnASurfaceHasTheChartDesignerAndItsVerbs()
	{
		IDesigner d;
		OnSurface(out d);
		Assert.Equal("ChartDesigner", d.GetType().Name);
		Assert.Equal(5, d.Verbs.Count);
	}

	[Fact]
	public void AboutVerbShowsTheUnlicensedState()
	{
		IDesigner d;
		OnSurface(out d);
		string text = null, caption = null;
		// The callback is registered before Verb because the About dialog is modal. Closing it
		// inside the callback is what lets Verb return.
		WhenShown(f => f.Text.StartsWith("About"), f => { caption = f.Text; text = F<string>(f, "msgbox_text"); f.Close(); });
		Verb(d, "About");
		Assert.StartsWith("About ", caption);
		Assert.Contains("Unlicensed copy of", text);
	}

	[Fact]
	public void SaveAndLoadVerbsWriteAndReadAChartFile()
	{
		IDesigner d;
		C1Chart chart = OnSurface(out d);
		chart.Header.Text = "saved";
		// A GUID in the name keeps runs from sharing a file, and the finally block removes it.
		string file = Path.Combine(Path.GetTempPath(), "verb-" + Guid.NewGuid() + ".chart2dxml");
		try
		{
			WhenShown(f => f.Text.StartsWith("Save chart"), f => FileDialogChoose(f, file));
			Verb(d, "Save Chart");
			Assert.True(File.Exists(file));
			chart.Header.Text = "changed";
			bool changed = false;
			((IComponentChangeService)chart.Site.GetService(typeof(IComponentChangeService))).ComponentChanged += delegate { changed = true; };
			WhenShown(f => f.Text.StartsWith("Load chart"), f => FileDialogChoose(f, file));
			Verb(d, "Load Chart");
			Assert.Equal("saved", chart.Header.Text);
			Assert.True(changed);
		}
		finally { File.Delete(file); }
	}

	/// <summary>Types the path into a file dialog's name box and presses its Open/Save button.</summary>
	static void FileDialogChoose(Form f, string path)
	{
		// The file name box is recognised as an unnamed ComboBox in DropDown style. The confirm
		// button is recognised by a caption containing Open or Save.
		Control box = Find(f, c => c is ComboBox && c.Name.Length == 0 && ((ComboBox)c).DropDownStyle == ComboBoxStyle.DropDown);
		box.Text = path;
		Button ok = (Button)Find(f, c => c is Button && (c.Text.Contains("Open") || c.Text.Contains("Save")));
		ok.PerformClick();
	}

	/// <summary>The wizard through its pages, as a user: Bar from the gallery, a series added and another removed, a title and the legend.</summary>
	[Fact]
	public void WizardFinishAppliesEveryPage()
	{
		IDesigner d;
		C1Chart chart = OnSurface(out d);
		ChartDataSeries first = chart.ChartGroups[0].ChartData.SeriesList[0];
		int pages = 0;
		WhenShown(f => f.Text == "Chart Wizard", w =>
		{
			ListView types = F<ListView>(w, "lvTypes"), subs = F<ListView>(w, "lvSubtypes");
			types.Items[2].Selected = true;           // Bar
			Assert.Equal(8, subs.Items.Count);
			// Each sub-type's bounds are compared with the previous one's, so overlapping icons
			// fail.
			for (int i = 1; i < subs.Items.Count; i++) Assert.False(subs.Items[i - 1].Bounds.IntersectsWith(subs.Items[i].Bounds)); // each sub-type apart
			subs.Items[2].Selected = true;            // stacked bars
			F<Button>(w, "btnNext").PerformClick();
			pages++;
			Assert.Equal(Chart2DTypeEnum.Bar, chart.ChartGroups[0].ChartType);
			ListBox series = F<ListBox>(w, "lbSer");
			Assert.True(ShowsCaption(F<Button>(w, "btnAddSer")) && ShowsCaption(F<Button>(w, "btnRemSer")));
			Assert.Single(series.Items);
			F<Button>(w, "btnAddSer").PerformClick();
			Assert.Equal(2, series.Items.Count);
			series.SelectedIndex = 0;
			F<Button>(w, "btnRemSer").PerformClick();
			Assert.Single(series.Items);
			PropertyGrid pgSer = F<PropertyGrid>(w, "pgSer");
			series.SelectedIndex = 0;
			GridItem label = Item(pgSer, "Label");
			object[] args = { "rain", null };
			// Selects the SetValue overload taking (object, out string). args[1] receives any
			// error text that overload reports.
			label.GetType().GetMethod("SetValue", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance, null, new Type[] { typeof(object), typeof(string).MakeByRefType() }, null).Invoke(label, args);
			Assert.Equal("rain", series.Items[0]);
			F<Button>(w, "btnNext").PerformClick();
			pages++;
			TreeView elements = F<TreeView>(w, "tvElements");
			elements.SelectedNode = elements.Nodes[0];
			F<TextBox>(w, "tbText").Text = "Rainfall";
			elements.SelectedNode = elements.Nodes[2];
			F<CheckBox>(w, "cbVisible").Checked = true;
			F<ComboBox>(w, "cbCompass").SelectedIndex = (int)CompassEnum.South;
			Assert.NotNull(F<PictureBox>(w, "pbPreview").Image);
			F<Button>(w, "btnApply").PerformClick(); // Finish
		});
		Verb(d, "Chart Wizard");
		// Two pages counted proves the callback reached Finish before Verb returned.
		Assert.Equal(2, pages);
		Assert.True(chart.Repaint);
		ChartGroup g = chart.ChartGroups[0];
		Assert.Equal(Chart2DTypeEnum.Bar, g.ChartType);
		Assert.True(g.Stacked);
		Assert.Single(g.ChartData.SeriesList);
		Assert.NotSame(first, g.ChartData.SeriesList[0]);
		Assert.Equal("rain", g.ChartData.SeriesList[0].Label);
		Assert.Equal("Rainfall", chart.Header.Text);
		Assert.True(chart.Legend.Visible);
		Assert.Equal(CompassEnum.South, chart.Legend.Compass);
	}

	/// <summary>Cancel after changes on every page leaves the chart as it was.</summary>
	[Fact]
	public void WizardCancelLeavesTheChartAsItWas()
	{
		IDesigner d;
		C1Chart chart = OnSurface(out d);
		// The chart is serialised before the wizard runs, and the same serialisation is compared
		// after Cancel.
		string before = chart.SaveChartToString();
		WhenShown(f => f.Text == "Chart Wizard", w =>
		{
			F<ListView>(w, "lvTypes").Items[4].Selected = true; // Pie
			F<ListView>(w, "lvSubtypes").Items[0].Selected = true;
			F<Button>(w, "btnNext").PerformClick();
			F<Button>(w, "btnAddSer").PerformClick();
			F<Button>(w, "btnNext").PerformClick();
			F<TextBox>(w, "tbText").Text = "never";
			F<Button>(w, "btnCancel").PerformClick();
		});
		Verb(d, "Chart Wizard");
		Assert.Equal(before, chart.SaveChartToString());
		Assert.True(chart.Repaint);
	}

	/// <summary>The property pages: Apply keeps a change; OK closes.</summary>
	[Fact]
	public void ChartPropertiesApplyAChangedTitle()
	{
		IDesigner d;
		C1Chart chart = OnSurface(out d);
		WhenShown(f => f.Text == "Chart Properties", w =>
		{
			TabControl tabs = F<TabControl>(w, "tabControl1");
			tabs.SelectedTab = F<TabPage>(w, "tpView");
			// Node 1 of the element tree is the one whose text ends up in Footer.Text, as the
			// final assertion checks.
			F<TreeView>(w, "tvElements").SelectedNode = F<TreeView>(w, "tvElements").Nodes[1];
			F<TextBox>(w, "tbText").Text = "Footnote";
			Assert.True(F<Button>(w, "btnApply").Enabled);
			F<Button>(w, "btnApply").PerformClick();
			F<Button>(w, "btnNext").PerformClick(); // OK
		});
		Verb(d, "Chart Properties");
		Assert.Equal("Footnote", chart.Footer.Text);
	}
}
