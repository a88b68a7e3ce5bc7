/*
 * Enumerations of the grid's options, cell styles, events and drawing. Each one marked [Flags] is
 * a set of bits combined with |, and its composite members are unions of the single bits.
 */
using System;

namespace C1.Win.C1FlexGrid
{
	public enum AllowResizingEnum { None, Columns, Rows, Both }
	public enum AllowDraggingEnum { None, Columns, Rows, Both }
	public enum AllowFreezingEnum { None, Columns, Rows, Both }
	public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
	public enum HighLightEnum { Never, Always, WithFocus }
	public enum FocusRectEnum { None, Light, Heavy, Solid, Inset, Raised }
	public enum ShowButtonsEnum { WithFocus, Always, WhenEditing }
	public enum DrawModeEnum { Normal, OwnerDraw }
	public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange, Column, ColumnRange, ListBox }
	public enum AutoSearchEnum { None, FromTop, FromCursor }
	/// <summary>
	/// C1FlexGrid.IsInputKey claims the Tab key for the grid whenever KeyActionTab is anything
	/// other than None.
	/// </summary>
	public enum KeyActionEnum { None, MoveDown, MoveAcross }
	/// <summary>
	/// In GridDataSource.Sort, UseColSort makes each column's own Sort value apply instead of the
	/// passed order. A column with neither Ascending nor Descending set is skipped, and Descending
	/// wins when both are set.
	/// </summary>
	[Flags]
	public enum SortFlags { None = 0, Ascending = 1, Descending = 2, IgnoreCase = 4, UseColSort = 8 }
	[Flags]
	public enum ClearFlags { Content = 1, Style = 2, All = Content | Style }
	[Flags]
	public enum AggregateFlags { None = 0, ExcludeNodes = 1 }
	public enum AggregateEnum { None, Sum, Count, Average, Max, Min }
	public enum SubtotalPositionEnum { AboveData, BelowData }
	public enum FileFormatEnum { TextComma, TextTab }
	public enum MoveCursorEnum { CellPrev, CellNext, CellUp, CellDown, CellLeft, CellRight, PageUp, PageDown, PageLeft, PageRight, HomeUp, EndDown, HomeLeft, EndRight }
	/// <summary>What changed in the grid model; the view repaints and rescrolls by it.</summary>
	public enum GridChangedTypeEnum { RepaintGrid, RepaintCell, RepaintRange, ColSelected, RowSelected, RowMoved, RowAdded, BeforeSelChange, AfterSelChange, EnsureVisible, Select, BeforeCollapse, AfterCollapse, LayoutChanged }
	/// <summary>
	/// CellStyleCollection makes one built-in style per name from Enum.GetNames and indexes its
	/// array by the (int) of these values, so the values must stay 0, 1, 2 … in declaration order.
	/// </summary>
	public enum CellStyleEnum { Normal, Alternate, Fixed, Highlight, Focus, Editor, Search, Frozen, EmptyArea }
	public enum EditorTypeEnum { None, TextBox, DropDown, PopUp, PopEdit }
	public enum CheckEnum { None, Checked, Unchecked, TSChecked, TSUnchecked, TSGrayed }
	/// <summary>Index of a glyph bitmap in the grid's glyph list (resource order).</summary>
	public enum GlyphEnum { None = -1, SortUp = 0, SortDn = 1, Checked = 2, Unchecked = 3, Grayed = 4, Collapsed = 5, Expanded = 6 }
	/// <summary>
	/// OwnerDrawCellEventArgs.DrawCell() with no argument draws with All, that is 1|2|4 = 7.
	/// </summary>
	[Flags]
	public enum DrawCellFlags { Background = 1, Border = 2, Content = 4, All = Background | Border | Content }
	[Flags]
	public enum AutoSizeFlags { None = 0, IgnoreHidden = 1, SameSize = 2 }
	/// <summary>
	/// Simple is Lines|Symbols = 3, and Complete adds ButtonBar: 3|4 = 7.
	/// </summary>
	[Flags]
	public enum TreeStyleFlags { None = 0, Lines = 1, Symbols = 2, ButtonBar = 4, Simple = Lines | Symbols, Complete = Simple | ButtonBar }
	[Flags]
	public enum StyleElementFlags
	{
		/// <summary>
		/// All = 2047 is the union of the eleven single bits 1 through 1024, that is 2^11 − 1.
		/// </summary>
		None = 0, Font = 1, BackColor = 2, ForeColor = 4, Margins = 8, Border = 16, TextAlign = 32,
		TextEffect = 64, ImageAlign = 128, ImageSpacing = 256, Trimming = 512, WordWrap = 1024, All = 2047
	}
	public enum TextAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom }
	public enum TextEffectEnum { Flat, Raised, Inset }
	/// <summary>Image position in a cell; numerically equal to Util.Styles.AlignImageEnum.</summary>
	public enum ImageAlignEnum { LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom, RightTop, RightCenter, RightBottom }
	public enum BorderStyleEnum { None, Flat, Raised, Inset, Groove, Fillet, Double, Dotted }
	public enum BorderDirEnum { Both, Vertical, Horizontal }
}
