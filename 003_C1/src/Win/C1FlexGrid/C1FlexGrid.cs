using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
	/// <summary>
	/// The grid control that forms place: everything comes from C1FlexGridBase; the grid takes
	/// the keys that move its cursor (and Tab when KeyActionTab moves it) before the form does.
	/// </summary>
	[Designer(typeof(Design.GridDesigner))]
	[ToolboxItem(true)]
	public class C1FlexGrid : C1FlexGridBase
	{
		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & ~(Keys.Shift | Keys.Control))
			{
				case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right:
				case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End: case Keys.Enter:
					return true;
				case Keys.Tab:
					return KeyActionTab != KeyActionEnum.None;
			}
			return base.IsInputKey(keyData);
		}
	}
}
