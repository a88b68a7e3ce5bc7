/*
 * Gives C1Chart design-time verbs for an about box, the wizard, loading, saving and the property
 * pages. The wizard and property-page runs follow the same pattern: turn repaint off, take a
 * ChartWizard snapshot, run the form, restore the snapshot on a non-OK result, then turn repaint
 * back on. Each of those two runs reports OK if the wizard saved state at any point. Handlers that
 * change the chart raise ComponentChanged so the designer records the edit; saving to a file
 * leaves the chart as it is and raises nothing.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace C1.Win.C1Chart.Designer
{
	/// <summary>
	/// Design-time support for C1Chart
	/// </summary>
	internal class ChartDesigner : ControlDesigner
	{
		/// <summary>
		/// Each verb handler returns silently if the designed control is not a C1Chart.
		/// </summary>
		private void doWizard(object sender, EventArgs e)
		{
			C1Chart chart = null;
			if (this.Control is C1Chart)
			{
				chart = (C1Chart)this.Control;
			}
			else return;
			if (ChartDesigner.RunWizard(chart) == DialogResult.OK)
			{
				// Passing nulls reports a general change without naming a member or old and new
				// values.
				this.RaiseComponentChanged(null, null, null);
			}
		}
		private void doPropPages(object sender, EventArgs e)
		{
			C1Chart chart = null;
			if (this.Control is C1Chart)
			{
				chart = (C1Chart)this.Control;
			}
			else return;
			if (ChartDesigner.RunPropPages(chart) == DialogResult.OK)
			{
				this.RaiseComponentChanged(null, null, null);
			}
		}
		private void doLoad(object sender, EventArgs e)
		{
			C1Chart chart = null;
			if (this.Control is C1Chart)
			{
				chart = (C1Chart)this.Control;
			}
			else return;

			OpenFileDialog openFileDialog1 = new OpenFileDialog();
			openFileDialog1.Filter = "Chart xml files(*.chart2dxml)|*.chart2dxml|All files (*.*)|*.*";
			openFileDialog1.FilterIndex = 1 ;
			openFileDialog1.RestoreDirectory = true ;

			openFileDialog1.Title = "Load chart description from file";
			if(openFileDialog1.ShowDialog() == DialogResult.OK)
			{
				// The file replaces the chart's description, so the change is raised only after a
				// file is chosen and loaded.
				chart.LoadChartFromFile(openFileDialog1.FileName);
				this.RaiseComponentChanged(null, null, null);
			}
		}
		private void doSave(object sender, EventArgs e)
		{
			C1Chart chart = null;
			if (this.Control is C1Chart)
			{
				chart = (C1Chart)this.Control;
			}
			else return;
			
			SaveFileDialog sp = new SaveFileDialog();
			sp.Filter = "Chart xml files(*.chart2dxml)|*.chart2dxml|All files (*.*)|*.*";
			sp.FilterIndex = 1 ;
			sp.RestoreDirectory = true;
			
			sp.Title = "Save chart description to file";
			if(sp.ShowDialog() == DialogResult.OK)
			{
				chart.SaveChartToFile(sp.FileName);
			}
		}
		private void doAbout(object sender, EventArgs e)
		{
			C1.Win.ProviderInfo.ShowAboutBox(this);
		}
		/// <summary>
		/// Run the chart wizard
		/// </summary>
		/// <param name="chart">chart</param>
		/// <returns>result of the wizard</returns>
		public static DialogResult RunWizard(C1Chart chart)
		{
			// Repaint is switched off before the snapshot and back on afterwards, whatever the
			// form returns.
			ChartWizardForm form = new ChartWizardForm();
			chart.Repaint = false;
			ChartWizard wiz = new ChartWizard(chart);
			DialogResult ret = form.RunWizard(wiz);
			if (ret != DialogResult.OK)
			{
				// A non-OK result reloads the last saved snapshot: the one from construction, or a
				// later SaveState.
				wiz.RestoreState();
			}
			chart.Repaint = true;
			// Changed is true only if SaveState ran after construction. State saved that way
			// survives a cancel, because RestoreState reloads it, so the caller is told OK.
			if (wiz.Changed)
			{				
				ret = DialogResult.OK;
			}
			return ret;
		}
		/// <summary>
		/// Run the chart property pages
		/// </summary>
		/// <param name="chart">chart</param>
		/// <returns>result of the property pages</returns>
		public static DialogResult RunPropPages(C1Chart chart)
		{
			ChartWizardForm form = new ChartWizardForm();
			chart.Repaint = false;
			ChartWizard wiz = new ChartWizard(chart);
			DialogResult ret = form.RunPropPages(wiz);
			if (ret != DialogResult.OK)
			{
				wiz.RestoreState();
			}
			chart.Repaint = true;
			if (wiz.Changed)
			{				
				ret = DialogResult.OK;
			}
			return ret;
		}
		/// <summary>
		/// Initializes the a component for design
		/// </summary>
		/// <param name="component"></param>
		public override void Initialize(System.ComponentModel.IComponent component)
		{
			base.Initialize (component);  
			// The verbs appear in the order they are added here.
			Verbs.Add( new DesignerVerb("About Chart ... ", new EventHandler(doAbout)));
			Verbs.Add( new DesignerVerb("Chart Wizard... ", new EventHandler(doWizard)));
			Verbs.Add( new DesignerVerb("Load Chart... ", new EventHandler(doLoad)));
			Verbs.Add( new DesignerVerb("Save Chart... ", new EventHandler(doSave)));
			Verbs.Add( new DesignerVerb("Chart Properties... ", new EventHandler(doPropPages)));
		}
	}
}
