/*
 * Implements a scrollable grid control on top of a GridModel, which holds the rows, columns,
 * styles, data, selection and tree. Most data, style and layout calls go straight to that model.
 * The model reports its changes through the OnGridChanged event, and the handler here turns them
 * into repaints, scroll-size updates and public events. Mouse, keyboard and edit input goes to
 * three handler objects built in the constructor, and they call back into the On... methods to
 * raise events. Painting draws the fixed rows and then the visible range cached in _viewRange, so
 * UpdateViewRange must run after every scroll, resize or layout change.
 */
namespace C1.Win.C1FlexGrid
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Drawing.Printing;
	using System.Windows.Forms;

	/// <summary>
	/// Static members are shared by every grid and are filled by the first constructor that finds
	/// them null. Each instance owns its own model reference and its own mouse, keyboard and edit
	/// handlers.
	/// </summary>
	public abstract class C1FlexGridBase : C1.Win.C1FlexGrid.Util.BaseControls.ScrollableControl, IC1CompactSupportInfo
	{
	#region constructor
		/// <summary>
		/// Indexed by casting GlyphEnum values to int (SortUp, Checked and so on). The order of
		/// resource names in the constructor must therefore line up with those numeric values.
		/// </summary>
		internal static ArrayList _glyphs; // structure for check-box glyphs
		/// <summary>
		/// Style context created once for all grids. Its only style made here is "Button".
		/// </summary>
		internal static C1.Win.C1FlexGrid.Util.Styles.StyleContext _staticStyles;
		/// <summary>
		/// The shared "Button" style. DrawCell uses it to render the cell button image, or the
		/// "..." text, centered on pop-up buttons.
		/// </summary>
		internal static C1.Win.C1FlexGrid.Util.Styles.Style _glyphStyle; // for buttons
		/// <summary>
		/// Static, so each new grid overwrites it with the string built from its own default
		/// styles.
		/// </summary>
		internal static String _defStyles = String.Empty;
		/// <summary>
		/// Three-point triangle used by DrawCellBase for the row cursor. It is static, so all grids
		/// share it, and it is refilled before each use.
		/// </summary>
		private static Point[] _ptCursor = new Point[3];

		// instance vars
		internal GridModel _grid;
		/// <summary>
		/// Handlers get this control as their owner. They call back into the protected internal
		/// On... methods to raise events.
		/// </summary>
		internal GridMouseHandler _mouseHandler;
		internal GridKbdHandler _kbdHandler;
		internal GridEditHandler _editHandler;
		internal Column _mouseSortCol;
		/// <summary>
		/// First and last scrollable rows and columns currently overlapping the scroll area, as
		/// computed by UpdateViewRange. A dimension stays -1 when it has no scrollable items.
		/// </summary>
		internal CellRange _viewRange;
		/// <summary>
		/// Chooses ButtonState.Flat over Normal when DrawCell paints combo and pop-up buttons.
		/// </summary>
		internal bool _flatStyle;

		public C1FlexGridBase()
		{
			ProviderInfo.Validate(typeof(C1FlexGridBase), this);

			// Only the first grid constructed fills the glyph list. Every later grid reuses the
			// same bitmaps.
			if (_glyphs == null)
			{
				// collect glyph bitmaps
				System.Reflection.Assembly exe = System.Reflection.Assembly.GetExecutingAssembly();
				string[] glyphResNames = new string[] { "SortUp", "SortDn", "Checked", "Unchecked", "Grayed", "Collapsed", "Expanded" };
				_glyphs = new ArrayList();
				foreach (string s in glyphResNames)
				{
					// Each wanted name is matched as a suffix of the embedded resource names, so
					// any prefix before it is ignored. The first match is loaded and the inner
					// loop stops.
					foreach (string item in exe.GetManifestResourceNames())
					{
						if (item.EndsWith(s + ".bmp"))
						{
							_glyphs.Add(new Bitmap(exe.GetManifestResourceStream(item)));
							break;
						}
					}
				}
			}

			if (_staticStyles == null)
			{
				// create default style context
				_staticStyles = new C1.Win.C1FlexGrid.Util.Styles.StyleContext();

				// create "Button" style (used to render buttons on cells)
				C1.Win.C1FlexGrid.Util.Styles.Style bs = _staticStyles.AddStyle("Button");
				// Centered, unwrapped, untrimmed and not opaque, so button text or image sits in
				// the middle of the button already painted by ControlPaint.
				bs.SetAttribute("AlignHorz", C1.Win.C1FlexGrid.Util.Styles.AlignHorzEnum.Center);
				bs.SetAttribute("AlignVert", C1.Win.C1FlexGrid.Util.Styles.AlignVertEnum.Center);
				bs.SetAttribute("Wrap", false);
				bs.SetAttribute("Trimming", StringTrimming.None);
				bs.SetAttribute("AlignImage", C1.Win.C1FlexGrid.Util.Styles.AlignImageEnum.CenterCenter);
				bs.SetAttribute("Opaque", false);
				_glyphStyle = bs;
			}

			// The model is created and OnGridChanged is attached before Styles and the scroll size
			// are touched. Any change the model reports during the rest of setup therefore reaches
			// OnGridChanged.
			_grid = new GridModel(50, 10, 1, 1);
			_mouseHandler = new GridMouseHandler(this);
			_kbdHandler = new GridKbdHandler(this);
			_editHandler = new GridEditHandler(this);
			_grid.OnGridChanged += new GridChangedEventHandler(OnGridChanged);

			// The Normal style takes the control's font, and the control takes Normal's back
			// color. Setting BackColor runs OnBackColorChanged, which writes the same color back
			// into Normal.
			Styles.Normal.Font = this.Font;
			this.BackColor = Styles.Normal.BackColor;
			SetScrollSize();

			// Captured after the font is applied, so the string reflects the defaults this
			// constructor set up.
			_defStyles = Styles.BuildString(false);

			// These assignments match the DefaultValue attributes on the properties. FocusRect's
			// setter reads SelHandler from the model, so these lines must stay after _grid is
			// created.
			this.AllowEditing = true;
			this.AllowSorting = AllowSortingEnum.SingleColumn;
			this.AllowResizing = AllowResizingEnum.Columns;
			this.AllowDragging = AllowDraggingEnum.Columns;
			this.AutoResize = true;
			this.HighLight = HighLightEnum.Always;
			this.FocusRect = FocusRectEnum.Light;
			this.DrawMode = DrawModeEnum.Normal;
			this.ShowButtons = ShowButtonsEnum.WithFocus;
			this.ShowCursor = false;
			this.ShowSort = true;
			_flatStyle = true;
			_mouseSortCol = null;
		}
		#endregion

	#region IDisposable

		/// <summary>
		/// Only defers to the base. The static glyph bitmaps and style context stay alive for the
		/// other grids.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			base.Dispose (disposing);
		}
		#endregion

	#region IC1CompactSupport implementation

		/// <summary>
		/// Text received through IC1CompactSupportInfo.UpdateSupportInfo. SupportInfo returns it
		/// after passing it through ProviderInfo.ChangeString.
		/// </summary>
		string _supportInfo = String.Empty;

		void IC1CompactSupportInfo.UpdateSupportInfo(string info)
		{
			_supportInfo = info;
		}
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")]
		public string SupportInfo
		{
			get { return ProviderInfo.ChangeString(_supportInfo, this); }
			// The setter discards its value. Only UpdateSupportInfo changes the stored text.
			set { }
		}

		#endregion

	#region public properties

		//----------------------------------------------------------------
		// data access
		public object this[int row, int col]
		{
			// Reads and writes go through the virtual GetData and SetData, so overrides in
			// subclasses apply. Writes coerce, and a failed write reaches OnGridError with handled
			// set to true.
			get { return this.GetData(row, col); }
			set { this.SetData(row, col, value); }
		}
		public object this[int row, string colName]
		{
			// The column name is resolved to an index on each access, then the integer-index path
			// is used.
			get { return this.GetData(row, this.Cols[colName].Index); }
			set { this.SetData(row, this.Cols[colName].Index, value); }
		}
		#endregion

	#region events
		//----------------------------------------------------------------
		// events
		public event GridChangedEventHandler GridChanged;
		/// <summary>
		/// Each event below is raised only after a null check by the code that fires it. An event
		/// with no subscribers therefore creates no args object.
		/// </summary>
		public event BeforeMouseDownEventHandler BeforeMouseDown;
		public event DragRowColEventHandler BeforeDragRow;
		public event DragRowColEventHandler AfterDragRow;
		public event DragRowColEventHandler BeforeDragColumn;
		public event DragRowColEventHandler AfterDragColumn;
		public event SortColEventHandler BeforeSort;
		public event SortColEventHandler AfterSort;
		public event RowColEventHandler BeforeAutosizeRow;
		public event RowColEventHandler BeforeAutosizeColumn;
		public event RowColEventHandler BeforeResizeRow;
		public event RowColEventHandler AfterResizeRow;
		public event RowColEventHandler BeforeResizeColumn;
		public event RowColEventHandler AfterResizeColumn;
		public event RowColEventHandler BeforeFreezeRow;
		public event RowColEventHandler AfterFreezeRow;
		public event RowColEventHandler BeforeFreezeColumn;
		public event RowColEventHandler AfterFreezeColumn;
		public event RangeEventHandler BeforeScroll;
		public event RangeEventHandler AfterScroll;
		public event RowColEventHandler BeforeScrollTip;
		public event RangeEventHandler BeforeRowColChange;
		public event RangeEventHandler AfterRowColChange;
		public event RangeEventHandler BeforeSelChange;
		public event RangeEventHandler AfterSelChange;
		public event EventHandler RowColChange;
		public event EventHandler SelChange;
		public event EventHandler LeaveCell;
		public event EventHandler EnterCell;
		public event RowColEventHandler StartEdit;
		public event RowColEventHandler BeforeEdit;
		public event RowColEventHandler AfterEdit;
		public event RowColEventHandler CellButtonClick;
		public event RowColEventHandler SetupEditor;
		public event ValidateEditEventHandler ValidateEdit;
		public event EventHandler ChangeEdit;
		public event RowColEventHandler ComboCloseUp;
		public event RowColEventHandler ComboDropDown;
		public event KeyEditEventHandler KeyDownEdit;
		public event KeyEditEventHandler KeyUpEdit;
		public event KeyPressEditEventHandler KeyPressEdit;
		public event RowColEventHandler CellChanged;
		public event ListChangedEventHandler AfterDataRefresh;
		public event RowColEventHandler BeforeCollapse;
		public event RowColEventHandler AfterCollapse;
		public event GridErrorEventHandler GridError;
		public event OwnerDrawCellEventHandler OwnerDrawCell;

		#endregion

	#region public methods
		//----------------------------------------------------------------
		// public methods

		protected internal virtual void OnBeforeDragRowCol(DragRowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && BeforeDragColumn != null)
			{
				// The index that is not negative picks the event: Col > -1 raises the column event
				// and Row > -1 the row event. If both are set, both events fire with the same
				// args, column first.
				BeforeDragColumn(this, e);
			}
			if (e.Row > -1 && BeforeDragRow != null)
			{
				BeforeDragRow(this, e);
			}
		}
		protected internal virtual void OnAfterDragRowCol(DragRowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && AfterDragColumn != null)
			{
				// Same dispatch as OnBeforeDragRowCol, using the After events.
				AfterDragColumn(this, e);
			}
			if (e.Row > -1 && AfterDragRow != null)
			{
				AfterDragRow(this, e);
			}
		}
		protected internal virtual void OnBeforeAutosizeRowCol(RowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && BeforeAutosizeColumn != null)
			{
				// Both handlers get one shared args object. A Cancel set by the column handler is
				// still set when the row handler runs.
				BeforeAutosizeColumn(this, e);
			}
			if (e.Row > -1 && BeforeAutosizeRow != null)
			{
				BeforeAutosizeRow(this, e);
			}
		}
		protected internal virtual void OnBeforeResizeRowCol(RowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && BeforeResizeColumn != null)
			{
				// Same column-then-row dispatch, used before a row or column is resized by the
				// user.
				BeforeResizeColumn(this, e);
			}
			if (e.Row > -1 && BeforeResizeRow != null)
			{
				BeforeResizeRow(this, e);
			}
		}
		protected internal virtual void OnAfterResizeRowCol(RowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && AfterResizeColumn != null)
			{
				AfterResizeColumn(this, e);
			}
			if (e.Row > -1 && AfterResizeRow != null)
			{
				AfterResizeRow(this, e);
			}
		}
		protected internal virtual void OnBeforeFreezeRowCol(RowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && BeforeFreezeColumn != null)
			{
				// Same column-then-row dispatch for freezing. The caller reads Cancel from the
				// args it passed in.
				BeforeFreezeColumn(this, e);
			}
			if (e.Row > -1 && BeforeFreezeRow != null)
			{
				BeforeFreezeRow(this, e);
			}
		}
		protected internal virtual void OnAfterFreezeRowCol(RowColEventArgs e)
		{
			// clip?
			if (e.Col > -1 && AfterFreezeColumn != null)
			{
				AfterFreezeColumn(this, e);
			}
			if (e.Row > -1 && AfterFreezeRow != null)
			{
				AfterFreezeRow(this, e);
			}
		}
		protected internal virtual void OnBeforeSelChange()
		{
			// Reached through OnGridChanged when the model reports BeforeSelChange. It reads the
			// pending old and new ranges the selection handler stored and leaves its verdict in
			// SelHandler._selCancel.
			CellRange oldRange = SelHandler._oldRange;
			CellRange newRange = SelHandler._newRange;
			// Reset before any event is raised, so a cancel from an earlier change can't carry
			// over.
			SelHandler._selCancel = false; // user may not cancel

			// row/col -> LeaveCell
			if (oldRange.r1 != newRange.r1 || oldRange.c1 != newRange.c1)
			{
				// LeaveCell fires as soon as the Row/Col corner moves, before BeforeRowColChange
				// runs. It still fires if that handler then cancels.
				if (LeaveCell != null)
				{
					LeaveCell(this, new EventArgs());
				}
				if (BeforeRowColChange != null)
				{
					RangeEventArgs e = new RangeEventArgs(oldRange, newRange);
					BeforeRowColChange(this, e);
					SelHandler._selCancel = e.Cancel;
				}
			}
				
			// A cancel on the row/col change returns here, so BeforeSelChange is never raised for
			// a change the user blocked.
			if (SelHandler._selCancel)
			{
				return;
			}

			// Only the RowSel/ColSel corner is compared here. Going from (1,1)-(5,5) to
			// (2,2)-(5,5) moves only the Row/Col corner, so only the row/col events fire.
			if (oldRange.r2 != newRange.r2 || oldRange.c2 != newRange.c2)
			{
				if (BeforeSelChange != null)
				{
					RangeEventArgs e = new RangeEventArgs(oldRange, newRange);
					BeforeSelChange(this, e);
					SelHandler._selCancel = e.Cancel;
				}
			}
		} // OnBeforeSelChange

		/// <summary>
		/// Uses the same stored ranges as OnBeforeSelChange and does not read _selCancel. A Row/Col
		/// change raises EnterCell, RowColChange and AfterRowColChange in that order. A
		/// RowSel/ColSel change then raises SelChange and AfterSelChange.
		/// </summary>
		protected internal virtual void OnAfterSelChange()
		{
			CellRange oldRange = SelHandler._oldRange;
			CellRange newRange = SelHandler._newRange;

			// row/col -> EnterCell
			if (oldRange.r1 != newRange.r1 || oldRange.c1 != newRange.c1)
			{
				if (EnterCell != null)
				{
					EnterCell(this, new EventArgs());
				}
				if (RowColChange != null)
				{
					RowColChange(this, new EventArgs());
				}
				if (AfterRowColChange != null)
				{
					RangeEventArgs e = new RangeEventArgs(oldRange, newRange);
					AfterRowColChange(this, e);
				}
			}
				
			if (oldRange.r2 != newRange.r2 || oldRange.c2 != newRange.c2)
			{
				if (SelChange != null)
				{
					SelChange(this, new EventArgs());
				}
				if (AfterSelChange != null)
				{
					RangeEventArgs e = new RangeEventArgs(oldRange, newRange);
					AfterSelChange(this, e);
				}
			}
		} // OnAfterSelChange

		// can strt editing this cell?
		internal bool CanStartEdit(int row, int col)
		{
			// conditions that prevent editing
			if (!AllowEditing || _grid.IsBadRowCol(row, col))					return false;
			// Grid-level AllowEditing and IsBadRowCol are tested first and short-circuit the rest.
			// The Cols and Rows indexers are therefore only reached with indices that passed that
			// check.
			if (!Cols[col].AllowEditing || !Rows[row].AllowEditing)	return false;

			// allow user to cancel
			if (BeforeEdit != null)
			{
				// BeforeEdit is raised only when every flag allows editing, so handlers see only
				// cells that would otherwise be editable.
				RowColEventArgs e = new RowColEventArgs(row, col);
				BeforeEdit(this, e);
				if (e.Cancel)
				{
					return false;
				}
			}
			return true;
		} // CanStartEdit
		protected internal virtual void OnAfterEdit(int row, int col)
		{
			if (AfterEdit != null)
			{
				AfterEdit(this, new RowColEventArgs(row, col));
			}
		}
		protected internal virtual void OnSetupEditor(int row, int col)
		{
			if (SetupEditor != null)
			{
				SetupEditor(this, new RowColEventArgs(row, col));
			}
		}
		protected internal virtual void OnChangeEdit()
		{
			if (ChangeEdit != null)
			{
				ChangeEdit(this, new EventArgs());
			}
		}
		/// <summary>
		/// Button and combo notifications carry only row and column. Nothing flows back to the
		/// caller.
		/// </summary>
		protected internal virtual void OnCellButtonClick(int row, int col)
		{
			if (CellButtonClick != null)
			{
				CellButtonClick(this, new RowColEventArgs(row, col));
			}
		}
		protected internal virtual void OnComboDropDown(int row, int col)
		{
			if (ComboDropDown != null)
			{
				ComboDropDown(this, new RowColEventArgs(row, col));
			}
		}
		protected internal virtual void OnComboCloseUp(int row, int col)
		{
			if (ComboCloseUp != null)
			{
				ComboCloseUp(this, new RowColEventArgs(row, col));
			}
		}
		/// <summary>
		/// The edit handler gets the handler's Handled flag back. It gets false when nobody
		/// subscribes.
		/// </summary>
		protected internal virtual bool OnKeyUpEdit(int row, int col, KeyEventArgs e)
		{
			if (KeyUpEdit != null)
			{
				KeyEditEventArgs args = new KeyEditEventArgs(row, col, e);
				KeyUpEdit(this, args);
				return args.Handled;
			}
			return false;
		}
		protected internal virtual bool OnKeyDownEdit(int row, int col, KeyEventArgs e)
		{
			if (KeyDownEdit != null)
			{
				KeyEditEventArgs args = new KeyEditEventArgs(row, col, e);
				KeyDownEdit(this, args);
				return args.Handled;
			}
			return false;
		}
		protected internal virtual bool OnKeyPressEdit(int row, int col, KeyPressEventArgs e)
		{
			if (KeyPressEdit != null)
			{
				KeyPressEditEventArgs args = new KeyPressEditEventArgs(row, col, e);
				KeyPressEdit(this, args);
				return args.Handled;
			}
			return false;
		}
		/// <summary>
		/// Returns the handler's Cancel, so true means do not start. The cell is invalidated after
		/// the handler runs, so anything the handler changed in it gets repainted.
		/// </summary>
		protected internal virtual bool OnStartEdit(int row, int col)
		{
			if (StartEdit != null)
			{
				RowColEventArgs e = new RowColEventArgs(row, col);
				StartEdit(this, e);
				Invalidate(row, col);
				return e.Cancel;
			}
			return false;
		}
		/// <summary>
		/// Returns true to reject the edit. With no subscriber the answer is simply !valid.
		/// Otherwise the args start with Cancel = !valid, so the handler sees the built-in verdict
		/// and can reverse it either way; its final Cancel is returned.
		/// </summary>
		protected internal virtual bool OnValidateEdit(int row, int col, bool valid)
		{
			// even if only to validate
			if (ValidateEdit == null)
			{
				return !valid;
			}

			// The args carry the check value the cell would move to next. For example, a Checked
			// cell reports Unchecked, and a cell without a check box reports None.
			CheckEnum chk = GetNextCheckValue(row, col);
			ValidateEditEventArgs e = new ValidateEditEventArgs(row, col, chk);

			// cancel validation if not valid
			e.Cancel = !valid;

			// avoid recursive calls
			if (_validating)	return true;
			// A call that arrives while a ValidateEdit handler is still running returns true
			// (reject) without raising the event again. The flag is set only around the handler
			// call.
			_validating = true;

			// call user delegate
			ValidateEdit(this, e);
			_validating = false;

			// return combined validation
			return e.Cancel;
		}
		/// <summary>
		/// Shorthand for the case where built-in validation already passed.
		/// </summary>
		internal bool OnValidateEdit(int row, int col)
		{
			return OnValidateEdit(row, col, true);
		}
		protected internal virtual void OnDataRefresh(ListChangedEventArgs e)
		{
			if (AfterDataRefresh != null)	AfterDataRefresh(this, e);
		}
		protected internal virtual void OnCellChanged(int row, int col)
		{
			if (CellChanged != null)
			{
				CellChanged(this, new RowColEventArgs(row, col));
			}
		}
		protected internal virtual void OnBeforeCollapse(int row)
		{
			if (BeforeCollapse == null)	return;
			// The args use the tree's column rather than a caller-given one. The handler's Cancel
			// is copied into the tree's _cancel field, and with no subscriber that field is not
			// written.
			RowColEventArgs e = new RowColEventArgs(row, _grid._tree.Column);
			BeforeCollapse(this, e);
			_grid._tree._cancel = e.Cancel;
		}
		protected internal virtual void OnAfterCollapse(int row)
		{
			if (AfterCollapse == null)	return;
			RowColEventArgs e = new RowColEventArgs(row, _grid._tree.Column);
			AfterCollapse(this, e);
		}
		/// <summary>
		/// handled is a value parameter, so the handler's answer decides only whether to throw
		/// here. With no subscriber the exception is thrown only when the caller passed false.
		/// SetDataInternal passes true, so failed writes are silent unless a handler clears
		/// Handled.
		/// </summary>
		protected internal virtual void OnGridError(int row, int col, Exception exception, bool handled)
		{
			if (GridError != null)
			{
				GridErrorEventArgs e = new GridErrorEventArgs(row, col, exception, handled);
				GridError(this, e);
				handled = e.Handled;
			}
			if (!handled)
			{
				throw exception;
			}
		}
		#endregion

	#region public properties
		//----------------------------------------------------------------
		// public properties
		[Browsable(false)]
		public override String Text
		{ get { return base.Text; } set { base.Text = value; } }

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("CellStyle", "Gets or sets the style used to show a cell.")]
		public CellStyle GetCellStyle(int row, int col)
		{
			// Returns null when the model has no style for the cell. Any other result is a new
			// CellStyle wrapper, so two calls give two different wrapper objects.
			// GetCellStyleDisplay gives the style actually used for drawing.
			C1.Win.C1FlexGrid.Util.Styles.Style s = _grid.GetCellStyle(row, col);
			if (s == null)
			{
				return null;
			}
			return new CellStyle(s);
		}
		public void SetCellStyle(int row, int col, CellStyle newStyle)
		{
			// A null argument is handed to the model as a null style.
			C1.Win.C1FlexGrid.Util.Styles.Style s = newStyle == null? null: newStyle._style;
			_grid.SetCellStyle(row, col, s);
		}
		public CellStyle GetCellStyleDisplay(int row, int col)
		{
			// Goes through this control's GetStyleDisplay, so the result includes the search,
			// highlight and focus overlays, not only the model's style.
			C1.Win.C1FlexGrid.Util.Styles.Style s = GetStyleDisplay(row, col);
			return new CellStyle(s);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("GetCellImage", "Gets or sets the image in a grid cell.")]
		public Image GetCellImage(int row, int col)
		{
			return _grid.GetCellImage(row, col);
		}
		public void SetCellImage(int row, int col, Image newImage)
		{
			_grid.SetCellImage(row, col, newImage);
		}
		//----------------------------------------------------------------
		internal AllowResizingEnum _allowResizing;
		[C1.Util.Localization.C1Description("AllowResizing", "Allow the user to resize rows and/or columns with the mouse.")]
		[DefaultValue(AllowResizingEnum.Columns)]
		[Browsable(true)]
		[Category("Behavior")]
		public AllowResizingEnum AllowResizing
		{
			set
			{
				// Only stored here; no repaint is needed because the setting affects mouse
				// behavior, not appearance.
				_allowResizing = value;
			}
			get
			{
				return _allowResizing;
			}
		}
		//----------------------------------------------------------------
		internal AllowFreezingEnum _allowFreezing;
		[C1.Util.Localization.C1Description("AllowFreezing", "Allow the user to freeze rows and/or columns with the mouse.")]
		[DefaultValue(AllowFreezingEnum.None)]
		[Browsable(true)]
		[Category("Behavior")]
		public AllowFreezingEnum AllowFreezing
		{
			set
			{
				_allowFreezing = value;
			}
			get
			{
				return _allowFreezing;
			}
		}
		//----------------------------------------------------------------
		internal AllowDraggingEnum _allowDragging;
		[C1.Util.Localization.C1Description("AllowDragging", "Allow the user to drag rows and/or columns.")]
		[DefaultValue(AllowDraggingEnum.Columns)]
		[Browsable(true)]
		[Category("Behavior")]
		public AllowDraggingEnum AllowDragging
		{
			set
			{
				_allowDragging = value;
			}
			get
			{
				return _allowDragging;
			}
		}
		//----------------------------------------------------------------
		internal HighLightEnum _highLight;
		[C1.Util.Localization.C1Description("HighLight", "Gets or sets when to highlight selected cells.")]
		[DefaultValue(HighLightEnum.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		public HighLightEnum HighLight
		{
			set
			{
				// An unchanged value returns without repainting. Any change repaints the whole
				// control, because highlighting can apply to every selected cell.
				if (_highLight == value)							return;
				_highLight = value;
				this.Invalidate();
			}
			get
			{
				return _highLight;
			}
		}
		//----------------------------------------------------------------
		internal FocusRectEnum _focusRect;
		[C1.Util.Localization.C1Description("FocusRect", "Gets or sets the type of focus rectangle to display.")]
		[DefaultValue(FocusRectEnum.Light)]
		[Browsable(true)]
		[Category("Appearance")]
		public FocusRectEnum FocusRect
		{
			set
			{
				if (_focusRect == value)							return;
				_focusRect = value;
				// Only the cursor cell draws a focus rectangle, so only that cell is invalidated.
				Invalidate(SelHandler.GetCursor());
			}
			get
			{
				return _focusRect;
			}
		}
		//----------------------------------------------------------------
		internal bool _allowEditing;
		[C1.Util.Localization.C1Description("AllowEditing", "Allow the user to edit grid contents.")]
		[DefaultValue(true)]
		[Browsable(true)]
		[Category("Behavior")]
		public bool AllowEditing
		{
			set
			{
				_allowEditing = value;
			}
			get
			{
				return _allowEditing;
			}
		}
		//----------------------------------------------------------------
		internal ShowButtonsEnum _showButtons;
		[C1.Util.Localization.C1Description("ShowButtons", "Draw combo buttons on cells without the cursor.")]
		[DefaultValue(ShowButtonsEnum.WithFocus)]
		[Browsable(true)]
		[Category("Appearance")]
		public ShowButtonsEnum ShowButtons
		{
			set
			{
				// Stores and repaints even when the value is the same, since buttons can appear on
				// any cell.
				_showButtons = value;
				this.Invalidate();
			}
			get
			{
				return _showButtons;
			}
		}
		//----------------------------------------------------------------
		internal bool _showCursor;
		[C1.Util.Localization.C1Description("ShowCursor", "Show DB-style cursor on fixed column.")]
		[DefaultValue(false)]
		[Browsable(true)]
		[Category("Appearance")]
		public bool ShowCursor
		{
			set
			{
				_showCursor = value;
				this.Invalidate();
			}
			get
			{
				return _showCursor;
			}
		}
		//----------------------------------------------------------------
		internal bool _showSort;
		[C1.Util.Localization.C1Description("ShowSort", "Show sorting glyph (triangle) on the headers of sorted columns.")]
		[DefaultValue(true)]
		[Browsable(true)]
		[Category("Appearance")]
		public bool ShowSort
		{
			set
			{
				// Sort glyphs are drawn in DrawCellBase on header row 0, so a full repaint shows
				// or hides them.
				_showSort = value;
				this.Invalidate();
			}
			get
			{
				return _showSort;
			}
		}
		//----------------------------------------------------------------
		internal AllowSortingEnum _allowSorting;
		[C1.Util.Localization.C1Description("AllowSorting", "Allow the user to sort columns by clicking on the header cell.")]
		[DefaultValue(AllowSortingEnum.SingleColumn)]
		[Browsable(true)]
		[Category("Behavior")]
		public AllowSortingEnum AllowSorting
		{
			set
			{
				_allowSorting = value;
				this.Invalidate();
			}
			get
			{
				return _allowSorting;
			}
		}
		//----------------------------------------------------------------
		internal bool _extendLastCol;
		[C1.Util.Localization.C1Description("ExtendLastCol", "Determines whether the last column should be extended to fill the control.")]
		[DefaultValue(false)]
		[Browsable(true)]
		[C1.Util.Localization.C1Category("Layout")]
		public bool ExtendLastCol
		{
			set
			{
				// ExtendLastCol changes cell rectangles and hit-testing (GetCellRectDisplay,
				// GetCellAt), so every change repaints.
				if (_extendLastCol == value)						return;
				_extendLastCol = value;
				this.Invalidate();
			}
			get
			{
				return _extendLastCol;
			}
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("Row", "Gets or sets the row that contains the cursor.")]
		public int Row
		{
			// Setting Row selects the single cell (value, Col), so any extended selection
			// collapses. The Col setter works the same way with (Row, value).
			set { Select(value, this.Col); }
			// The getters return corners of the stored selection as is. RowSel and ColSel can
			// therefore be smaller than Row and Col; Selection gives the normalized form.
			get { return SelHandler._range.r1; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("Col", "Gets or sets the column that contains the cursor.")]
		public int Col
		{
			set { Select(this.Row, value); }
			get { return SelHandler._range.c1; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("RowSel", "Gets or sets the last row in the current selection.")]
		public int RowSel
		{
			// Keeps Row and Col and moves only the far corner, without scrolling it into view
			// (show is false).
			set { ExtendSelection(value, this.ColSel, false); }
			get { return SelHandler._range.r2; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("ColSel", "Gets or sets the last column in the current selection.")]
		public int ColSel
		{
			set { ExtendSelection(this.RowSel, value, false); }
			get { return SelHandler._range.c2; }
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Rows", "Row collection.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(true)]
		[C1.Util.Localization.C1Category("Layout")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public RowCollection Rows
		{
			// Rows, Cols, Styles and Tree are all read from the current model. They follow the
			// model if DataSource swaps in another one.
			get { return _grid._rows; }
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Cols", "Column collection.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(true)]
		[C1.Util.Localization.C1Category("Layout")]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public ColumnCollection Cols
		{
			get { return _grid._cols; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("LeftCol", "Gets or sets the first visible column in the scrollable area.")]
		public int LeftCol
		{
			set
			{
				// The target is clamped to the first scrollable column (after fixed and frozen)
				// and to the last column. With no scrollable column the value stays below c1 and
				// the setter does nothing.
				int c1 = this.Cols.Fixed + this.Cols.Frozen;
				if (value < c1)				value = c1;
				if (value >= this.Cols.Count)	value = this.Cols.Count - 1;
				if (value < c1)				return;

				// Scroll offset is the pixel distance from the first scrollable column, capped at
				// the scroll-bar range. For example, lefts 60 and 360 give 300; with a cap of 250,
				// ScrollPosition.X becomes -250, since content scrolled left is stored as a
				// negative value.
				int pos = this.Cols[value].Left - this.Cols[c1].Left;
				int max = ScrollBarHorz.Maximum - this.ClientRectangle.Width + 1;
				if (pos > max)				pos = max;
				ScrollPosition = new Point(-pos, ScrollPosition.Y);
			}
			// Reads the cached _viewRange, so it reflects the scroll position as of the last
			// UpdateViewRange call.
			get { return _viewRange.c1; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("TopRow", "Gets or sets the first visible row in the scrollable area.")]
		public int TopRow
		{
			set
			{
				// Vertical counterpart of LeftCol, clamped to the first scrollable row and capped
				// by the vertical scroll bar.
				int r1 = Rows.Fixed + Rows.Frozen;
				if (value < r1)					value = r1;
				if (value >= this.Rows.Count)	value = this.Rows.Count - 1;
				if (value < r1)					return;

				int pos = Rows[value].Top - Rows[r1].Top;
				int max = ScrollBarVert.Maximum - this.ClientRectangle.Height + 1;
				if (pos > max)				pos = max;
				ScrollPosition = new Point(ScrollPosition.X, -pos);
			}
			get { return _viewRange.r1; }
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("RightCol", "Gets the last visible column in the scrollable area.")]
		public int RightCol { get { return this._viewRange.c2; } }
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("BottomRow", "Gets the last visible row in the scrollable area.")]
		public int BottomRow { get { return _viewRange.r2; } }
		#endregion

	#region public methods

		//----------------------------------------------------------------
		// public methods
		[C1.Util.Localization.C1Description("SetData", "Stores a value in the grid.")]
		public virtual bool SetData(int row, int col, object data, bool coerce)
		{
			return SetDataInternal(row, col, data, coerce);
		}
		public virtual bool SetData(CellRange rg, object data, bool coerce)
		{
			// Normalizes first, so the loops run from the smaller bounds to the larger. For
			// example, (3,2)-(1,1) becomes (1,1)-(3,2) and six cells are written. Every cell is
			// attempted even after a failure, and the result is false if any write failed.
			bool ok = true;
			rg.Normalize();
			for (int r = rg.r1; r <= rg.r2; r++)
			{
				for (int c = rg.c1; c <= rg.c2; c++)
				{
					if (!SetDataInternal(r, c, data, coerce))
					{
						ok = false;
					}
				}
			}

			return ok;
		}
		public virtual bool SetData(int row, int col, object data)
		{
			// Overloads without a coerce argument coerce by default.
			return SetData(row, col, data, true);
		}
		public virtual bool SetData(CellRange rg, object data)
		{
			return SetData(rg, data, true);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("GetData", "Gets a value from the grid.")]
		public virtual object GetData(int row, int col)
		{
			// Raw value from the model. GetDataDisplay returns the formatted string instead.
			return _grid.GetData(row, col);
		}
		public virtual object GetData(int row, string colName)
		{
			return GetData(row, Cols[colName].Index);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("GetDataDisplay", "Gets a formatted value from the grid.")]
		public virtual string GetDataDisplay(int row, int col)
		{
			return _grid.GetDataDisplay(row, col);
		}
		public virtual string GetDataDisplay(int row, string colName)
		{
			return GetDataDisplay(row, Cols[colName].Index);
		}
	
		//----------------------------------------------------------------
		// selection properties and methods
		[Category("Behavior")]
		[DefaultValue(SelectionModeEnum.Default)]
		[Browsable(true)]
		[C1.Util.Localization.C1Description("SelectionMode", "Gets or sets the grid selection mode.")]
		public SelectionModeEnum SelectionMode
		{
			set
			{
				// The mode lives in the model's selection handler. Binding DataSource to another
				// grid therefore also takes on that grid's selection mode.
				SelHandler.SelectionMode = value;
			}
			get
			{
				return SelHandler.SelectionMode;
			}
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Select", "Select a cell or range.")]
		public void Select(CellRange rg, bool show)
		{
			// Every public Select overload ends here, and the model's selection handler applies
			// the range and the show flag.
			SelHandler.Select(this, rg, show);
		}
		public void Select(CellRange rg)
		{
			Select(rg, true);
		}
		public void Select(int row, int col, int rowSel, int colSel, bool show)
		{
			// row and col become the Row/Col corner; rowSel and colSel become the far corner.
			Select(new CellRange(_grid, row, col, rowSel, colSel), show);
		}
		public void Select(int row, int col, int rowSel, int colSel)
		{
			Select(row, col, rowSel, colSel, true);
		}
		public void Select(int row, int col, bool show)
		{
			Select(row, col, row, col, show);
		}
		public void Select(int row, int col)
		{
			Select(row, col, true);
		}
		/// <summary>
		/// Points carry X = column and Y = row, the reverse of the (row, col) argument order used
		/// elsewhere. GetCellAt returns points in this form.
		/// </summary>
		internal void Select(Point pt, bool show)
		{
			Select(pt.Y, pt.X, show);
		}
		internal void Select(Point pt)
		{
			Select(pt, true);
		}
		internal void ExtendSelection(int row, int col, bool show)
		{
			// Keeps the current Row/Col corner and moves only the far corner to (row, col).
			CellRange rg = SelHandler.GetRange();
			Select(rg.r1, rg.c1, row, col, show);
		}
		internal void ExtendSelection(Point cell, bool show)
		{
			ExtendSelection(cell.Y, cell.X, show);
		}
		internal void SelectList(int row, int col, bool select, RowCollection selRows)
		{
			SelHandler.SelectList(this, row, col, select, selRows);
		}
		internal bool HasCursor()
		{
			return SelHandler.HasCursor();
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Sort", "Sort columns or ranges.")]
		public virtual void Sort(SortFlags order, int col)
		{
			// Call trace: the range overload shows the glyph at -1, the two-column overload at
			// col, and this overload at col again. The last call decides where the glyph ends up.
			Sort(order, col, col);
			ShowSortAt(order, col);
		}
		public virtual void Sort(SortFlags order, int col1, int col2)
		{
			// Sorts every non-fixed row, from Rows.Fixed to the last row, over columns col1
			// through col2.
			Sort(order, new CellRange(_grid, Rows.Fixed, col1, Rows.Count-1, col2));
			ShowSortAt(order, col1);
		}
		public virtual void Sort(SortFlags order, CellRange rg)
		{
			_grid.Sort(order, rg);
			ShowSortAt(order, -1);
		}
		public virtual void Sort(int index, int count, IComparer compare)
		{
			_grid.Sort(index, count, compare);
			// Comparer sorts pass SortFlags.None and -1 to ShowSortAt, since no column order
			// applies.
			ShowSortAt(SortFlags.None, -1);
		}
		public virtual void Sort(IComparer compare)
		{
			// index and count are row positions. With one fixed row and ten rows, this sorts
			// starting at row 1, nine rows in all.
			_grid.Sort(Rows.Fixed, Rows.Count - Rows.Fixed, compare);
			ShowSortAt(SortFlags.None, -1);
		}
		[C1.Util.Localization.C1Description("ShowSortAt", "Shows the sorting symbol on a column header.")]
		public void ShowSortAt(SortFlags order, int col)
		{
			_grid.ShowSortAt(order, col);
		}

		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("Selection", "Returns the selected range (Row, Col, RowSel, ColSel) in normalized form.")]
		public virtual CellRange Selection
		{
			get
			{
				// Normalized so each lower bound is at most the upper one. For example, Row 5, Col
				// 3, RowSel 2, ColSel 1 gives (2,1)-(5,3). Use Row and Col or CursorCell when the
				// anchor matters.
				CellRange rg = SelHandler.GetRange();
				rg.Normalize();
				return rg;
			}
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("CursorCell", "Returns the anchor point of the selected range (Row, Col).")]
		public virtual CellRange CursorCell
		{
			get
			{
				// Collapses the selection to its anchor cell by copying the Row/Col corner over
				// the far corner.
				CellRange rg = SelHandler.GetRange();
				rg.r2 = rg.r1;
				rg.c2 = rg.c1;
				return rg;
			}
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("ShowCell", "Scroll a cell into view.")]
		public virtual void ShowCell(int row, int col)
		{
			// if visible, nothing to do
			if (col > _viewRange.c1 && col < _viewRange.c2 &&
				row > _viewRange.r1 && row < _viewRange.r2)
			{
				// Strict comparisons send cells on the first or last visible row or column through
				// the calculation below. That leaves ScrollPosition unchanged when the cell
				// already fits.
				return;
			}

			// get cell rectangle and desired one
			Rectangle rc = GetCellRectDisplay(row, col);
			// rc is where the cell is drawn now, unclipped. rcPos is where it should be drawn, and
			// the scroll offset moves by the difference between them.
			Rectangle rcPos = rc;
			Rectangle rcClient = ClientRectangle;

			// scroll horizontally to make column visible
			int c1 = this.Cols.Fixed + this.Cols.Frozen;
			// Fixed and frozen columns never scroll, so only scrollable ones are adjusted. The
			// cell is first pulled left so its right edge meets the client edge, then pushed right
			// so it starts after the frozen area; for cells wider than the scroll area the second
			// rule wins.
			if (col >= c1)
			{
				int left = Cols[c1].Left;
				if (rcPos.Right > rcClient.Right)		rcPos.X -= rcPos.Right - rcClient.Right;
				if (rcPos.X < left)						rcPos.X = left;
			}

			// scroll vertically to make row visible
			int r1 = Rows.Fixed + Rows.Frozen;
			if (row >= r1)
			{
				int top = Rows[r1].Top;
				if (rcPos.Bottom > rcClient.Bottom)		rcPos.Y -= rcPos.Bottom - rcClient.Bottom;
				if (rcPos.Y < top)						rcPos.Y = top;
			}

			// update scroll position if necessary
			if (rcPos.X != rc.X || rcPos.Y != rc.Y)
			{
				// For example, client right 400 and a cell at X 380, width 60 gives rcPos.X 340.
				// ScrollPosition.X then drops by 40.
				Point pt = this.ScrollPosition;
				pt.Offset(rcPos.X - rc.X, rcPos.Y - rc.Y);
				this.ScrollPosition = pt;
			}
		} // ShowCell

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Invalidate", "Invalidate a cell or range.")]
		public void Invalidate(int row, int col)
		{
			Invalidate(new CellRange(_grid, row, col));
		}
		public void Invalidate(int row1, int col1, int row2, int col2)
		{
			Invalidate(new CellRange(_grid, row1, col1, row2, col2));
		}
		public virtual void Invalidate(CellRange rg)
		{
			// Nothing is invalidated while Redraw is off.
			if (!this.Redraw) return;

			// combine cell rectangles to get invalidation rectangle
			Rectangle rc1 = GetCellRectDisplay(rg.r1, rg.c1);
			// The area invalidated is the union of the two corner cells' unclipped rectangles, so
			// it spans every cell between them.
			if (!rg.IsSingleCell)
			{
				Rectangle rc2 = GetCellRectDisplay(rg.r2, rg.c2);
				rc1 = Rectangle.Union(rc1, rc2);
			}
			base.Invalidate(rc1);
		}
		internal void Invalidate(Point pt)
		{
			Invalidate(new CellRange(_grid, pt.Y, pt.X));
		}

		//----------------------------------------------------------------
		// style properties
		[C1.Util.Localization.C1Description("Styles", "Style collection.")]
		[Category("Appearance")]
		[RefreshProperties(RefreshProperties.Repaint)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(true)]
		[TypeConverter(typeof(ExpandableObjectConverter))]
		public CellStyleCollection Styles
		{
			// Styles live in the model, so painting always uses the current model's styles.
			get { return _grid._styles; }
		}

		//----------------------------------------------------------------
		// searching
		[C1.Util.Localization.C1Description("AutoSearch", "Gets or sets whether the grid will automatically search for items as the user types.")]
		[DefaultValue(AutoSearchEnum.None)]
		[Browsable(true)]
		[Category("Behavior")]
		public AutoSearchEnum AutoSearch
		{
			set
			{
				// AutoSearch and AutoSearchDelay are kept by the keyboard handler. GetStyleDisplay
				// shows the Search style on the cursor cell while a search is active.
				_kbdHandler.AutoSearch = value;
			}
			get
			{
				return _kbdHandler.AutoSearch;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("AutoSearchDelay", "Gets or sets the delay (in seconds) before the AutoSearch buffer is cleared.")]
		[DefaultValue(1.0)]
		[Browsable(true)]
		[Category("Behavior")]
		public double AutoSearchDelay
		{
			set
			{
				_kbdHandler.AutoSearchDelay = value;
			}
			get
			{
				return _kbdHandler.AutoSearchDelay;
			}
		}

		//----------------------------------------------------------------
		// key actions
		[C1.Util.Localization.C1Description("KeyActionEnter", "Gets or sets the action to be performed when the Enter key is pressed.")]
		[DefaultValue(KeyActionEnum.MoveDown)]
		[Browsable(true)]
		[Category("Behavior")]
		public KeyActionEnum KeyActionEnter
		{
			set
			{
				// Writes straight into the keyboard handler's field, which is consulted when Enter
				// is pressed.
				_kbdHandler._actionEnter = value;
			}
			get
			{
				return _kbdHandler._actionEnter;
			}
		}
		[C1.Util.Localization.C1Description("KeyActionTab", "Gets or sets the action to be performed when the Tab key is pressed.")]
		[DefaultValue(KeyActionEnum.None)]
		[Browsable(true)]
		[Category("Behavior")]
		public KeyActionEnum KeyActionTab
		{
			set
			{
				_kbdHandler._actionTab = value;
			}
			get
			{
				return _kbdHandler._actionTab;
			}
		}

		//----------------------------------------------------------------
		// general
		[C1.Util.Localization.C1Description("CellButtonImage", "Gets or sets the image to be used in cell buttons.")]
		[DefaultValue(null)]
		[Browsable(true)]
		[Category("Appearance")]
		public virtual Image CellButtonImage
		{
			set
			{
				// Stored on the model. DrawCell renders this image on pop-up buttons, and the text
				// "..." when it is null.
				_grid.ButtonImage = value;
			}
			get
			{
				return _grid.ButtonImage;
			}
		}
		//----------------------------------------------------------------
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("MouseRow", "Gets the row under the cursor.")]
		public virtual int MouseRow
		{
			get
			{
				// Converts the screen mouse position to client coordinates and hit-tests with
				// fixed cells allowed. Any negative result becomes -1; MouseCol does the same for
				// columns.
				Point pt = PointToClient(MousePosition);
				pt = GetCellAt(pt.X, pt.Y, true);
				if (pt.Y >= 0)
				{
					return pt.Y;
				}
				return -1;
			}
		}

        //----------------------------------------------------------------
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[C1.Util.Localization.C1Description("MouseCol", "Gets the column under the cursor.")]
		public virtual int MouseCol
		{
			get
			{
				Point pt = PointToClient(MousePosition);
				pt = GetCellAt(pt.X, pt.Y, true);
				if (pt.X >= 0)
				{
					return pt.X;
				}
				return -1;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("HitTest", "Gets information about the control at a specified point on the screen.")]
		public HitTestInfo HitTest(int x, int y)
		{
			return _mouseHandler.HitTest(x, y);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("GetCellRect", "Gets the bounding rectangle for a cell.")]
        public Rectangle GetCellRect(int row, int col, bool show)
        {
            // With show true the cell is scrolled into view first, so the clipped rectangle
            // returned matches the new scroll position.
            if (show)
				ShowCell(row, col);
			return GetCellRectDisplay(row, col, true, true);
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("FindRow", "Finds a row that contains a given string.")]
		public virtual int FindRow(String strFind, int rowStart, int col, 
			bool caseSensitive, bool fullMatch, bool wrap)
		{
			return _grid.FindRow(strFind, rowStart, col, caseSensitive, fullMatch, wrap);
		}
		public virtual int FindRow(Object objFind, int rowStart, int col, bool wrap)
		{
			return _grid.FindRow(objFind, rowStart, col, wrap);
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Redraw", "Gets or sets whether the control should display its contents.")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[Category("Behavior")]
		public new bool Redraw
		{
			set
			{
				// The flag lives in the model. Both accessors tolerate a null model, and reading
				// then gives false, so layout and paint code returns early until _grid is set.
				if (_grid != null)				_grid.Redraw = value;
			}
			get
            {
				return _grid == null ? false : _grid.Redraw;
            }
		}
		
		//----------------------------------------------------------------
		internal DrawModeEnum _drawMode;
		[C1.Util.Localization.C1Description("DrawMode", "Specifies whether the control should fire the OwnerDrawCell event.")]
		[DefaultValue(DrawModeEnum.Normal)]
		[Category("Behavior")]
		public DrawModeEnum DrawMode
		{
			set
			{
				// A change repaints everything, so OwnerDrawCell starts or stops being raised for
				// every visible cell.
				if (_drawMode == value)								return;
				_drawMode = value;
				this.Invalidate();
			}
			get
			{
				return _drawMode;
			}
		}

		//----------------------------------------------------------------
		// clip
		[C1.Util.Localization.C1Description("ClipSeparators", "Gets or sets the characters to be used as separators in Clip strings.")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string ClipSeparators
		{
			set
			{
				// Must be exactly two distinct characters. AddItem splits on the first one, so
				// with "|;" the text "a|b" fills two cells.
				if (value == null || value.Length != 2 || value[0] == value[1])
				{
					throw new ArgumentException("ClipSeparators must be a string with two distinct characters.");
				}
				_grid._clipSeparators = value;
			}
			get
			{
				return _grid._clipSeparators;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Clip", "Gets or sets the contents of the selected range.")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string Clip
		{
			set
			{
				// Writes the text into the raw selection range.
				_grid.SetClipRange(SelHandler.GetRange(), value, false);
			}
			get
			{
				// In ListBox mode the text comes from the selected rows rather than from the
				// rectangular range.
				if (this.SelectionMode == SelectionModeEnum.ListBox)
				{
					return _grid.GetClipSelRows(false);
				}
				else
				{
					return _grid.GetClipRange(SelHandler.GetRange(), false);
				}
			}
		}

		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Clear", "Clears the contents of the control.")]
		public void Clear(ClearFlags clear, CellRange rg)
		{
			_grid.Clear(clear, rg);
		}
		public void Clear(ClearFlags clear, int row1, int col1, int row2, int col2)
		{
			Clear(clear, new CellRange(_grid, row1, col1, row2, col2));
		}
		public void Clear(ClearFlags clear, int row, int col)
		{
			Clear(clear, new CellRange(_grid, row, col, row, col));
		}
		public void Clear(ClearFlags clear)
		{
			// Covers the whole grid, fixed cells included, from (0,0) to the last row and column.
			Clear(clear, new CellRange(_grid, 0, 0, Rows.Count-1, Cols.Count-1));
		}
		public void Clear()
		{
			Clear(ClearFlags.All);
		}

		//----------------------------------------------------------------
		// editing
		[C1.Util.Localization.C1Description("GetCellRange", "Returns a CellRange object that can be used to manipulate a range of cells.")]
		public CellRange GetCellRange(int row, int col)
		{
			return new CellRange(_grid, row, col);
		}
		public CellRange GetCellRange(int row1, int col1, int row2, int col2)
		{
			return new CellRange(_grid, row1, col1, row2, col2);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("Editor", "Returns a reference to the cell editor control that is currently active.")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Control Editor
		{
			// Null when no editor is open. Painting, focus handling and CellHasButton test it to
			// tell whether editing is in progress.
			get { return EditHandler._editor; }
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("ComboList", "Gets or sets the list of items to be used by the drop-down editor.")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string ComboList
		{
			set
			{
				// Empty strings are stored as null, so the getter never returns an empty string.
				// EditMask follows the same rule.
				_grid._comboList = (value != null && value.Length > 0)? value: null;
			}
			get
			{
				return _grid._comboList;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("EditMask", "Gets or sets the mask to be used by the editor.")]
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string EditMask
		{
			set
			{
				_grid._editMask = (value != null && value.Length > 0)? value: null;
			}
			get
			{
				return _grid._editMask;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("StartEditing", "Start editing a cell.")]
		internal virtual bool StartEditing(int row, int col, char key, bool force)
		{
			// Selects the cell with show set to true before the edit handler starts, so the editor
			// opens on the current cell.
			this.Select(row, col, true);
			return EditHandler.StartEditing(row, col, key, force);
		}
		public virtual bool StartEditing(int row, int col, char key)
		{
			// Public overloads pass force as true. The shortest form uses '\r' as the starting
			// key.
			return StartEditing(row, col, key, true);
		}
		public bool StartEditing(int row, int col)
		{
			return StartEditing(row, col, '\r');
		}
		public bool StartEditing()
		{
			return StartEditing(this.Row, this.Col);
		}
		public bool FinishEditing(bool cancel)
		{
			// OnMouseDown drops the click when this returns false.
			return EditHandler.FinishEditing(cancel);
		}
		public bool FinishEditing()
		{
			return FinishEditing(false);
		}
		internal virtual bool StartEditing(int row, int col, Point ptMouse, bool dblClick)
		{
			return EditHandler.StartEditing(row, col, ptMouse, dblClick);
		}
		
		//----------------------------------------------------------------
		// tree
		[C1.Util.Localization.C1Category("Layout")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(true)]
		[C1.Util.Localization.C1Description("Tree", "Controls the appearance of the grid tree (outline column).")]
		public GridTree Tree
		{
			get { return _grid._tree; }
		}

		//----------------------------------------------------------------
		// data binding
        [TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), RefreshProperties(RefreshProperties.Repaint), DefaultValue(""), Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("Data"), C1.Util.Localization.C1Description("DataMember", "The member of the data source that is bound to the grid.")]
        public string DataMember
		{
			set
			{
				_grid.SetDataMember(this, value);
			}
			get
			{
				return _grid.GetDataMember();
			}
		}
        [TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), DefaultValue(null), Category("Data"), C1.Util.Localization.C1Description("DataSource", "The data source that is bound to the grid.")]
        public object DataSource
		{
			// A grid or GridModel value makes this control share that model: data, styles,
			// selection and tree all come with it. Any other value is handed to the model's own
			// binding code.
			set
			{
				// setting grid to another grid?
				if (value is C1FlexGridBase || value is GridModel)
				{
					// prevent rebinding to self
					GridModel grid = (value is C1FlexGridBase)? ((C1FlexGridBase)value)._grid: 
						(GridModel)value;
					// Assigning the current model returns at once, leaving the event subscription
					// as it is.
					if (grid == _grid)				return;

					// create new grid if necessary
					if (grid == null)
					{
						// A source grid whose own model is null gets a new default model instead.
						grid = new GridModel(50, 10, 1, 1); 
					}

					// rebind event
					if (_grid != null)				_grid.OnGridChanged -= new GridChangedEventHandler(OnGridChanged);
					// The change handler moves from the old model to the new one, so only the
					// current model reaches OnGridChanged. Removing with a new delegate instance
					// works because delegates compare by target and method.
					_grid = grid;
					if (_grid != null)				_grid.OnGridChanged += new GridChangedEventHandler(OnGridChanged);

					// update view
					this.SetScrollSize();
					return;
				}

				// not grid, so bind to data (C1FlexGridModel will deal with it)
				_grid.SetDataSource(this, value);
			}
			get
			{
				return _grid.GetDataSource();
			}
		}
        [EditorBrowsable(EditorBrowsableState.Never), C1.Util.Localization.C1Description("SetDataBinding", "Set DataSource and DataMember properties."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public void SetDataBinding(Object dataSource, string dataMember)
		{
			_grid.SetDataBinding(this, dataSource, dataMember);
		}

		//----------------------------------------------------------------
		internal bool _autoResize;
		[C1.Util.Localization.C1Description("AutoResize", "Gets or sets whether column widths are automatically adjusted when data is loaded.")]
		[DefaultValue(true)]
		[Category("Data")]
		public bool AutoResize
		{
			set
			{
				_autoResize = value;
			}
			get
			{
				return _autoResize;
			}
		}

		//----------------------------------------------------------------
		// statistics
		[C1.Util.Localization.C1Description("Aggregate", "Gets Aggregate statistics for cell ranges.")]
		public double Aggregate(AggregateEnum function, CellRange rg, AggregateFlags flags)
		{
			return _grid.Aggregate(function, rg, flags);
		}
		public double Aggregate(AggregateEnum function, AggregateFlags flags)
		{
			// Uses the normalized selection. In ListBox mode both row bounds are set to -1 before
			// the model computes the result.
			CellRange rg = this.Selection;
			if (this.SelectionMode == SelectionModeEnum.ListBox)
			{
				rg.r1 = rg.r2 = -1; // all selected rows
			}
			return Aggregate(function, rg, flags);
		}
		public double Aggregate(AggregateEnum function, int r1, int c1, int r2, int c2, AggregateFlags flags)
		{
			CellRange rg = new CellRange(_grid, r1, c1, r2, c2);
			return Aggregate(function, rg, flags);
		}
		public double Aggregate(AggregateEnum function, CellRange rg)
		{
			return Aggregate(function, rg, AggregateFlags.None);
		}
		public double Aggregate(AggregateEnum function)
		{
			return Aggregate(function, AggregateFlags.None);
		}
		public double Aggregate(AggregateEnum function, int r1, int c1, int r2, int c2)
		{
			return Aggregate(function, r1, c1, r2, c2, AggregateFlags.None);
		}

		//----------------------------------------------------------------
		// subtotals
		[C1.Util.Localization.C1Description("Subtotal", "Group and total rows based on cell contents.")]
		public void Subtotal(AggregateEnum function, int level, 
			int groupFrom, int groupTo, int totalOn, string caption)
		{
			_grid.Subtotal(function, level, groupFrom, groupTo, totalOn, caption);
		}
		public void Subtotal(AggregateEnum function, int level, 
			int groupOn, int totalOn, string caption)
		{
			// groupFrom is 0 when the group column is itself fixed, and otherwise the first
			// non-fixed column. For example, with one fixed column, groupOn 3 gives 1 and groupOn
			// 0 gives 0. A groupOn of -1 first gives 0 and is then overridden to -1.
			int groupFrom = (groupOn < Cols.Fixed)? 0: Cols.Fixed;
			if (groupOn == -1)
			{
				groupFrom = -1;
			}
			Subtotal(function, level, groupFrom, groupOn, totalOn, caption);
		}
		public void Subtotal(AggregateEnum function, int level, int groupOn, int totalOn)
		{
			int groupFrom = (groupOn < Cols.Fixed)? 0: Cols.Fixed;
			if (groupOn == -1)
			{
				groupFrom = -1;
			}
			Subtotal(function, level, groupFrom, groupOn, totalOn, null);
		}
		public void Subtotal(AggregateEnum function)
		{
			// Passes -1 for level, group bounds and total column, with no caption.
			Subtotal(function, -1, -1, -1, -1, null);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("SubtotalPosition", "Gets or sets whether subtotals (node rows) appear above or below the data.")]
		[DefaultValue(SubtotalPositionEnum.AboveData)]
		[Category("Behavior")]
		public SubtotalPositionEnum SubtotalPosition
		{
			set
			{
				_grid.SubtotalPosition = value;
			}
			get
			{
				return _grid.SubtotalPosition;
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("AddItem", "Adds a row to the grid.")]
		public void AddItem(string item)
		{
			AddItem(item, this.Rows.Count);
		}
		public void AddItem(string item, int index)
		{
			// The row is inserted even when item is null, leaving it empty. Otherwise the text is
			// split on the first ClipSeparators character and written from column 0, fixed columns
			// included, and pieces past the last column are dropped.
			Rows.Insert(index);
			if (item == null) return;

			// For example, "a|b|c" with separator '|' on a two-column grid fills columns 0 and 1
			// and ignores "c".
			string[] items = item.Split(new char[] { ClipSeparators[0] });
			int count = Math.Min(items.Length, Cols.Count);
			for (int c = 0; c < count; c++)
			{
				this.SetData(index, c, items[c]);
			}
		}
		//----------------------------------------------------------------
		public void AddItem(Object[] items)
		{
			AddItem(items, this.Rows.Count, 0);
		}
		public void AddItem(Object[] items, int rowIndex, int colIndex)
		{
			Rows.Insert(rowIndex);
			for (int i = 0; i < items.Length; i++)
			{
				// Items are written starting at colIndex, and the loop stops at the last column.
				int cellIndex = colIndex + i;
				if (cellIndex >= Cols.Count)
					break;
				this.SetData(rowIndex, cellIndex, items[i], true);
			}
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("RemoveItem", "Removes a row from the grid.")]
		public void RemoveItem()
		{
			RemoveItem(this.Rows.Count - 1);
		}
		public void RemoveItem(int index)
		{
			Rows.Remove(index);
		}

		//----------------------------------------------------------------
		// save/load
		[C1.Util.Localization.C1Description("SaveGrid", "Saves the grid to a file.")]
		public void SaveGrid(string fileName, FileFormatEnum format, bool fixedCells, System.Text.Encoding encoding)
		{
			GridSaveLoad.SaveGrid(this, fileName, format, fixedCells, encoding);
		}
		public void SaveGrid(string fileName, FileFormatEnum format, bool fixedCells)
		{
			// Shorter overloads use ASCII encoding. The shortest also passes fixedCells as false;
			// LoadGrid's overloads follow the same pattern.
			GridSaveLoad.SaveGrid(this, fileName, format, fixedCells, System.Text.Encoding.ASCII);
		}
		public void SaveGrid(string fileName, FileFormatEnum format)
		{
			GridSaveLoad.SaveGrid(this, fileName, format, false, System.Text.Encoding.ASCII);
		}
		//----------------------------------------------------------------
		[C1.Util.Localization.C1Description("LoadGrid", "Loads a grid from a file.")]
		public void LoadGrid(string fileName, FileFormatEnum format, bool fixedCells, System.Text.Encoding encoding)
		{
			GridSaveLoad.LoadGrid(this, fileName, format, fixedCells, encoding);
		}
		public void LoadGrid(string fileName, FileFormatEnum format, bool fixedCells)
		{
			GridSaveLoad.LoadGrid(this, fileName, format, fixedCells, System.Text.Encoding.ASCII);
		}
		public void LoadGrid(string fileName, FileFormatEnum format)
		{
			GridSaveLoad.LoadGrid(this, fileName, format, false, System.Text.Encoding.ASCII);
		}
		#endregion

	#region internal stuff
		//----------------------------------------------------------------
		// internal stuff

		// main entry point for grid repaint triggers
		internal virtual void OnGridChanged(object sender, GridChangedEventArgs e)
		{
			switch (e.GridChangedType)
			{
				// Only repaints. Change types that affect sizes fall to default, which also
				// recomputes the scroll size.
				case GridChangedTypeEnum.RepaintGrid:
					if (Redraw)
						this.Invalidate();
					break;
				// Only the part of the changed columns that overlaps the visible range is
				// repainted, from the first non-fixed row to BottomRow. For example, columns 8 to
				// 9 while LeftCol..RightCol is 2..6 repaints nothing.
				case GridChangedTypeEnum.ColSelected:
					if (Redraw && e.c1 <= RightCol && e.c2 >= LeftCol)
						Invalidate(Rows.Fixed, e.c1, BottomRow, e.c2);
					break;
				// Same overlap test for rows, repainting from the first non-fixed column to
				// RightCol.
				case GridChangedTypeEnum.RowSelected:
					if (Redraw && e.r1 <= BottomRow && e.r2 >= TopRow)
						Invalidate(e.r1, Cols.Fixed, e.r2, this.RightCol);
					break;
				// After rows move or are added, the sort glyph is refreshed: by the data source
				// when bound, otherwise through ShowSortAt(SortFlags.None, 0). goto default then
				// resizes the scroll area and repaints.
				case GridChangedTypeEnum.RowMoved:
				case GridChangedTypeEnum.RowAdded:
					// make sure sorting glyphs are in the right place
					if (_grid.IsDataBound())
					{
						// bound grid
						_grid._dataSource.UpdateSortGlyph();
					}
					else
					{
						// unbound grid
						this.ShowSortAt(SortFlags.None, 0);
					}
                    goto default;
				// Selection notifications are forwarded without repainting here. OnBeforeSelChange
				// leaves its verdict in SelHandler.
				case GridChangedTypeEnum.BeforeSelChange:
					OnBeforeSelChange();
					break;
				case GridChangedTypeEnum.AfterSelChange:
					OnAfterSelChange();
					break;
				case GridChangedTypeEnum.EnsureVisible:
					ShowCell(e.r1, e.c1);
					break;
				case GridChangedTypeEnum.Select:
					Select(e.r1, e.c1);
					break;
				case GridChangedTypeEnum.BeforeCollapse:
					OnBeforeCollapse(e.r1);
					break;
				// Raises AfterCollapse, then continues into default to recompute the scroll size
				// and repaint.
				case GridChangedTypeEnum.AfterCollapse:
					OnAfterCollapse(e.r1);
                    goto default;
				// RepaintCell also raises CellChanged; RepaintRange only repaints. This case also
				// checks Visible, so a hidden grid still raises CellChanged but invalidates
				// nothing.
				case GridChangedTypeEnum.RepaintCell:
				case GridChangedTypeEnum.RepaintRange:
					// notify user of cell change
					if (e.GridChangedType == GridChangedTypeEnum.RepaintCell)
					{
						OnCellChanged(e.r1, e.c1);
					}

					// invalidate the changed cells
					if (Visible && Redraw)
					{
						// A negative starting column means whole rows, so columns 0 through the
						// last are invalidated.
						if (e.c1 < 0)
						{
                            Invalidate(e.r1, 0, e.r2, Cols.Count - 1);
						}
						else
						{
							Invalidate(e.r1, e.c1, e.r2, e.c2);
							// With ShowCursor on, column 0 carries the row-cursor triangle, so it
							// is repainted for the changed rows too.
							if (this.ShowCursor && Cols.Fixed > 0)
							{
                                Invalidate(e.r1, 0, e.r2, 0);
							}
						}
					}
					break;
				// Every other change type, and the cases that jump here, recompute the scroll size
				// and repaint, but only when Redraw is on.
				default:

					// update scroll info and show changes
					if (Redraw)
					{
						SetScrollSize();
						Invalidate();
					}
					break;
			}

			// notify user that grid changed
			if (this.GridChanged != null)
			{
				// Raised for every change type after the control has reacted, including when
				// Redraw is off.
				GridChanged(this, e);
			}
		}

		// reinitialize view
		protected void InitView()
		{
			// Scroll is reset to the origin before sizes are recomputed, so UpdateViewRange works
			// from the top-left.
			ScrollPosition = new Point(0, 0);
			SetScrollSize();
            Invalidate();
		}
		
		//----------------------------------------------------------------
		// set AutoScroll size based on Grid's content
		protected virtual void SetScrollSize()
		{
			// Returns early while Redraw is off, leaving ScrollSize and _viewRange as they were.
			if (!Redraw)
			{
				return;
			}

			// scroll by one row or column at a time
			ScrollBarVert.SmallChange = Rows.DefaultSize;
			// An arrow click scrolls one default row height vertically, or half a default column
			// width horizontally. For example, 100 px columns scroll 50 px per click.
			ScrollBarHorz.SmallChange = Cols.DefaultSize/2;

			// get right/bottom
			System.Drawing.Size sz = new System.Drawing.Size(0, 0);
			// Content size is the right edge of the last column and the bottom of the last row,
			// fixed areas included. An empty collection leaves that dimension at 0.
			int count = Cols.Count;
			if (count > 0)
			{
				sz.Width = Cols[count-1].Right;
			}
			count = Rows.Count;
			if (count > 0)
			{
				sz.Height = Rows[count-1].Bottom;
			}
			ScrollSize = sz;

			// update page size calcs
			UpdateViewRange();
		}

		//----------------------------------------------------------------
		// auxiliary classes and methods
		internal GridSelHandler SelHandler { get { return _grid._selHandler; } }
		internal GridEditHandler EditHandler { get { return _editHandler; } }

		//----------------------------------------------------------------
		// general routines
		internal virtual System.Drawing.Point GetCellAt(int x, int y, bool fixedOK)
		{
			// Returns X = column and Y = row, with -1 for a miss. With fixedOK, fixed and frozen
			// items are tested first at their unscrolled positions. The rest are looked up at the
			// content position, found by subtracting the negative ScrollPosition: y 130 with
			// ScrollPosition.Y -200 looks up 330.
			int r, c;
			System.Drawing.Point pt = new System.Drawing.Point(-1, -1);

			// get row
			if (fixedOK)
			{
				int rowFixed = Rows.Fixed + Rows.Frozen;
                for (r = 0; r < rowFixed; r++)
				{
					if (Rows[r].Bottom > y)
					{
						pt.Y = r;
						break;
					}
				}
			}
			if (pt.Y < 0) pt.Y = Rows.GetItemAt(y - ScrollPosition.Y);

			// get column
			if (fixedOK)
			{
				int colFixed = Cols.Fixed + Cols.Frozen;
                for (c = 0; c < colFixed; c++)
				{
					if (Cols[c].Right > x)
					{
						pt.X = c;
						break;
					}
				}
			}
			if (pt.X < 0)
			{
				pt.X = Cols.GetItemAt(x - ScrollPosition.X);
				// With ExtendLastCol, a point to the right of all columns maps to the last visible
				// column, since that column is drawn stretched to the edge.
				if (pt.X < 0 && _extendLastCol && x > 0)
				{
					pt.X = Cols.GetLastVisible();
				}
			}

			// return row,col
			return pt;
		} // GetCellAt
		internal virtual System.Drawing.Point GetCellAt(int x, int y)
		{
			return GetCellAt(x, y, true);
		}
		//----------------------------------------------------------------
		internal virtual void MoveSelection(MoveCursorEnum move, bool extend)
		{
			// When extending, the far corner moves and Row/Col stays. Otherwise Row/Col moves and
			// the selection collapses onto it.
			CellRange rg = SelHandler.GetRange();       // current selection
			int row = extend ? rg.r2 : rg.r1;	// moving row
			int col = extend ? rg.c2 : rg.c1;	// moving col
			this.MoveSelection(move, extend, row, col);
		}
		//----------------------------------------------------------------
		internal virtual void MoveSelection(MoveCursorEnum move, bool extend, int row, int col)
		{
			switch (move)
			{
				// At the first visible column this wraps to the last visible column of the
				// previous row. At the first cell of the grid nothing changes.
				case MoveCursorEnum.CellPrev:
					{
						int newCol = Previous(Cols, col);
						if (newCol != col)
						{
							col = newCol;
						}
						else
						{
							int newRow = Previous(Rows, row);
							if (newRow != row)
							{
								row = newRow;
								col = Last(Cols);
							}
						}
					}
					break;
				// At the last visible column this wraps to the first visible column of the next
				// row. At the last cell nothing changes.
				case MoveCursorEnum.CellNext:
					{
						int newCol = Next(Cols, col);
						if (newCol != col)
						{
							col = newCol;
						}
						else
						{
							int newRow = Next(Rows, row);
							if (newRow != row)
							{
								row = newRow;
								col = First(Cols);
							}
						}
					}
					break;
				case MoveCursorEnum.CellUp:
					row = Previous(Rows, row);
					break;
				case MoveCursorEnum.CellDown:
					row = Next(Rows, row);
					break;
				case MoveCursorEnum.PageUp:
					row = PreviousPage(Rows, row, true);
					break;
				case MoveCursorEnum.PageDown:
					row = NextPage(Rows, row, true);
					break;
				case MoveCursorEnum.PageLeft:
					col = PreviousPage(Cols, col, false);
					break;
				case MoveCursorEnum.PageRight:
					col = NextPage(Cols, col, false);
					break;
				case MoveCursorEnum.HomeUp:
					row = First(Rows);
					break;
				case MoveCursorEnum.EndDown:
					row = Last(Rows);
					break;
				case MoveCursorEnum.HomeLeft:
					col = First(Cols);
					break;
				case MoveCursorEnum.EndRight:
					col = Last(Cols);
					break;
				// With no visible column to the left, the key goes to the tree's HandleKey, which
				// returns the row to select. CellRight does the same on the right edge.
				case MoveCursorEnum.CellLeft:
					{
						int c = Previous(Cols, col);
						if (c == col)
						{
							// collapse
							row = _grid._tree.HandleKey(row, MoveCursorEnum.CellLeft);
						}
						else
						{
							col = c;
						}
					}
					break;
				case MoveCursorEnum.CellRight:
					{
						int c = Next(Cols, col);
						if (c == col)
						{
							// expand
							row = _grid._tree.HandleKey(row, MoveCursorEnum.CellRight);
						}
						else
						{
							col = c;
						}
					}
					break;
			}

			// set selection
			CellRange rg;
			// Extending re-reads the stored range and replaces only the far corner, so the anchor
			// is kept whatever row and column were passed in.
			if (extend)
			{
				rg = SelHandler.GetRange();
				rg.r2 = row;
				rg.c2 = col;
			}
			else
			{
				rg = new CellRange(_grid, row, col);
			}
			SelHandler.Select(this, rg, true);
		} // MoveSelection

		//----------------------------------------------------------------
		// first visible item
		internal int First(RowColCollection coll)
		{
			// Starts at the first non-fixed item and skips hidden ones. If all are hidden it
			// returns Count, one past the end.
			int item = coll.Fixed;
			while (item < coll.Count && coll[item].SizeDisplay == 0)
			{
				item++;
			}
			return item;
		}
		//----------------------------------------------------------------
		// last visible item
		internal int Last(RowColCollection coll)
		{
			// Walks back from the end but stops at Fixed even if that item is hidden. With an
			// empty collection it returns -1.
			int item = coll.Count-1;
			while (item > coll.Fixed && coll[item].SizeDisplay == 0)
			{
				item--;
			}
			return item;
		}
		//----------------------------------------------------------------
		// previous visible item
		internal int Previous(RowColCollection coll, int item)
		{
			// Returns item itself when no visible item lies before it; fixed items are never
			// returned. Callers compare the result with item to detect the edge.
			for (int i = item-1; i >= coll.Fixed; i--)
			{
				if (coll[i].SizeDisplay > 0)
				{
					return i;
				}
			}
			return item;
		}
		//----------------------------------------------------------------
		// next visible item
		internal int Next(RowColCollection coll, int item)
		{
			// skip past "BadIndex" test which is < -1
			if (item < -1)
			{
				return item;
			}
			// Returns item unchanged when no visible item follows, the same edge rule as Previous.
			for (int i = item+1; i < coll.Count; i++)
			{
				if (coll[i].SizeDisplay > 0)
				{
					return i;
				}
			}
			return item;
		}
		//----------------------------------------------------------------
		// next page
		internal int NextPage(RowColCollection coll, int item, bool vertical)
		{
			// skip past "BadIndex" test which is < -1
			if (item < -1)
			{
				return item;
			}

			// get page size in pixels
			Rectangle rcSc = ScrollRectangle;
			// Page size is the height or width of ScrollRectangle, so fixed and frozen parts don't
			// count.
			int pageSize = vertical ? rcSc.Height : rcSc.Width;

			// traverse visible items to find next page
			int sum = 0;
			int pos = -1;
			// Display sizes are summed from item onward, and the item just before the one that
			// completes a page is the target. With page 100 and 20 px rows from item 10, the sum
			// reaches 100 at 14, giving 13. Math.Max keeps a single oversized row from moving the
			// target behind item.
			for (int i = item; i < coll.Count; i++)
			{
				sum += coll[i].SizeDisplay;
				if (sum >= pageSize)
				{
					pos = Math.Max(item, i - 1);
					break;
				}
			}

			// last page?
			if (pos < 0)
            {
                // If the remaining items don't fill a page, the last item is the target. It is
                // then stepped back over hidden items, but not past Fixed.
                pos = coll.Count - 1;
			}

			// fix if pointing at hidden items
			while (coll[pos].SizeDisplay == 0 && pos > coll.Fixed)
			{
				pos--;
			}
			return pos;
		}

		//----------------------------------------------------------------
		// previous page
		internal int PreviousPage(RowColCollection coll, int item, bool vertical)
		{
			// get page size in pixels
			Rectangle rcSc = ScrollRectangle;
			int pageSize = vertical ? rcSc.Height : rcSc.Width;

			// traverse visible items to find previous page
			int sum = 0;
			int pos = -1;
			// Mirror of NextPage walking back toward Fixed. With 20 px rows from 30 and page 100,
			// the sum reaches 100 at 26, giving 27; if less than a page remains, Fixed is used and
			// then stepped forward over hidden items.
			for (int i = item; i >= coll.Fixed; i--)
			{
				sum += coll[i].SizeDisplay;
				if (sum >= pageSize)
				{
					pos = Math.Min(item, i + 1);
					break;
				}
			}

			// first page?
			if (pos < 0)
			{
				pos = coll.Fixed;
			}

			// fix if pointing at hidden items
            while (coll[pos].SizeDisplay == 0 && pos < coll.Count - 1)
			{
				pos++;
			}
			return pos;
		}

		//----------------------------------------------------------------
		internal virtual int CheckNodeChildren(int row, int col, int level)
		{
			return _grid.CheckNodeChildren(row, level);
		}

		//----------------------------------------------------------------
		// grid-related properties

		// get the rectangle that corresponds to a cell in display coordinates
		// (rectangles may be empty if row/col are not visible)
		internal virtual System.Drawing.Rectangle GetCellRectDisplay(int row, int col, 
			bool clipHorz, bool clipVert)
		{
			// out of range: empty rectangle
			if (col >= Cols.Count || row >= Rows.Count)	return new System.Drawing.Rectangle(0, 0, 0, 0);

			// get client rectangle
			System.Drawing.Rectangle rcClient = ClientRectangle; 
			// Starts from the whole client rectangle, so an index of -1 keeps the full client
			// width or height. For example, row -1 with column 2 gives a rectangle as tall as the
			// control over column 2.
			System.Drawing.Rectangle rc = rcClient;

			// col == -1 means header
			if (col > -1)
			{
				// Column and row positions are unscrolled content coordinates. The scroll offset
				// is added below only for scrollable items.
				rc.X = Cols[col].Left;
				rc.Width = Cols[col].WidthDisplay;
			}

			// row == -1 means header
			if (row > -1)
			{
				rc.Y = Rows[row].Top;
				rc.Height = Rows[row].HeightDisplay;
			}

			// determine which cells are nailed down
			int rowFixed = Rows.Fixed + Rows.Frozen;
			int colFixed = Cols.Fixed + Cols.Frozen;

			// adjust non-fixed rows to scroll position
			if (row >= rowFixed)
			{
				// ScrollPosition is zero or negative. For example, a row whose Top is 300, at
				// ScrollPosition.Y -200, is drawn at y 100.
				rc.Y += ScrollPosition.Y;
			}

			// adjust non-fixed columns  to scroll position
			if (col >= colFixed)
			{
				rc.X += ScrollPosition.X;
			}

			// clip horizontally
            if (clipHorz)
			{
				// A scrolled cell partly under the frozen columns is trimmed to start at the first
				// scrollable column. For example, edge 80 with cell X 50 and width 60 becomes X
				// 80, width 30; a cell fully under it gets width 0.
				if (col >= colFixed)
				{
					int left = Cols[colFixed].Left;
					if (rc.X < left)
					{
						rc.Width -= left - rc.X;
						rc.X = left;
						if (rc.Width < 0)
						{
							rc.Width = 0;
						}
					}
				}
				// A cell past the right client edge is trimmed to end three pixels beyond it. For
				// example, client right 400 and cell right 450 reduces width by 47, leaving right
				// at 403; the vertical clip below does the same.
				if (rc.Right > rcClient.Right)
				{
					rc.Width -= rc.Right - rcClient.Right - 3;
				}
			}

			// clip vertically
            if (clipVert)
			{
				if (row >= rowFixed)
				{
					int top = Rows[rowFixed].Top;
					if (rc.Y < top)
					{
						rc.Height -= top - rc.Y;
						rc.Y = top;
						if (rc.Height < 0)
						{
							rc.Height = 0;
						}
					}
				}
				if (rc.Bottom > rcClient.Bottom)
				{
					rc.Height -= rc.Bottom - rcClient.Bottom - 3;
				}
			}

			// extend the last column?
			if (_extendLastCol && rc.Right < rcClient.Right)
			{
				// When the content ends before the right client edge, the last visible column is
				// widened to that edge. Any later column is moved just past the edge.
				int lastVisCol = Cols.GetLastVisible();
				if (col == lastVisCol)
				{
					rc.Width = rcClient.Right - rc.Left;
				}
				if (col > lastVisCol)
				{
					rc.X = rcClient.Right + 1;
				}
			}

			return rc;
		} // GetCellRectDisplay
		/// <summary>
		/// The two-argument form is unclipped and is used by Invalidate, ShowCell and DrawCell.
		/// GetCellRect and the editor use the clipped form.
		/// </summary>
		internal virtual Rectangle GetCellRectDisplay(int row, int col, bool clip)
		{
			return GetCellRectDisplay(row, col, clip, clip);
		}
		internal virtual System.Drawing.Rectangle GetCellRectDisplay(int row, int col)
		{
			return GetCellRectDisplay(row, col, false, false);
		}
		/// <summary>
		/// Clipped cell rectangle, limited to the scroll area unless the cell is frozen, then
		/// shifted by the tree indent when wider than 12 px. For example, indent 32 on X 10, width
		/// 100 gives X 42, width 68.
		/// </summary>
		internal virtual System.Drawing.Rectangle GetCellRectEditor(int row, int col)
		{
			// get clipped position/size of cell
			System.Drawing.Rectangle rc = GetCellRectDisplay(row, col, true, true);

			// if cell is frozen, don't clip to the scroll area
			if (!_grid.IsCellFrozen(row, col))
			{
				// intersect with scroll rectangle
				rc.Intersect(ScrollRectangle);
			}

			// indent cell to accomodate tree characters
			int indent = _grid._tree.GetCellIndent(row, col);
			if (indent > 0 && rc.Width > 12)
			{
				rc.X += indent;
				rc.Width -= indent;
			}
			return rc;
		} // GetCellRectEditor

		//----------------------------------------------------------------
		internal virtual bool ExtendCol(int col)
		{
			return _extendLastCol && col == Cols.GetLastVisible();
		}
		// rectangle for non-fixed cells
		internal virtual System.Drawing.Rectangle ScrollRectangle
		{
			get
			{
				// Client area minus the fixed and frozen rows and columns, starting at the End of
				// the last such item. For example, one fixed column with End 40 gives X 40 and
				// width reduced by 40.
				System.Drawing.Rectangle rc = ClientRectangle;
				RowColCollection cc = Cols;
				int frz = cc.Fixed + cc.Frozen;
				if (frz > 0)
				{
					rc.X = cc[frz-1].End;
					rc.Width -= rc.X;
				}
				cc = Rows;
				frz = cc.Fixed + cc.Frozen;
				if (frz > 0)
				{
					rc.Y = cc[frz-1].End;
					rc.Height -= rc.Y;
				}
				return rc;
			}
		}
		//----------------------------------------------------------------
		// nominal selection status (rectangle, etc.)
		internal virtual bool IsCellCursor(int row, int col)
		{
			return _grid.IsCellCursor(row, col);
		}
		//----------------------------------------------------------------
		internal virtual bool IsCellFixed(int row, int col)
		{
			return _grid.IsCellFixed(row, col);
		}
		//----------------------------------------------------------------
		// highlighted status (color as selected)
		internal virtual bool IsCellHighlighted(int row, int col)
		{
			// Fixed and unselected cells are never highlighted, and HighLight can turn
			// highlighting off entirely or tie it to focus. The cursor cell is left plain while a
			// focus rectangle shows or an editor is open, so GetStyleDisplay gives it the Focus
			// style instead.
			if (_grid.IsCellFixed(row, col))							return false;
			if (!_grid.IsCellSelected(row, col))							return false;
			if (this.HighLight == HighLightEnum.Never)					return false;
			if (this.HighLight == HighLightEnum.WithFocus && !this.Focused)	return false;
			if (_grid.IsCellCursor(row, col))
			{
				if (_focusRect != FocusRectEnum.None && this.Focused)	return false;
				if (this.Editor != null)							return false;
			}
			return true;
		}
		//----------------------------------------------------------------
		internal void MouseSort(int col)
		{
			// Nothing happens when there are no rows below the fixed ones.
			if (Rows.Count <= Rows.Fixed)							return;
			SortColEventArgs e = new SortColEventArgs(col, SortFlags.None);
			Column c = Cols[col];
			// Clicking a column other than the last mouse-sorted one, or one sorted descending,
			// sorts ascending. Clicking the same column while it is ascending sorts descending.
			// The expression sets one direction bit and clears the other.
			bool sortAsc = c != _grid._mouseSortCol || (c.Sort & SortFlags.Descending) != 0;
			e.Order = (e.Order | (sortAsc ? SortFlags.Ascending : SortFlags.Descending))
							   & (sortAsc ? ~SortFlags.Descending : ~SortFlags.Ascending);

			// notify user
			if (BeforeSort != null)
			{
				BeforeSort(this, e);
				// A handler can cancel, set Order to None, or sort on its own and set Handled. In
				// the last case only the glyph is shown, in the order it chose.
				if (e.Cancel || e.Order == SortFlags.None) return;
				if (e.Handled)
				{
					_grid.ShowSortAt(e.Order, col);
					return;
				}
			}

			// set up column
			int col1 = col;
			// In MultiColumn mode every column from the first non-fixed one through the clicked
			// column takes part, and those without an order become Ascending. For example,
			// clicking column 4 with one fixed column sorts on columns 1 through 4.
			if (this.AllowSorting == AllowSortingEnum.MultiColumn)
			{
				// sorting multiColumn
				col1 = Cols.Fixed;
				for (int i = Cols.Fixed; i < col; i++)
				{
					if (Cols[i].Sort == SortFlags.None)
					{
						Cols[i].Sort = SortFlags.Ascending;
					}
				}
			}
			// The clicked column's Sort holds the chosen order, which SortFlags.UseColSort reads
			// from each column.
			c.Sort = e.Order;

			// sort model
			if (_grid.IsDataBound())
			{
				// sort bound grid
				_grid._dataSource.Sort(SortFlags.UseColSort, col1, col);
			}
			else
			{
				// sort unbound grid; the glyph goes on the clicked column (the range puts it on col1)
				Sort(SortFlags.UseColSort, col1, col);
				ShowSortAt(SortFlags.UseColSort, col);
			}
			// Column -1 fails the horizontal test in ShowCell, so only the vertical position
			// changes, keeping the cursor row in view after the rows reorder.
			ShowCell(this.Row, -1);

			// notify user
			if (AfterSort != null)
			{
				// AfterSort receives the same args as BeforeSort, including any Order the handler
				// set.
				AfterSort(this, e);
			}
		} // MouseSort

		//----------------------------------------------------------------
		// save bounds of view range
		protected virtual void UpdateViewRange()
		{
			// Finds which scrollable rows and columns overlap ScrollRectangle: the item at the
			// scroll origin and the item at the far edge, in content coordinates. For example,
			// first scrollable row at Top 20 with ScrollPosition.Y -100 and height 200 gives
			// positions 120 and 320; a far edge past the content gives the last item.
			if (!this.Redraw || _grid == null) return;
			CellRange rg = new CellRange(_grid, -1, -1);

			int r1 = Rows.Fixed + Rows.Frozen;
			Rectangle rcClient = ScrollRectangle;
			if (r1 < Rows.Count)
			{
				int tp = Rows[r1].Top;
				int yp = tp - ScrollPosition.Y;
				rg.r1 = Rows.GetItemAt(yp);
				rg.r2 = Rows.GetItemAt(yp + rcClient.Height);
				if (rg.r2 < 0)				rg.r2 = Rows.Count - 1;
				// If the last row found is fixed, both bounds become the first scrollable row. The
				// column check below compares with the first scrollable column instead.
				if (rg.r2 < Rows.Fixed)		rg.r1 = rg.r2 = r1;
			}

			int c1 = Cols.Fixed + Cols.Frozen;
			if (c1 < Cols.Count)
			{
				int lf = Cols[c1].Left;
				int xp = lf - ScrollPosition.X;
				rg.c1 = Cols.GetItemAt(xp);
				rg.c2 = Cols.GetItemAt(xp + rcClient.Width);
				if (rg.c2 < 0)				rg.c2 = Cols.Count - 1;
				if (rg.c2 < c1)				rg.c1 = rg.c2 = c1;
			}

			_viewRange = rg;

			// keep editor in sync
			if (EditHandler.IsActive())
			{
				// While an editor is open, pending paint is flushed and the editor is moved to
				// follow its cell.
				Update();
				EditHandler.UpdatePosition();
			}
		}

		//----------------------------------------------------------------
		// protected methods

		protected override void OnResize(EventArgs e)
		{
            // The view range is recomputed before the base handler raises Resize, so Resize
            // handlers see the new RightCol and BottomRow.
            UpdateViewRange();
            base.OnResize(e);
		}

		// main painting routine
		protected override void OnPaint(PaintEventArgs e)
		{
			if (!Redraw)								return;
			base.OnPaint (e);

			DrawGrid(e);
		}
		protected override void OnPaintBackground(PaintEventArgs e)
		{
			// The background is painted only for transparent grids. Otherwise the cells and
			// DrawGrid's empty-area fill cover the client area.
			if (_grid._transparent && Redraw)
			{
				base.OnPaintBackground(e);
			}
		}

		//----------------------------------------------------------------
		// main painting routines
		
		internal void SetSkipBrush(Brush brush)
		{
		}
		/// <summary>
		/// Paint order: fixed and frozen rows first, then a clip exclusion over that band, then the
		/// visible scrollable rows, then the empty area right of and below the last cell. The
		/// exclusion keeps scrolled rows from painting over the fixed band.
		/// </summary>
		protected virtual void DrawGrid(PaintEventArgs e)
		{
			// nothing to draw if there are no cells (just paint the empty area)
			if (Rows.Count == 0 || Cols.Count == 0)
			{
				CellStyle es = Styles[CellStyleEnum.EmptyArea];
				e.Graphics.FillRectangle(es.BackColorBrush, this.ClientRectangle);
				return;
			}

			// draw fixed rows
			Rectangle rc;
			int rowFixed = Rows.Fixed + Rows.Frozen;
			for (int row = 0; row < rowFixed; row++)
			{
				if (Rows[row].HeightDisplay > 0)
				{
					DrawRow(e, row);
				}
			}

			// fix clip so we don't draw over the fixed cells
			if (rowFixed > 0 && rowFixed < Rows.Count)
			{
				// The excluded rectangle runs from the origin to the bottom of the last fixed row,
				// and across to the right edge of the last visible column minus one.
				int lastCol = RightCol < 0 ? Cols.Count-1 : RightCol;
				rc = GetCellRectDisplay(rowFixed-1, lastCol);
				rc.Width = rc.Right-1;
				rc.Height = rc.Bottom;
				rc.X = rc.Y = 0;

                ExcludeClip(e.Graphics, rc);
			}

			// draw non-fixed rows
			int r0 = rowFixed > TopRow ? rowFixed : TopRow;
			// Draws rows from the later of the first scrollable row and TopRow, through BottomRow
			// capped at the last row.
			int r1 = BottomRow < Rows.Count ? BottomRow : Rows.Count - 1;
			for (int row = r0; row <= r1; row++)
			{
				if (Rows[row].HeightDisplay > 0)
				{
					DrawRow(e, row);
				}
			}
			SetSkipBrush(null);

			// paint empty space after last column
			Rectangle rcClient = this.ClientRectangle;
            Rectangle rc0;
			// The last cell's unclipped rectangle marks where the content ends. With ExtendLastCol
			// the content counts as reaching the right edge, so only the bottom strip can be
			// filled.
			rc0 = GetCellRectDisplay(Rows.Count-1, Cols.Count-1);
			if (_extendLastCol)
			{
				rc0.Width = rcClient.Width - rc0.Left;
			}
			if (rc0.Right < rcClient.Right || rc0.Bottom < rcClient.Bottom)
			{
				// fill empty areas with background color & draw border
				CellStyle s = Styles[CellStyleEnum.EmptyArea];
				System.Drawing.Brush backBr = s.BackColorBrush;
				Brush borderBr = s.BorderBrush;
				// The right strip spans the full client height. When EmptyArea has a border brush,
				// a one-pixel line is drawn at its left edge down to the last row's bottom, and
				// the bottom strip gets a matching line.
				if (rc0.Right < rcClient.Right)
				{
					int dx = rcClient.Right - rc0.Right;
					e.Graphics.FillRectangle(backBr, rc0.Right, 0, dx, rcClient.Height);
					if (borderBr != null)
						e.Graphics.FillRectangle(borderBr, rc0.Right, 0, 1, rc0.Bottom+1);
				}
				if (rc0.Bottom < rcClient.Bottom)
				{
					int dy = rcClient.Bottom - rc0.Bottom;
					e.Graphics.FillRectangle(backBr, 0, rc0.Bottom, rcClient.Width, dy);
					if (borderBr != null)
						e.Graphics.FillRectangle(borderBr, 0, rc0.Bottom, rc0.Right, 1);
				}
			}
		} // DrawGrid

		//----------------------------------------------------------------
		// draw a row
		protected virtual void DrawRow(PaintEventArgs e, int row)
		{
			// Fixed and frozen columns are drawn first, then their area is excluded from the clip,
			// then only LeftCol through RightCol are drawn.
			if (Cols.Count == 0 || Rows[row].HeightDisplay == 0)	return;
			Rectangle rc = _grid.GetCellRect(row, 0);
            int rowFixed = Rows.Fixed + Rows.Frozen;
            if (row >= rowFixed)
            {
				rc.Y += ScrollPosition.Y;
			}

			// draw fixed cells
			int c;
			int colFixed = Cols.Fixed + Cols.Frozen;
			for (c = 0; c < colFixed; c++)
			{
				DrawCell(e, row, c);
			}

			// fix clip so we don't draw over the fixed cells
			if (colFixed > 0 && colFixed < Cols.Count)
			{
				rc = _grid.GetCellRect(row, 0);
				if (row >= rowFixed)
				{
					rc.Y += ScrollPosition.Y;
				}
				// The exclusion covers this row from x 0 to the left edge of the first scrollable
				// column.
				rc.Width = Cols[colFixed].Left;
				ExcludeClip(e.Graphics, rc);
			}

			// draw only the ones we can see!
			if (LeftCol > -1 && RightCol > -1)
			{
				for (c = LeftCol; c <= RightCol; c++)
				{
					DrawCell(e, row, c);
				}
			}
		} // DrawRow

		//----------------------------------------------------------------
		// draw a cell
		protected virtual int DrawCell(PaintEventArgs e, int row, int col)
		{
			// get display rectangle
			Rectangle rc = GetCellRectDisplay(row, col);
			// Cells starting past the right edge, empty rectangles and cells outside the paint
			// clip are skipped. The column passed in is returned either way.
			if (rc.Left > ClientRectangle.Right || rc.IsEmpty)	return col;
			if (!rc.IntersectsWith(e.ClipRectangle))			return col;

			// get data and image to display, paint the cell
			Image img;
			CheckEnum chk;
			// Text, image and check state come from the model. The style includes the search,
			// highlight and focus overlays.
			string str = GetDataDisplay(row, col, out img, out chk);
			C1.Win.C1FlexGrid.Util.Styles.Style s = GetStyleDisplay(row, col);
			DrawCell(e.Graphics, row, col, s, rc, str, img, chk);
			return col;
		} // DrawCell

		/// <summary>
		/// Draws, in order: the button, the check glyph, the body, the frozen-boundary lines and
		/// the focus rectangle. The focus rectangle therefore ends up on top.
		/// </summary>
		internal virtual void DrawCell(Graphics g, int row, int col, 
			C1.Win.C1FlexGrid.Util.Styles.Style s, Rectangle rc, string str, Image img, CheckEnum chk)
		{
			// check cursor cell
			bool isCursor = IsCellCursor(row, col);

			// check if we should draw buttons and glyphs
			if (this.CellHasButton(row, col) && this.CellHasEditor(row, col))
			{
                // get button rectangle and draw glyph
				Rectangle rcBtn;
				// CellHasEditor can raise BeforeEdit, so painting a cell whose button is visible
				// raises that event too.
				EditorTypeEnum eType = EditHandler.GetEditorType(row, col);
				ButtonState state = _flatStyle ? ButtonState.Flat : ButtonState.Normal;
				switch (eType)
				{
					case EditorTypeEnum.DropDown:

						// null editing cell (should be empty while editor is active)
						if (isCursor && this.Editor != null)
						{
							// While the editor is open on the cursor cell, its text and image are
							// cleared and no button is drawn, so nothing shows beneath the editor.
							str = null;
							img = null;
							break;
						}

						// The body is narrowed by the button width less one. For example, a 100 px
						// cell with a 16 px button leaves 85 px.
						rcBtn = EditHandler.GetButtonRect(rc);
						if (rcBtn.Width > 0)
						{
							System.Windows.Forms.ControlPaint.DrawComboButton(g, rcBtn, state);
                        }
              
						// leave on the left for borders
						rc.Width -= rcBtn.Width - 1;
						break;

                    case EditorTypeEnum.PopUp:
                    case EditorTypeEnum.PopEdit:
						// Pop-up buttons are plain push buttons showing CellButtonImage, or "..."
						// when it is null, through the shared button style.
						rcBtn = EditHandler.GetButtonRect(rc);
						if (rcBtn.Width > 0)
						{
                            System.Windows.Forms.ControlPaint.DrawButton(g, rcBtn, state);
							if (this.CellButtonImage != null)
							{
								_glyphStyle.Render(g, rcBtn, this.CellButtonImage);
							}
							else
							{
								_glyphStyle.Render(g, rcBtn, "...");
							}
						}
						rc.Width -= rcBtn.Width - 1;
						break;
				}
            }

			// build bitmaps to display checkboxes
			Image chkImg = GetCheckImage(chk);
			// Any check state but None replaces the cell image with its glyph. The text is dropped
			// only when the model shows the value as a check box; otherwise text and glyph appear
			// together.
			if (chkImg != null)
			{
				img = chkImg;
				if (_grid.ShowValueAsCheck(row, col))
				{
					str = null;
				}
			}

			// draw cell contents
			DrawCellBody(g, row, col, s, rc, str, img);

			// draw extra line at frozen boundaries (outside frozen cells)
			if (Rows.Frozen > 0 && row == Rows.Fixed + Rows.Frozen - 1)
			{
				// A one-pixel dark line runs along the bottom of the last frozen row and the right
				// edge of the last frozen column, inside the cell.
				g.FillRectangle(SystemBrushes.ControlDark, rc.X, rc.Bottom - 1, rc.Width + 1, 1);
			}
			if (Cols.Frozen > 0 && col == Cols.Fixed + Cols.Frozen - 1)
			{
				g.FillRectangle(SystemBrushes.ControlDark, rc.Right - 1, rc.Y, 1, rc.Height);
			}

			// draw focus rectangle in the current cell
			if (isCursor && _focusRect != FocusRectEnum.None && this.Focused && !IsCellFixed(row, col))
			{
				// get focus rectangle and adjust for indent
				rc = s.GetContentRectangle(rc);
				// The focus rectangle uses the style's content area. In tree cells it is narrowed
				// to the text area and shifted by the indent.
				int indent = _grid._tree.GetCellIndent(row, col);
                if (indent > 0 && rc.Width > 12)
				{
					rc = s.GetTextRectangle(rc, img);
					rc.X += indent;
					rc.Width -= indent;
				}

				switch (_focusRect)
				{
                    case FocusRectEnum.Light:
                        System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, rc);
                        break;
                    case FocusRectEnum.Heavy:
                        System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, rc);
                        rc.Inflate(-1, -1);
                        System.Windows.Forms.ControlPaint.DrawFocusRectangle(g, rc);
                        break;
                    case FocusRectEnum.Solid:
                        // Width and height drop by one because DrawRectangle with a one-pixel pen
                        // draws one pixel past the given size.
                        rc.Width -= 1;
                        rc.Height -= 1;
						Pen pen = new Pen(Styles.Highlight.BackColor);
						g.DrawRectangle(pen, rc);
						pen.Dispose();
						break;
                    case FocusRectEnum.Inset:
                        C1.Win.C1FlexGrid.Util.Win32.DrawBorder3D(g, rc, Border3DStyle.SunkenInner);
                        break;
					case FocusRectEnum.Raised:
						C1.Win.C1FlexGrid.Util.Win32.DrawBorder3D(g, rc, Border3DStyle.RaisedOuter);
						break;
				}
			}
		} // DrawCell
		
		//----------------------------------------------------------------
		// OwnerDraw cells
		internal virtual void DrawCellBody(Graphics g, int row, int col, C1.Win.C1FlexGrid.Util.Styles.Style s, Rectangle rc, string str, Image img)
		{
			// In OwnerDraw mode the handler receives a CellStyle wrapping the display style.
			// Handled skips all default drawing, and a changed style (_dirty) makes the args draw
			// the cell themselves; otherwise normal drawing follows.
			if (_drawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
			{
				// notify the user
				OwnerDrawCellEventArgs e = new OwnerDrawCellEventArgs(this, g, row, col, new CellStyle(s), rc, str, img);
				OwnerDrawCell(this, e);

				// done if the user drew the cell
				if (e.Handled)
				{
					return;
				}

				// if user modified the style and left cell body unchanged
				if (e._dirty)
				{
					e.DrawCell();
					return;
				}
			}

			// draw cell contents
			DrawCellBase(g, row, col, s, rc, str, img, DrawCellFlags.All);
		}
		/// <summary>
		/// Chooses one of five renderings, tested in order: button bar on header row 0 of a tree
		/// column, sort glyph, row cursor in column 0, tree node, or plain. Each special case adds
		/// to the Margins read from "Padding" before Render and subtracts the same amount
		/// afterwards.
		/// </summary>
		internal virtual void DrawCellBase(Graphics g, int row, int col,
			C1.Win.C1FlexGrid.Util.Styles.Style s, Rectangle rc, string str, Image img, DrawCellFlags flags)
		{
			// check if we'll draw the button/tree bars
			int indent = _grid._tree.TreeWidth(col);

			// tree style
			if (row == 0 && Rows.Fixed > 0 && indent > 0 &&
			   _grid._tree.IsFlagSet(TreeStyleFlags.ButtonBar))
			{
				_grid._tree.DrawButtonBar(g, s, rc, str, img);
				return;
			}

            // draw sorting symbol over right border
            if (_showSort && row == 0 && Rows.Fixed > 0 && 
                (Cols[col] == _grid._mouseSortCol) && 
                (rc.Width > 12 && rc.Height > 10))
            {
                // The glyph reserves its width plus 6 px at the right. For example, a 10 px glyph
                // reserves 16 px and is drawn in the last 16 px of the cell.
                SortFlags order = _grid._mouseSortCol.Sort;
                if ((order & (SortFlags.Ascending | SortFlags.Descending)) != 0)
                {
					// SortUp when the Ascending bit is set, otherwise SortDn.
					Bitmap glyph = (order & SortFlags.Ascending) != 0 ? (Bitmap)_glyphs[(int)GlyphEnum.SortUp] : (Bitmap)_glyphs[(int)GlyphEnum.SortDn];
					int w = glyph.Width + 6;

                    // render cell content leaving room for the glyph
					Margins m = (Margins)s.GetAttribute("Padding");
					m.Right += w;
					s.Render(g, rc, str, img, (C1.Win.C1FlexGrid.Util.Styles.RenderFlags)flags);
					m.Right -= w;

					// draw the glyph
					rc.X = rc.Right - w;
					rc.Width = w;
					C1.Util.CFGraphics.DrawImage(g, glyph, rc, Color.Red);
					return;
                }
            }

            // draw cursor in fixed column
            if (_showCursor && col == 0 && row == this.Row && Cols.Fixed > 0 && (rc.Width > 12 && rc.Height > 10))
            {
                // build the cursor
                _ptCursor[0].X = _ptCursor[1].X = 5;
                // Two points at x 5 lie five pixels above and below one pixel above the row's
                // middle, and the tip at x 10 sits at that height. The x values are fixed offsets
                // from the control's left edge, not from rc.
                _ptCursor[2].X = _ptCursor[0].X + 5;
                _ptCursor[2].Y = rc.Y + rc.Height / 2 - 1;
                _ptCursor[0].Y = _ptCursor[2].Y + 5;
                _ptCursor[1].Y = _ptCursor[2].Y - 5;

                // render cell content in shifted rectangle
                Margins m = (Margins)s.GetAttribute("Padding");
                // The content is moved 12 px right to clear the triangle.
                m.Left += 12;
                s.Render(g, rc, str, img, (C1.Win.C1FlexGrid.Util.Styles.RenderFlags)flags);
                m.Left -= 12;

                // paint the cursor
                Brush br = (Brush)s.GetAttribute("ForeColor");
                // The triangle is filled with the style's ForeColor attribute, read as a Brush.
                g.FillPolygon(br, _ptCursor);
                return;
            }

            // draw the tree nodes on column 0
            if (indent > 0 && rc.Width > 12)
            {
                // Rows with a node of level 0 or more get their content shifted by (level+1) times
                // Indent. For example, level 1 with Indent 16 shifts 32 px, leaving room for
                // DrawNode's lines.
                Node nd = Rows[row].Node;
                if (nd != null && nd.Level >= 0)
				{
					// shift rectangle to make room for tree
					int shift = (nd.Level+1) * _grid._tree.Indent;
					Margins m = (Margins)s.GetAttribute("Padding");
					m.Left += shift;
					s.Render(g, rc, str, img, (C1.Win.C1FlexGrid.Util.Styles.RenderFlags)flags);
					m.Left -= shift;

					// draw the tree bars, etc
					_grid._tree.DrawNode(this, g, rc, nd, row);
					return;
                }
            }

            // regular cell: render cell content
			s.Render(g, rc, str, img, (C1.Win.C1FlexGrid.Util.Styles.RenderFlags)flags);
		} // DrawCellBase

		//----------------------------------------------------------------
		internal bool CellHasEditor(int row, int col)
		{
			// check user properties, in data
			if (!AllowEditing || !Cols[col].AllowEditing || !Rows[row].AllowEditing)
			{
				return false;
			}
			// Same flag checks as CanStartEdit plus a fixed-cell test, but without IsBadRowCol, so
			// indices must already be valid. BeforeEdit is raised on each call, painting included.
			if (_grid.IsCellFixed(row, col))
			{
				return false;
			}
			if (this.BeforeEdit == null)
			{
				return true;
			}

			// user can stop edits by catching the BeforeEdit event
			RowColEventArgs e = new RowColEventArgs(row, col);
			this.BeforeEdit(this, e);
			return !e.Cancel;
		}
		//----------------------------------------------------------------
		internal bool CellHasButton(int row, int col)
		{
			// cursor cell?
			bool isCursor = this.IsCellCursor(row, col);

			// cursor in edit mode? (special case for dropdown child window -- don't want to show the button)
			bool isTextBox = (this.Editor is TextBox);
			// Any editor other than a TextBox on the cursor cell hides the button. Then Always
			// shows buttons on every cell, WithFocus only on the cursor cell, and WhenEditing only
			// on the cursor cell while its editor is a TextBox.
			if (isCursor && this.Editor != null && !isTextBox)
			{
				return false;
			}

			// check flags
			switch (_showButtons)
			{
				case ShowButtonsEnum.Always:
					return true;
				case ShowButtonsEnum.WithFocus:
					return isCursor;
				case ShowButtonsEnum.WhenEditing:
					return isCursor && isTextBox;
			}
			return false;
		}
		//----------------------------------------------------------------
		internal virtual C1.Win.C1FlexGrid.Util.Styles.Style GetStyleDisplay(int row, int col)
		{
			// Overlays are picked in priority order: Search (cursor cell during auto-search), then
			// Highlight, then Focus (cursor cell with focus). Each is parented to the cell's own
			// style.
			C1.Win.C1FlexGrid.Util.Styles.Style s = _grid.GetStyleDisplay(row, col);
			if (_kbdHandler.IsSearching() && IsCellCursor(row, col))
			{
				return _grid.GetStyle(CellStyleEnum.Search).SetParent(s, false);
			}
			if (IsCellHighlighted(row, col))
			{
				return _grid.GetStyle(CellStyleEnum.Highlight).SetParent(s, false);
			}
			if (IsCellCursor(row, col) && Focused)
			{
				return _grid.GetStyle(CellStyleEnum.Focus).SetParent(s, false);
			}
			return s;
		}

		//----------------------------------------------------------------
		// accessor for user-defined drawing
		internal string GetDataDisplay(int row, int col, out Image img, out CheckEnum chk)
		{
			return _grid.GetDataDisplay(row, col, out img, out chk);
		}
		//----------------------------------------------------------------
		// setting cell data
		internal bool SetDataInternal(int row, int col, object data, bool coerce)
		{
			// On failure the message names the value and column index, for example "Cannot assign
			// value 'abc' to column 3.". It is reported with handled true, so it is thrown only if
			// a GridError handler clears Handled.
			bool ok = _grid.SetData(row, col, data, coerce);
			if (!ok)
			{
				string msg = string.Format("Cannot assign value '{0}' to column {1}.", data, col);
				System.Exception exception = new System.ArgumentException(msg);
				OnGridError(row, col, exception, true);
			}
			return ok;
		}

		//----------------------------------------------------------------
		// check box support
		public virtual CheckEnum GetCellCheck(int row, int col)
		{
			return _grid.GetCellCheck(row, col);
		}
		public virtual void SetCellCheck(int row, int col, CheckEnum check)
		{
			// set new value
			_grid.SetCellCheck(row, col, check);
		}
		internal virtual void ToggleCellCheck(int row, int col, bool extend)
		{
			// get new check value
			CheckEnum chk = GetNextCheckValue(row, col);
			if (chk == CheckEnum.None)						return;

			// set item in row
			int c;
			// In ListBox mode, with the clicked row selected, every selected row's cell in this
			// column that has a check box gets the value. Here the variable c walks rows.
			if (extend && SelectionMode == SelectionModeEnum.ListBox && Rows[row].Selected)
			{
				for (c = Rows.Fixed; c < Rows.Count; c++)
				{
					if (Rows[c].Selected && GetCellCheck(c, col) != CheckEnum.None)
					{
						SetCellCheck(c, col, chk);
					}
				}
				return;
			}

			// set item in range
			CellRange rg = this.Selection;
			// Otherwise, when extending and the clicked cell lies in the normalized selection,
			// every checkable cell of the selection gets the value. For example, clicking a
			// Checked cell sets all of them to Unchecked.
			if (extend && SelectionMode != SelectionModeEnum.ListBox && rg.Contains(row, col))
			{
				for (int r = rg.r1; r <= rg.r2; r++)
				{
					for (c = rg.c1; c <= rg.c2; c++)
					{
						if (GetCellCheck(r, c) != CheckEnum.None)
						{
							SetCellCheck(r, c, chk);
						}
					}
				}
				return;
			}

			// set item in cell
			SetCellCheck(row, col, chk);
		} // ToggleCellCheck

		internal void ToggleCellCheck(int row, int col)
		{
			ToggleCellCheck(row, col, false);
		}
		//----------------------------------------------------------------
		// box glyphs
		internal CheckEnum GetNextCheckValue(CheckEnum chk)
		{
			// Two-state values toggle. Three-state values cycle Checked, Unchecked, Grayed and
			// back to Checked. Anything else, None included, gives None.
			switch (chk)
			{
				case CheckEnum.Checked:
					return CheckEnum.Unchecked;
				case CheckEnum.Unchecked:
					return CheckEnum.Checked;

				case CheckEnum.TSChecked:
					return CheckEnum.TSUnchecked;
				case CheckEnum.TSUnchecked:
					return CheckEnum.TSGrayed;
				case CheckEnum.TSGrayed:
					return CheckEnum.TSChecked;
			}
			return CheckEnum.None;
		}
		internal CheckEnum GetNextCheckValue(int row, int col)
		{
			return GetNextCheckValue(GetCellCheck(row, col));
		}
		internal Image GetCheckImage(CheckEnum chk)
		{
			// select glyph
			GlyphEnum gr = GlyphEnum.None;
			// Two- and three-state values share the Checked and Unchecked bitmaps; only TSGrayed
			// uses Grayed.
			switch (chk)
			{
				case CheckEnum.None:
					return null;
				case CheckEnum.Checked:
					gr = GlyphEnum.Checked;
					break;
				case CheckEnum.Unchecked:
					gr = GlyphEnum.Unchecked;
					break;

				case CheckEnum.TSChecked:
					gr = GlyphEnum.Checked;
					break;
				case CheckEnum.TSUnchecked:
					gr = GlyphEnum.Unchecked;
					break;
				case CheckEnum.TSGrayed:
					gr = GlyphEnum.Grayed;
					break;
			}

			// call
			return (Image)_glyphs[(int)gr];
		}

		//----------------------------------------------------------------
		// get rectangle for checkboxes/radio buttons
		internal System.Drawing.Rectangle GetCheckRect(int row, int col, C1.Win.C1FlexGrid.Util.Styles.Style s, System.Drawing.Rectangle rc)
        {
			// indent if needed
			int indent = _grid._tree.GetCellIndent(row, col);
			// Applies the same indent rule as the editor rectangle, then asks the style where the
			// Checked bitmap would be placed.
			if (indent > 0 && rc.Width > 12)
			{
				rc.X += indent;
				rc.Width -= indent;
			}

			// return image rectangle
			return s.GetImageRectangle(rc, (Image)_glyphs[(int)GlyphEnum.Checked]);
		}
		#endregion

	#region auto on everything
		//--------------------------------------------------------------------
		// AutoSizeCols - size columns to fit contents
		public virtual void AutoSizeCols(
			int row1, int col1,
			int row2, int col2,
			int extraSpace,
			AutoSizeFlags flags)
		{
			// Redraw is switched off while more than one column is sized and then set back to its
			// earlier value, so a Redraw that was already off stays off.
			bool redraw = Redraw;
			if (col1 != col2)
			{
				Redraw = false;
			}
			using (Graphics g = CreateGraphics())
			{
				AutoSizeCols(g, row1, col1, row2, col2, extraSpace, flags);
			}
			Redraw = redraw;
		} // AutoSizeCols
		public virtual void AutoSizeCols()
		{
			// Default extra space is 4 px per column. The AutoSizeRows overloads default to 0.
			AutoSizeCols(4);
		}
		public virtual void AutoSizeCols(int col1, int col2, int extraSpace)
		{
			AutoSizeCols(0, col1, Rows.Count-1, col2, extraSpace, AutoSizeFlags.IgnoreHidden);
		}
		public virtual void AutoSizeCols(int extraSpace)
		{
			AutoSizeCols(0, 0, Rows.Count-1, Cols.Count-1, extraSpace, AutoSizeFlags.IgnoreHidden);
		}
		public virtual void AutoSizeCol(int col)
		{
			AutoSizeCol(col, 4);
		}
		public virtual void AutoSizeCol(int col, int extraSpace)
		{
			AutoSizeCols(0, col, Rows.Count-1, col, extraSpace, AutoSizeFlags.IgnoreHidden);
		}

		//--------------------------------------------------------------------
		public virtual void AutoSizeRows(
			int row1, int col1,
			int row2, int col2,
			int extra,
			AutoSizeFlags flags)
		{
			using (Graphics g = CreateGraphics()) 
			{
				AutoSizeRows(g, row1, col1, row2, col2, extra, flags);
			}
		} // AutoSizeRows
		public virtual void AutoSizeRows()
		{
			AutoSizeRows(0, 0, Rows.Count-1, Cols.Count-1, 0, AutoSizeFlags.IgnoreHidden);
		}
		public virtual void AutoSizeRow(int row)
		{
			AutoSizeRows(row, 0, row, Cols.Count-1, 0, AutoSizeFlags.IgnoreHidden);
		}
		//--------------------------------------------------------------------
		internal virtual void AutoSizeCols(Graphics g, 
			int row1, int col1, int row2, int col2, int extra,
			AutoSizeFlags flags)
		{
			// Upper bounds are clamped to the last row and column. Lower bounds are used as given.
			if (row2 > Rows.Count-1) row2 = Rows.Count-1;
			if (col2 > Cols.Count-1) col2 = Cols.Count-1;

			bool ignoreHidden = ((flags & AutoSizeFlags.IgnoreHidden) != 0);
			bool sameSize = ((flags & AutoSizeFlags.SameSize) != 0);
			// Only cells with text or an image count, and the column's tree width is added; a
			// column with no content keeps its width. For example, 80 px of text, tree width 20
			// and extra 4 give 104. wMax resets per column unless SameSize, where it keeps the
			// largest across all.
			int wMax = -1;
			for (int c = col1; c <= col2; c++)
			{
				if (ignoreHidden && Cols[c].WidthDisplay == 0)						continue;
				int tree = _grid._tree.TreeWidth(c);

				// see how large the column should be
				int r;
				for (r = row1; r <= row2; r++)
				{
					if (ignoreHidden && Rows[r].HeightDisplay == 0)				continue;
					Image img;
					CheckEnum chk;
					string str = GetDataDisplay(r, c, out img, out chk);
					if (img != null || (str != null && str.Length > 0))
					{
						C1.Win.C1FlexGrid.Util.Styles.Style s = GetStyleDisplay(r, c);
						int wcell = s.GetWidth(g, str, img) + tree;
						if (wcell > wMax)
						{
							wMax = wcell;
						}
					}
				}

				// set cell width
				if (!sameSize && wMax > -1)
				{
					Cols[c].Width = wMax + extra;
					wMax = -1;
				}
			}

			// cells have same width: pick max of all
			if (sameSize && wMax > -1)
			{
				for (int c = col1; c <= col2; c++)
				{
					// With SameSize, every column from col1 to col2 gets the common width,
					// including columns skipped while measuring.
					Cols[c].Width = wMax + extra;
				}
			}
		} // AutoSizeCols
		
		//--------------------------------------------------------------------
		internal virtual void AutoSizeRows(Graphics g, 
			int row1, int col1, int row2, int col2, int extra,
			AutoSizeFlags flags)
		{
			if (row2 > Rows.Count-1) row2 = Rows.Count-1;
			if (col2 > Cols.Count-1) col2 = Cols.Count-1;

			bool ignoreHidden = ((flags & AutoSizeFlags.IgnoreHidden) != 0);
			bool sameSize = ((flags & AutoSizeFlags.SameSize) != 0);
			// Each cell's height is measured at its column's current display width. When both are
			// autosized, widths should therefore be set first.
			int hMax = -1;
			for (int r = row1; r <= row2; r++)
			{
				for (int c = col1; c <= col2; c++)
				{
					if (ignoreHidden && Cols[c].WidthDisplay == 0) continue;
					Image img;
					CheckEnum chk;
					string s = GetDataDisplay(r, c, out img, out chk);
					if (img != null || (s != null && s.Length > 0))
					{
						C1.Win.C1FlexGrid.Util.Styles.Style sty = GetStyleDisplay(r, c);
						int hCell = sty.GetHeight(g, Cols[c].WidthDisplay, s, img);
						if (hCell > hMax)
						{
							hMax = hCell;
						}
					}
				}

				// set row height
				if (!sameSize && hMax > -1)
				{
					int defSize = Rows.DefaultSize;
					int h = hMax + extra;
					// A height that doesn't exceed the default row size is stored as -1. For
					// example, default 18 with measured 15 plus extra 2 gives 17, stored as -1,
					// while 22 is kept.
					if (h <= defSize)
					{
						h = -1;
					}
					Rows[r].Height = h;
					hMax = -1;
				}
			}

			// rows have same height: pick max of all
			if (sameSize && hMax > -1)
			{
				int defSize = Rows.DefaultSize;
				int h = hMax + extra;
				if (h <= defSize)
				{
					h = -1;
				}
				for (int r = row1; r <= row2; r++)
				{
					Rows[r].Height = h;
				}
			}
		} // AutoSizeRows
		#endregion

	#region events
		//-------------------------------------------------------------------
		// deal with selection changing as focus changes (because of highlight colors)
		protected override void OnGotFocus(EventArgs e)
		{
			// changes in highlight color
			if (this.HighLight == HighLightEnum.WithFocus)
			{
				// With HighLight set to WithFocus the whole selection changes color, so everything
				// is repainted. Otherwise only the cursor cell changes, through its focus style
				// and rectangle.
				this.Invalidate();
			}
			else
			{
				this.Invalidate(this.SelHandler.GetCursor());
			}
            base.OnGotFocus (e);
		}
		/// <summary>
		/// Mouse state is reset first. The early return while the editor holds focus also skips
		/// base.OnLostFocus and the data-source notice, so LostFocus isn't raised for that
		/// hand-off.
		/// </summary>
		protected override void OnLostFocus(EventArgs e)
		{
			// deal with mouse cursors (may be stranded doing drag/resize)
			_mouseHandler.ResetMouse();

			// make sure we're still not editing
			// (because this may be called after the editor already got the focus)
			if (this.Editor != null && this.Editor.Focused)			return;

			// changes in highlight color
			if (this.HighLight == HighLightEnum.WithFocus)
			{
				this.Invalidate();
			}
			else
			{
				this.Invalidate(this.SelHandler.GetCursor());
			}

			// when the control loses the focus, notify data source
			// so it can clean up its event handlers
			if (_grid.IsDataBound())
			{
				_grid._dataSource.OnLostFocus();
			}
			base.OnLostFocus (e);
		}
		protected override void OnKeyUp(KeyEventArgs e)
		{
			// Remember the modifier keys from the last key event for code that reads _control and
			// _shift.
			_control = e.Control;
			_shift = e.Shift;
			base.OnKeyUp(e);
		}
		protected override void OnKeyDown(KeyEventArgs e)
		{
			_control = e.Control;
			_shift = e.Shift;

			// cancel drag/resize because we have the mouse
			_mouseHandler.CancelDragResize();

			// deal with special keys here
			base.OnKeyDown (e);
			// Base OnKeyDown raises KeyDown first, so a user handler that sets Handled stops grid
			// navigation. Any drag or resize in progress has already been cancelled.
			if (e.Handled)																	return;

			// let keyboard handler take a look
			if (_kbdHandler.OnKeyDown(e))
            {
				// When the keyboard handler acts, pending invalidations are painted at once.
				base.Update();
            }
		}
		/// <summary>
		/// Set only while a ValidateEdit handler runs (see OnValidateEdit).
		/// </summary>
		internal bool _validating = false;
		internal bool _control = false;
		internal bool _shift = false;
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (e.Handled) return;

			// let keyboard handler take a look
			_kbdHandler.OnKeyPress(e);
		}
		//-------------------------------------------------------------------
		DateTime _lastClick = DateTime.MinValue;
		/// <summary>
		/// _lastClick times left clicks for the double-click test in OnMouseDown. _cancelScroll
		/// silences OnScroll while a cancelled scroll is undone.
		/// </summary>
		private bool _cancelScroll = false;
		protected override void OnMouseDown(MouseEventArgs e)
		{
			// user can cancel the click
			bool cancel = false;
			// BeforeMouseDown runs before anything else. Cancelling it, or FinishEditing returning
			// false, releases capture and drops the click without raising MouseDown.
			if (this.BeforeMouseDown != null)
			{
				BeforeMouseDownEventArgs args = new BeforeMouseDownEventArgs(e);
                this.BeforeMouseDown(this, args);
				cancel = args.Cancel;
			}

			// eat left mouse downs if we are cancelling edits
			if (cancel || !this.FinishEditing())
            {
                base.Capture = false;
                return;
            }

			// focus on left clicks (and no cancel)
			if ((e.Button &  MouseButtons.Left) != 0)
			{
				// focus/no focus
                if (!Focused)                       base.Focus();

				// maintain double-click compatibility
				if ((DateTime.Now - _lastClick).TotalMilliseconds < C1.Util.SystemInformation.DoubleClickTime)
				{
					// Double clicks are detected from the time between left downs. The down is
					// handled, then the double click, and _lastClick is reset so a third click
					// starts a new pair.
					_mouseHandler.HandleDown(e);
					_mouseHandler.HandleDoubleClick();
					_lastClick = DateTime.MinValue;
				}
				else
				{
					_mouseHandler.HandleDown(e);
					_lastClick = DateTime.Now;
				}
			}
            // Only left clicks reach the mouse handler. Other buttons go straight to
            // base.OnMouseDown.
            base.OnMouseDown(e);
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			_mouseHandler.HandleMove(e);
			base.OnMouseMove (e);
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			_mouseHandler.HandleUp();
			base.OnMouseUp (e);
		}

		//-------------------------------------------------------------------
		// events
		protected override void OnScroll(ScrollBars sb)
		{
            // get old range
            CellRange rngOld = _viewRange;

            // update view range and notify user
            UpdateViewRange();
            // The old range is captured before UpdateViewRange, so BeforeScroll gets both the
            // previous and the new visible ranges.
            CellRange rngNew = _viewRange;

			// invalidate everything in scrolling area
			Rectangle rcInvali = this.ClientRectangle;
			// Horizontal scrolling repaints from the left of ScrollRectangle rightward, and
			// vertical scrolling from its top downward. Any other value repaints the whole client
			// area.
			if (sb == ScrollBars.Horizontal)
			{
				int left = this.ScrollRectangle.Left;
				rcInvali.X += left;
				rcInvali.Width -= left;
			}
			else if (sb == ScrollBars.Vertical)
			{
				int top = this.ScrollRectangle.Top;
				rcInvali.Y += top;
				rcInvali.Height -= top;
			}
			Invalidate(rcInvali);

			// notify user
			if (_cancelScroll)
			{
				// If setting TopRow or LeftCol below leads back here, this return keeps that
				// nested call from raising events.
				return;
			}
			if (BeforeScroll == null && AfterScroll == null)
			{
				return;
			}

			// create event args
			RangeEventArgs e = new RangeEventArgs(rngOld, rngNew);
			if (BeforeScroll != null)
			{
				BeforeScroll(this, e);
			}
			if (e.Cancel)
			{
				// stop scrolling if the user so desires
				_cancelScroll = true;
				// On cancel, the previous first row and column are restored and AfterScroll is not
				// raised.
				this.TopRow = rngOld.r1;
				this.LeftCol = rngOld.c1;
				_cancelScroll = false;
				return;
			}
			if (AfterScroll != null)
			{
				AfterScroll(this, e);
			}
		}
		//-------------------------------------------------------------------
		protected override void OnScrollTip(int newValue)
		{
			// don't do anything if the user is not interested
			if (BeforeScrollTip == null)						return;

			// can't do anything on empty grids
			if (Rows.Count <= Rows.Fixed)						return;

			// find tip point vertically
			int r1 = Rows.Fixed + Rows.Frozen;
			// The tip row is found at the middle of the first scrollable row plus the scroll
			// value, then moved down past hidden rows. For example, a row spanning 20 to 40 with
			// newValue 200 looks up position 230.
			if (r1 >= Rows.Count)								return;
			int yp = (Rows[r1].Top + Rows[r1].Bottom) / 2 + newValue;
			int row = Rows.GetItemAt(yp);
			while (row < Rows.Count-1 && Rows[row].HeightDisplay == 0)
			{
				row++;
			}
			
			// notify user
			RowColEventArgs e = new RowColEventArgs(row, this.LeftCol);
			BeforeScrollTip(this, e);
		}

		//-------------------------------------------------------------------
		// handle colors  in style change
		protected override void OnBackColorChanged(EventArgs e)
		{
			// Control colors are copied into the Normal style. The null check covers calls made
			// before the model exists.
			if (_grid != null)			Styles.Normal.BackColor = this.BackColor;
			base.OnBackColorChanged(e);
		}
		protected override void OnForeColorChanged(EventArgs e)
		{
			if (_grid != null)			Styles.Normal.ForeColor = this.ForeColor;
			base.OnForeColorChanged(e);
		}
		protected override void OnFontChanged(EventArgs e)
		{
			if (_grid != null)
			{
				CellStyle s = Styles.Normal;
				s.Font = this.Font;
				// Default row height becomes the font height plus Normal's top and bottom margins
				// plus 3, and default column width five rows. For example, font 13 with margins 1
				// and 1 gives 18 and 90.
				int m = s.Margins.Top + s.Margins.Bottom;
				Rows.DefaultSize = Font.Height + m + 3;
				Cols.DefaultSize = 5 * Rows.DefaultSize;
				SetScrollSize();
			}
			base.OnFontChanged(e);
		}
		#endregion
	}
}
