using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The grid control that forms place: everything comes from C1FlexGridBase.
	/// </summary>
	[Designer(typeof(Design.GridDesigner))]
	[ToolboxItem(true)]
	public class C1FlexGrid : C1FlexGridBase
	{
	}
}
