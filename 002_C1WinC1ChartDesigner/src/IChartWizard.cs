/*
 * Declares the operations a chart wizard uses to apply or test a WizardProps style, edit series
 * and titles, draw a preview image and save state.
 */
namespace C1.Win.C1Chart.Designer
{
	///<summary>Beta.Internal use only: Interface allowing wizard parts accessing the chart control.</summary>
	public interface IChartWizard
	{
		void Apply(WizardProps wp);
		bool Test(WizardProps wp);
		ChartType GetChartType();
		void SetDataObject(object pg);
		string[] SetupSeries();
		void AddSeries();
		void RemoveSeries(int index);
		void SetSeriesObject(object pg, int index);
		void DrawImage(object stream, int w, int h);
		void UpdateTitle(string header, string text, bool visible, int compass);
		/// <summary>
		/// Returns, through out parameters, the same text, visibility and compass values that
		/// UpdateTitle takes for a header.
		/// </summary>
		void GetTitleParameters(string header, object pg, out string text, out bool visibility, out int compass);
		void SaveState();
	}
}
