/*
 * Edits a chart data array or a whole data series in a modal Chart2dDataEditor dialog opened from
 * the property grid. EditValue gets the editor service and fills the dialog's editorColumnData
 * with one column per array through a setup method. It shows the dialog and, on OK, writes the
 * columns back through the matching modify method, then notifies the context of the change. The
 * setup and modify methods must agree on column order, because the write-back goes by index: X
 * first, then Y, then Y1 to Y3.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Design = System.Windows.Forms.Design;
 
namespace C1.Win.C1Chart.Designer

{
	/// <summary>
	/// Editor for chart data arrays and data series
	/// </summary>
	public class Chart2dDataTypeEditor : System.Drawing.Design.UITypeEditor
	{
		/// <summary>
		/// Reassigned on each EditValue call from the provider passed in, so it holds whatever
		/// service the most recent edit found.
		/// </summary>
		private Design.IWindowsFormsEditorService edSvc = null;
		public Chart2dDataTypeEditor() : base() {}
		/// <summary>
		/// Gets an editing style
		/// </summary>
		/// <param name="context">Description</param>
		/// <returns>UITypeEditorEditStyle</returns>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// The dialog style is offered only when there is a context with an instance to edit;
			// otherwise the base class decides.
			if (context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.Modal;
			}

			return base.GetEditStyle (context);
		}
		/// <summary>
		/// Copies the array's data out converted to the requested type. A null result becomes an
		/// empty array of that type, so the column always has an array. The array's hole value and
		/// its IsHole check go with the column.
		/// </summary>
		private editorColumn newEditorColumnFromType(string name, Type type, ChartDataArray cda)
		{
			editorColumn.holeChecker udHoleCheck = null;
			udHoleCheck = new editorColumn.holeChecker(cda.IsHole);
			editorColumn ec =  new editorColumn(name, type, cda.Hole, udHoleCheck);
			object o = cda.CopyDataOut(type);
			if (o == null)	o = Array.CreateInstance(type, 0);
			ec.DataArray= (Array)o;
			return ec;
		}
		/// <summary>
		/// Same as the typed variant, but keeps the array's own DataType, and a null copy becomes
		/// an empty array of that type.
		/// </summary>
		private editorColumn newEditorColumnFromArray(string name, ChartDataArray cda)
		{
			editorColumn.holeChecker udHoleCheck = null;
			udHoleCheck = new editorColumn.holeChecker(cda.IsHole);
			object o = cda.CopyDataOut();
			if (o == null)	o = Array.CreateInstance(cda.DataType, 0);
			return new editorColumn(name, o, cda.Hole, udHoleCheck);
		}
		private void setupFromChartDataArray(object value, Chart2dDataEditor frm)
		{
			ChartDataArray cda = (ChartDataArray)value;
			
			frm.Text = cda.m_arrayIndex.ToString() + " data for series: " + cda.m_parent.Label;
			// For point data the dialog edits the parent series' X and Y together as float
			// columns, not the array passed in.
			if (cda.m_arrayIndex.Equals(ChartPointData._arrayIndexEnum.PointData))
			{
				editorColumn[] dt = {	newEditorColumnFromType("X", typeof(float), cda.m_parent.X),
										newEditorColumnFromType("Y", typeof(float), cda.m_parent.Y) };
				frm.editorColumnData = dt;
			}
			else
			{
				// Any other array index gets a single column named after that index.
				frm.editorColumnData = new editorColumn[] { newEditorColumnFromArray(cda.m_arrayIndex.ToString(), cda) };
			}
		}
		private void modifyChartDataArray(object value, Chart2dDataEditor frm)
		{
			editorColumn[] dt = frm.editorColumnData;
			ChartDataArray cda = (ChartDataArray)value;
			// Mirrors setupFromChartDataArray: for point data, column 0 goes back to X and column
			// 1 to Y.
			if (cda.m_arrayIndex.Equals(ChartPointData._arrayIndexEnum.PointData))
			{
				cda.m_parent.X.CopyDataIn(dt[0].DataArray);
				cda.m_parent.Y.CopyDataIn(dt[1].DataArray);
			}
			else
			{
				cda.CopyDataIn(dt[0].DataArray);
			}
		}
		private void setupFromChartDataSeries(object value, Chart2dDataEditor frm)
		{
			editorColumn[] dt = null;
			ChartDataSeries cds = (ChartDataSeries)value;
			Chart2DTypeEnum ct = cds._group.ChartType;

			frm.Text = ct.ToString() + " data for series: " + cds.Label;
			// Each chart type picks its arrays and labels. XYPlot, Pie, Bar and Area share plain X
			// and Y columns; Radar and Polar only relabel the same two arrays.
			switch (ct)
			{
				case Chart2DTypeEnum.XYPlot:
				case Chart2DTypeEnum.Pie:
				case Chart2DTypeEnum.Bar:
				case Chart2DTypeEnum.Area:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X", cds.X),
											 newEditorColumnFromArray("Y", cds.Y) };
						dt = dtl;
					}
					break;
				case Chart2DTypeEnum.Radar:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X(Item)", cds.X),
											 newEditorColumnFromArray("Y(Radius)", cds.Y) };
						dt = dtl;
					}
					break;
				case Chart2DTypeEnum.Polar:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X(Angle)", cds.X),
											 newEditorColumnFromArray("Y(Radius)", cds.Y) };
						dt = dtl;
					}
					break;
				case Chart2DTypeEnum.Bubble:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X", cds.X),
											 newEditorColumnFromArray("Y", cds.Y),
											 newEditorColumnFromArray("Y1", cds.Y1) };
						dt = dtl;
					}
					break;
				case Chart2DTypeEnum.HiLo:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X", cds.X),
											 newEditorColumnFromArray("Y(High)", cds.Y),
											 newEditorColumnFromArray("Y1(Low)", cds.Y1) };
						dt = dtl;
					}
					break;
				case Chart2DTypeEnum.HiLoOpenClose:
				case Chart2DTypeEnum.Candle:
					{
						editorColumn[] dtl = { newEditorColumnFromArray("X", cds.X),
											 newEditorColumnFromArray("Y(High)", cds.Y),
											 newEditorColumnFromArray("Y1(Low)", cds.Y1),
											 newEditorColumnFromArray("Y2(Open)", cds.Y2),
											 newEditorColumnFromArray("Y3(Close)", cds.Y3) };
						dt = dtl;
					}
					break;
			}

			frm.editorColumnData = dt;
		}
		private void modifyChartDataSeries(object value, Chart2dDataEditor frm)
		{
			editorColumn[] dt = frm.editorColumnData;
			ChartDataSeries cds = (ChartDataSeries)value;
			// n is the column count chosen in setupFromChartDataSeries: 2, 3 or 5. For example,
			// HiLo gives 3, so Y1 is written and Y2 and Y3 are left as they were.
			int n = dt.Length;
			cds.X.CopyDataIn(dt[0].DataArray);
			cds.Y.CopyDataIn(dt[1].DataArray);
			if (n >= 3)	cds.Y1.CopyDataIn(dt[2].DataArray);
			if (n >= 4)	cds.Y2.CopyDataIn(dt[3].DataArray);
			if (n >= 5)	cds.Y3.CopyDataIn(dt[4].DataArray);
		}
		/// <summary>
		/// Edits the value
		/// </summary>
		/// <param name="context">Description</param>
		/// <param name="provider">Description</param>
		/// <param name="value">Description</param>
		/// <returns>value</returns>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// Without a context, an instance and a provider, no dialog opens and the value comes
			// back unchanged.
			if (context != null && context.Instance != null && provider != null)
			{
				edSvc = (Design.IWindowsFormsEditorService) provider.GetService(typeof(Design.IWindowsFormsEditorService));
				if (edSvc != null && value != null)
				{
					Chart2dDataEditor frm = new Chart2dDataEditor();
					if (value is ChartDataArray)
					{
						this.setupFromChartDataArray(value, frm);
					}
					else if (value is ChartDataSeries)
					{
						this.setupFromChartDataSeries(value, frm);
					}
					else throw new Exception("Invalid datatype");
					DialogResult ret = edSvc.ShowDialog(frm); 
					if (ret == DialogResult.OK)
					{
						if (value is ChartDataArray)
						{
							this.modifyChartDataArray(value, frm);
						}
						else if (value is ChartDataSeries)
						{
							this.modifyChartDataSeries(value, frm);
						}
						// The component change is reported only after OK; cancelling leaves the
						// arrays untouched because the dialog edits copies.
						context.OnComponentChanged();
					}
				}
			}
			// The same object is returned, since edits go into it in place.
			return value;
		}
	}
}
