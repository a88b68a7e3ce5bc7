/*
 * Hosts the grid on a DesignSurface, finds the About verb its designer offers, runs it and closes
 * the modal box it opens, checking the box's caption and the grid's unlicensed support text.
 */
using System;
using System.ComponentModel.Design;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Design;
using Xunit;

// the grid on a design surface: its designer's About verb
public class DesignerTests
{
	[Fact]
	public void AboutVerb_ShowsTheAboutBoxWithTheUnlicensedState()
	{
		DesignSurface surface = new DesignSurface(typeof(Form));
		IDesignerHost host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
		C1FlexGrid grid = (C1FlexGrid)host.CreateComponent(typeof(C1FlexGrid));
		GridDesigner designer = Assert.IsType<GridDesigner>(host.GetDesigner(grid));
		DesignerVerb about = null;
		foreach (DesignerVerb v in designer.Verbs)
			if (v.Text.StartsWith("About "))
				about = v;
		Assert.NotNull(about);
		Assert.Equal("About C1FlexGrid...", about.Text);

		// close the box as soon as it shows, noting its caption
		string caption = null;
		// A Forms timer ticks on the UI thread; the modal box's message loop dispatches its ticks
		// while Invoke blocks, so a tick can close the box and let Invoke return.
		Timer t = new Timer();
		t.Interval = 100;
		t.Tick += delegate
		{
			foreach (Form f in Application.OpenForms)
				if (f.Modal || f.GetType().Name.Contains("MessageBox"))
				{
					caption = f.Text;
					f.Close();
					return;
				}
		};
		t.Start();
		about.Invoke();
		t.Stop();
		Assert.Equal("About C1FlexGrid", caption);
		Assert.Equal("Unlicensed copy of C1FlexGrid", grid.SupportInfo);
		surface.Dispose();
	}
}
