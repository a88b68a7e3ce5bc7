using System;
using System.ComponentModel;

namespace C1.Win.C1Chart.Designer
{
	#region WizardProps class

	///<summary>Internally used class for storing data while wizard pages are displayed</summary>
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	[Browsable(false)]
	public class WizardProps
	{
		///<summary>Creates a new  WizardProps object.</summary>
		///<param name="type">Type of the chart.</param>
		public WizardProps(ChartType type)
		{
			// All other settings keep their field defaults.
			m_type=type;
		}

		///<summary>Creates a new  WizardProps object.</summary>
		///<param name="type">Type of the chart.</param>
		///<param name="stacked">Stacked flag.</param>
		public WizardProps(ChartType type, bool stacked)
		{
			m_type=type;
			m_stacked=stacked;
		}

		///<summary>Creates a new  WizardProps object.</summary>
		///<param name="type">Type of the chart.</param>
		///<param name="stacked">Stacked flag.</param>
		///<param name="lines">"Use lines" flag.</param>
		///<param name="symbols">"Use symbols" flag.</param>
		public WizardProps(ChartType type, bool stacked, bool lines, bool symbols)
		{
			m_type=type;
			m_stacked=stacked;
			m_lines=lines;
			m_symbols=symbols;
		}

		///<summary>Creates a new  WizardProps object.</summary>
		///<param name="type">Type of the chart.</param>
		///<param name="stacked">Stacked flag.</param>
		///<param name="lines">"Use lines" flag.</param>
		///<param name="symbols">"Use symbols" flag.</param>
		///<param name="fit">Line fit type.</param>
		public WizardProps(ChartType type, bool stacked, bool lines, bool symbols, FitType fit)
		{
			m_type=type;
			m_stacked=stacked;
			m_lines=lines;
			m_symbols=symbols;
			m_fit=fit;
		}

		///<summary>Returns a textual description of the current chart style.</summary>
		///<returns>The chart description.</returns>
		public string getInfo()
		{
			// An unhandled chart type yields an empty string.
			string s = "";

			// Each chart type reports only the flags it honours, so flags set on other types are
			// silently left out of the text.
			switch (m_type)
			{
				case ChartType.XYPlot:
					s = "X-Y chart";
					if (m_lines)
					{
						// Only Spline is described as smooth; Beziers falls through to plain
						// "lines" in the description.
						if (m_fit == FitType.Spline)
							s+=", smooth lines";
						else
							s+=", lines";
					}

					if (m_symbols)
						s+=", symbols";
					if (m_stacked)
						s+=", stacked";
					if (m_is3d)
						s+=", 3D";
					break;
				case ChartType.Area:
					s = "Area chart";
					if (m_stacked)
						s+=", stacked";
					if (m_is3d)
						s+=", 3D";
					break;
				case ChartType.Bar:
					s = "Bar chart";
					if (m_stacked)
						s+=", stacked";
					if (m_is3d)
						s+=", 3D";
					break;
				// Bubble charts report lines but never symbols, stacking or 3D.
				case ChartType.Bubble:
					s = "Bubble chart";
					if (m_lines)
						s+=", lines";
					break;
				// Financial charts carry no options in the description.
				case ChartType.Candle:
					s = "Candle chart";
					break;
				case ChartType.HiLo:
					s = "Hi-low chart";
					break;
				case ChartType.HiLoOpenClose:
					s = "Hi-low-open-close chart";
					break;
				// Sliced and 3D are stored for pies but are not part of the description.
				case ChartType.Pie:
					s = "Pie chart";
					break;
				case ChartType.Polar:
					s = "Polar chart";
					if (m_lines)
						s+=", lines";
					if (m_symbols)
						s+=", symbols";
					break;
				case ChartType.Radar:
					s = "Radar chart";
					// A filled radar ignores the lines and symbols flags, so "filled" never
					// appears next to them.
					if (m_filled)
						s+=", filled";
					else
					{
						if (m_lines)
							s+=", lines";
						if (m_symbols)
							s+=", symbols";
					}
					break;
			}

			return s;
		}

		///<summary>Creates a new  WizardProps object for pie chart.</summary>
		///<param name="sliced">Sliced flag.</param>
		///<param name="is3d">3D flag.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createPie(bool sliced, bool is3d)
		{
			// Pie slicing and 3D are only reachable through this factory or the setters, not the
			// constructors.
			WizardProps wp = new WizardProps(ChartType.Pie);
			wp.m_sliced = sliced;
			wp.m_is3d = is3d;

			return wp;
		}

		///<summary>Creates a new  WizardProps object for radar chart.</summary>
		///<param name="lines">"Use lines" flag.</param>
		///<param name="symbols">"Use symbols" flag.</param>
		///<param name="filled">Filled flag.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createRadar(bool lines, bool symbols, bool filled)
		{
			// Fit and stacking keep their defaults because radar does not describe them.
			WizardProps wp = new WizardProps(ChartType.Radar);
			wp.m_lines = lines;
			wp.m_symbols = symbols;
			wp.m_filled =filled;

			return wp;
		}

		///<summary>Creates a new  WizardProps object for inverted 2D chart.</summary>
		///<param name="stacked">Stacked flag.</param>
		///<param name="type">Type of the chart.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createInverted(ChartType type, bool stacked)
		{
			// Lines and symbols stay at their defaults of true, so an inverted XYPlot shows both.
			WizardProps wp = new WizardProps(type, stacked);
			// Inversion is forced on here; use Inverted afterwards to turn it off.
			wp.m_inverted = true;

			return wp;
		}

		///<summary>Creates a new  WizardProps object for 3D bar chart.</summary>
		///<param name="stacked">Stacked flag.</param>
		///<param name="inverted">Inverted flag.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createBar3D(bool stacked, bool inverted)
		{
			// Only stacking is taken from the constructor; lines and symbols keep their defaults
			// even though bars do not describe them.
			WizardProps wp = new WizardProps(ChartType.Bar, stacked);
			wp.m_inverted = inverted;
			wp.m_is3d = true;

			return wp;
		}

		///<summary>Creates a new  WizardProps object for 3D area chart.</summary>
		///<param name="stacked">Stacked flag.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createArea3D(bool stacked)
		{
			WizardProps wp = new WizardProps(ChartType.Area, stacked);
			wp.m_is3d = true;

			return wp;
		}

		///<summary>Creates a new  WizardProps object for 3D line chart.</summary>
		///<param name="stacked">Stacked flag.</param>
		///<returns>The newly created object.</returns>
		public static WizardProps createLine3D(bool stacked)
		{
			// The fit stays Line, so a 3D line chart is never described as smooth.
			WizardProps wp = new WizardProps(ChartType.XYPlot, stacked);
			// Overrides the default of true; lines stay on.
			wp.m_symbols = false; //no symbols for 3D lines 
			wp.m_is3d = true;

			return wp;
		}

		/// <summary>
		/// Field defaults give lines and symbols on, with straight-line fit, so the shorter
		/// constructors describe an X-Y chart as "X-Y chart, lines, symbols".
		/// </summary>
		private ChartType m_type = ChartType.XYPlot;
		private bool m_stacked = false;
		private bool m_lines = true;
		private bool m_symbols = true;
		private FitType m_fit = FitType.Line;
		private bool m_sliced = false;
		private bool m_filled = false;
		private bool m_inverted = false;
		private bool m_is3d = false;

		/// <summary>
		/// Gets or sets chart type.
		/// </summary>
		public ChartType ChartType
		{
			get 
			{
				return m_type;
			}
			set
			{
				m_type = value;
			}
		}
		/// <summary>
		/// Gets or sets the flag that indicates if the chart is stacked.
		/// </summary>
		public bool Stacked
		{
			get 
			{
				return m_stacked;
			}
			set
			{
				m_stacked = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the flag that indicates if the chart uses lines.
		/// </summary>
		public bool Lines
		{
			get 
			{
				return m_lines;
			}
			set
			{
				m_lines = value;
			}
		}
		/// <summary>
		/// Gets or sets the flag that indicates if the chart uses symbols.
		/// </summary>
		public bool Symbols
		{
			get 
			{
				return m_symbols;
			}
			set
			{
				m_symbols = value;
			}
		}
		
		/// <summary>
		/// Gets or sets line fit type.
		/// </summary>
		public FitType Fit
		{
			get 
			{
				return m_fit;
			}
			set
			{
				m_fit = value;
			}
		}

		/// <summary>
		/// Gets or sets the flag that indicates if the pie chart is sliced.
		/// </summary>
		public bool Sliced
		{
			get 
			{
				return m_sliced;
			}
			set
			{
				m_sliced = value;
			}
		}

		/// <summary>
		/// Gets or sets the flag that indicates if the radar chart is filled.
		/// </summary>
		public bool Filled
		{
			get 
			{
				return m_filled;
			}
			set
			{
				m_filled = value;
			}
		}

		/// <summary>
		/// Gets or sets the flag that indicates if the 2D chart is inverted.
		/// </summary>
		public bool Inverted
		{
			get 
			{
				return m_inverted;
			}
			set
			{
				m_inverted = value;
			}
		}

		/// <summary>
		/// Gets or sets the flag that indicates if the chart is 3D.
		/// </summary>
		public bool Is3D
		{
			get 
			{
				return m_is3d;
			}
			set
			{
				m_is3d = value;
			}
		}

	}
	#endregion
}
