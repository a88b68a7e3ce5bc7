/*
 * Implements IChartWizard over a C1Chart, always working on its first chart group. A snapshot
 * string taken with SaveChartToString lets RestoreState roll the chart back. Apply writes
 * WizardProps onto the chart, and Test reports whether the chart already matches them for the
 * settings that apply to the chosen type. The other members bind PropertyGrids, passed in as
 * object, to chart parts, manage series, render the chart to a stream and edit the header, footer
 * and legend. Changed tells callers whether any SaveState followed construction.
 */
using System;
using System.Windows.Forms ;
using System.Resources;
using System.IO;
using System.Drawing ;
using C1.Win.C1Chart;

namespace C1.Win.C1Chart.Designer
{
	internal class ChartWizard : IChartWizard
	{
		C1Chart m_chart = null;
		/// <summary>
		/// Stays empty until the first SaveState; RestoreState does nothing while it is empty.
		/// </summary>
		string m_state = String.Empty;
		bool m_changed = false;
		internal ChartWizard(C1Chart chart)
		{
			m_chart = chart;
			SaveState(false);
			// Cleared after the constructor's snapshot, so only later SaveState calls mark the
			// wizard as changed.
			m_changed = false;
		}
		#region IChartWizard implemetation
		public void Apply(WizardProps wp)
		{
			m_chart.ChartGroups[0].ChartType = (Chart2DTypeEnum)wp.ChartType;
			m_chart.ChartGroups[0].Stacked = wp.Stacked;
			
			m_chart.ChartArea.Inverted = wp.Inverted;
			int shape = 1;
			// Stays -1 unless symbols are wanted. It becomes 0 when any series already has a
			// shape, so existing shapes are kept and none are assigned. Otherwise it is the number
			// of SymbolShapeEnum values.
			int shapeTotal = -1;
			if(wp.Symbols)
			{
				foreach(ChartDataSeries cds in m_chart.ChartGroups[0].ChartData.SeriesList)
				{
					if(!cds.SymbolStyle.Shape.Equals(SymbolShapeEnum.None))
					{
						shapeTotal = 0;
						break;
					}
				}
				if(shapeTotal == -1)
				{
					shapeTotal = Enum.GetValues(typeof(SymbolShapeEnum)).Length;
				}
			}
            
			{
				bool allSeriesNotOffset = true;
				if(wp.Sliced)
				{
					foreach(ChartDataSeries cds in m_chart.ChartGroups[0].ChartData.SeriesList)
					{
						if(cds.Offset != 0)
						{
							allSeriesNotOffset = false;
							break;
						}
					}
				}
				foreach(ChartDataSeries cds in m_chart.ChartGroups[0].ChartData.SeriesList)
				{
					if(wp.Lines)
					{
						// Turning lines on keeps an existing line color and gives a transparent
						// line its symbol color.
						if(cds.LineStyle.Color.Equals(Color.Transparent))
						{
							cds.LineStyle.Color = cds.SymbolStyle.Color;
						}
					}
					else
					{
						cds.LineStyle.Color = Color.Transparent;
					}

					if(wp.Symbols)
					{
						if (cds.SymbolStyle.Shape == SymbolShapeEnum.None && shapeTotal > 0)
						{
							cds.SymbolStyle.Shape = (SymbolShapeEnum)shape;
							// Cycles shape through 1 to shapeTotal-1. With shapeTotal 5 the series
							// get 1, 2, 3, 4, 1, since (4 % 4) + 1 is 1.
							shape = (shape % (shapeTotal-1))+1;
						}
					}
					else
					{
						cds.SymbolStyle.Shape = SymbolShapeEnum.None;
					}
					// The fit type and Radar.Filled are set whatever the chart type.
					cds.FitType = (FitTypeEnum)wp.Fit;
					if(wp.Sliced)
					{
						if(allSeriesNotOffset)
						{
							cds.Offset = 20;
						}
					}
					else
					{
						cds.Offset = 0;
					}
				}
				m_chart.ChartGroups[0].Radar.Filled = wp.Filled;

				if(wp.Is3D)
				{
					// Defaults of 45 for elevation and rotation and 20 for depth are filled in
					// only where the values are zero, so 3D settings the user made survive.
					if (m_chart.ChartArea.PlotArea.View3D.Rotation == 0 && m_chart.ChartArea.PlotArea.View3D.Elevation == 0)
					{
						m_chart.ChartArea.PlotArea.View3D.Elevation = 45;
						m_chart.ChartArea.PlotArea.View3D.Rotation = 45;
					}
					if (m_chart.ChartArea.PlotArea.View3D.Depth == 0)
					{
						m_chart.ChartArea.PlotArea.View3D.Depth = 20;
					}
				}
				else
				{
					m_chart.ChartArea.PlotArea.View3D.Depth = 0;
					m_chart.ChartArea.PlotArea.View3D.Elevation = 0;
					m_chart.ChartArea.PlotArea.View3D.Rotation = 0;
				}
			}
		}
		/// <summary>
		/// Returns true when the chart already matches wp. After the chart type itself, only the
		/// settings that matter for that type are compared, and the first mismatch returns false.
		/// </summary>
		public bool Test(WizardProps wp)
		{
			Chart2DTypeEnum type = (Chart2DTypeEnum)wp.ChartType;
			if(m_chart.ChartGroups[0].ChartType != type)
				return false;

			if(type == Chart2DTypeEnum.Area || type == Chart2DTypeEnum.Bar || type == Chart2DTypeEnum.XYPlot || type == Chart2DTypeEnum.Radar)
			{
				if(m_chart.ChartGroups[0].Stacked != wp.Stacked)
					return false;
			}
			if(type == Chart2DTypeEnum.Area || type == Chart2DTypeEnum.Bar || type == Chart2DTypeEnum.XYPlot)
			{
				if(m_chart.ChartArea.Inverted != wp.Inverted)
					return false;
			}
			foreach(ChartDataSeries cds in m_chart.ChartGroups[0].ChartData.SeriesList)
			{
				if(type == Chart2DTypeEnum.Bubble || type == Chart2DTypeEnum.Polar || type == Chart2DTypeEnum.Radar || type == Chart2DTypeEnum.XYPlot)
				{
					if(wp.Lines)
					{
						// The fit type is compared only for XYPlot and only when lines are on.
						if(type == Chart2DTypeEnum.XYPlot && cds.FitType != (FitTypeEnum)wp.Fit)
							return false;
						if(cds.LineStyle.Color.Equals(Color.Transparent))
							return false;
					}
					else
					{
						if(!cds.LineStyle.Color.Equals(Color.Transparent))
							return false;
					}
				}
				if(type == Chart2DTypeEnum.Bubble || type == Chart2DTypeEnum.Polar || type == Chart2DTypeEnum.Radar || type == Chart2DTypeEnum.XYPlot)
				{
					if(wp.Symbols)
					{
						if(cds.SymbolStyle.Shape == SymbolShapeEnum.None)
							return false;
					}
					else
					{
						if(cds.SymbolStyle.Shape != SymbolShapeEnum.None)
							return false;
					}
				}
				if(type == Chart2DTypeEnum.Pie)
				{
					if(wp.Sliced)
					{
						if(cds.Offset == 0)
							return false;
					}
					else
					{
						if(cds.Offset != 0)
							return false;
					}
				}
			}
			if(type == Chart2DTypeEnum.Radar)
			{
				if(m_chart.ChartGroups[0].Radar.Filled != wp.Filled)
					return false;
			}
			if(wp.Is3D)
			{
				if (m_chart.ChartArea.PlotArea.View3D.Depth == 0)
					return false;
				if (m_chart.ChartArea.PlotArea.View3D.Rotation == 0 && m_chart.ChartArea.PlotArea.View3D.Elevation == 0)
					return false;
			}
			else
			{
				// Without 3D, a depth counts as 2D as long as rotation and elevation are both
				// zero.
				if (m_chart.ChartArea.PlotArea.View3D.Depth != 0)
				{
					if (m_chart.ChartArea.PlotArea.View3D.Rotation != 0 || m_chart.ChartArea.PlotArea.View3D.Elevation != 0)
						return false;
				}
			}
			return true;
		}
		public ChartType GetChartType()
		{
			return (ChartType)m_chart.ChartGroups[0].ChartType;
		}
		public void SetDataObject(object obj)
		{
			// obj is expected to be a PropertyGrid; the three HiLo types share HiLoData, and types
			// not listed clear the selection.
			PropertyGrid pg = obj as PropertyGrid;
			switch(m_chart.ChartGroups[0].ChartType)
			{
				case Chart2DTypeEnum.Bubble:
					pg.SelectedObject = m_chart.ChartGroups[0].Bubble;
					break;
				case Chart2DTypeEnum.Bar:
					pg.SelectedObject = m_chart.ChartGroups[0].Bar;
					break;
				case Chart2DTypeEnum.Pie:
					pg.SelectedObject = m_chart.ChartGroups[0].Pie;
					break;
				case Chart2DTypeEnum.Polar:
					pg.SelectedObject = m_chart.ChartGroups[0].Polar;
					break;
				case Chart2DTypeEnum.Radar:
					pg.SelectedObject = m_chart.ChartGroups[0].Radar;
					break;
				case Chart2DTypeEnum.HiLo:
					pg.SelectedObject = m_chart.ChartGroups[0].HiLoData;
					break;
				case Chart2DTypeEnum.HiLoOpenClose:
					pg.SelectedObject = m_chart.ChartGroups[0].HiLoData;
					break;
				case Chart2DTypeEnum.Candle:
					pg.SelectedObject = m_chart.ChartGroups[0].HiLoData;
					break;
				default:
					pg.SelectedObject = null;
					break;
			}
		}
		public string[] SetupSeries()
		{
			// The array has one entry per series, holding each label in list order.
			string[] sers = (string[])Array.CreateInstance(typeof(string), m_chart.ChartGroups[0].ChartData.SeriesList.Count);
			for (int i = 0; i < sers.Length; ++i)
			{
				sers[i] = m_chart.ChartGroups[0].ChartData.SeriesList[i].Label;
			}
			return sers;
		}
		public void AddSeries()
		{
			m_chart.ChartGroups[0].ChartData.SeriesList.AddNewSeries();
		}
		public void RemoveSeries(int index)
		{
			m_chart.ChartGroups[0].ChartData.SeriesList.RemoveAt(index);
		}
		public void SetSeriesObject(object obj, int index)
		{
			PropertyGrid pg = obj as PropertyGrid;
			pg.SelectedObject = m_chart.ChartGroups[0].ChartData.SeriesList[index];
		}
		public void DrawImage(object obj, int w, int h)
		{
			MemoryStream ms = (MemoryStream)obj;
			Image im = m_chart.GetImage();
			// The chart image is written into the caller's MemoryStream as a bitmap.
			im.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
		}
		public void UpdateTitle(string header, string text, bool visible, int compass)
		{
			// The header string picks the title to update; any other string changes nothing.
			switch(header)
			{ 
				case "Header":
					m_chart.Header.Text = text; 
					m_chart.Header.Visible = visible;
					m_chart.Header.Compass = (CompassEnum)compass;
					break;
				case "Footer":
					m_chart.Footer.Text = text; 
					m_chart.Footer.Visible = visible;
					m_chart.Footer.Compass = (CompassEnum)compass;
					break;
				case "Legend":
					m_chart.Legend.Text = text; 
					m_chart.Legend.Visible = visible;
					m_chart.Legend.Compass = (CompassEnum)compass;
					break;
			}
		}
		public void GetTitleParameters(string header, object obj, out string text, out bool visible , out int compass)
		{
			PropertyGrid pg = obj as PropertyGrid;
			// These defaults are returned for an unknown header, and the grid's selection is left
			// alone.
			text = String.Empty;
			visible = true;
			compass = 0;
			switch(header)
			{ 
				case "Header":
					text = m_chart.Header.Text; 
					visible = m_chart.Header.Visible;
					pg.SelectedObject = m_chart.Header.Style;
					compass = (int)m_chart.Header.Compass;
					break;
				case "Footer":
					text = m_chart.Footer.Text; 
					visible = m_chart.Footer.Visible;
					pg.SelectedObject = m_chart.Footer.Style;
					compass = (int)m_chart.Footer.Compass;
					break;
				case "Legend":
					text = m_chart.Legend.Text; 
					visible = m_chart.Legend.Visible;
					pg.SelectedObject = m_chart.Legend.Style;
					compass = (int)m_chart.Legend.Compass;
					break;
			}
		}
		public void RestoreState()
		{
			if(m_state.Length > 0)
			{
				m_chart.LoadChartFromString(m_state);
			}
		}
		public void SaveState()
		{
			SaveState(true);
		}
		/// <summary>
		/// With redraw, Repaint is switched on and straight back off before the snapshot, leaving
		/// it off. The constructor passes false.
		/// </summary>
		public void SaveState(bool redraw)
		{
			if(redraw)
			{
                m_chart.Repaint = true;
				m_chart.Repaint = false;
			}
			m_state = m_chart.SaveChartToString();
			// Every save marks the wizard as changed, including the constructor's, which the
			// constructor then clears.
			m_changed = true;
		}
		#endregion
		public bool Changed
		{
			get
			{
				return m_changed;
			}
		}
	}
}
