/*
 * Edits a chart through IChartWizard, either as a step-by-step wizard showing one tab at a time or
 * as tabbed property pages. The Gallery tab maps a chart-type row and a marked subtype item to an
 * entry of the static WizardProps tables. The Data tab lists series and binds property grids to
 * them. The View tab edits the text, visibility, position and style of the header, footer and
 * legend, with a rendered preview. A Run method must set the chart before ShowDialog, and OnLoad
 * then selects the chart's current gallery entry. Edits reach the chart at once and set a changed
 * flag; that flag and a Test of the gallery entry decide whether Apply is enabled.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.IO;

namespace C1.Win.C1Chart.Designer
{
	/// <summary>
	/// Prompts the user to change chart appearance.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	[Browsable(false)]	
	public class ChartWizardForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Chart being edited, set by RunWizard or RunPropPages before the dialog shows; every
		/// handler uses it without a null check.
		/// </summary>
		private	IChartWizard		m_chart = null;

		private bool        wizard_mode = false;
		/// <summary>
		/// Gallery entry last resolved by updateProps, or null when no type row is selected or no
		/// subtype is marked.
		/// </summary>
		private WizardProps props = null;
		/// <summary>
		/// Pages shown one at a time in wizard mode; it stays null in property mode, so only
		/// wizard-mode paths may call updatePages.
		/// </summary>
		private TabPage[]   pages = null;
		private int currentTab = 0;
		/// <summary>
		/// Cleared while updateViewPage fills the text, visibility and position controls, so their
		/// change events neither write back to the chart nor mark the form as changed.
		/// </summary>
		private bool update = true;
        /// <summary>
        /// True while there are edits not yet saved by Apply; write it through the changed property
        /// so the Apply button follows.
        /// </summary>
        private bool	m_changed = false;
        /// <summary>
        /// Preview bounds captured in OnLoad; updatePreviewPicture always fits the image into
        /// these, so the box never shrinks step by step.
        /// </summary>
        private Point		m_pbLocation = Point.Empty;
        private Size		m_pbSize = Size.Empty;

		/// <summary>
		/// Each table's order and length must match the subtype items built from the matching image
		/// list: item "i+1" selects entry i. For example, the Bar list yields 8 items for the 8
		/// entries of propBar.
		/// </summary>
		private static WizardProps[] propLine = new WizardProps[] {
																   new WizardProps( ChartType.XYPlot, false, true, false ),
																   WizardProps.createLine3D( false ),
																   new WizardProps( ChartType.XYPlot, true, true, false ),
																   WizardProps.createLine3D( true ),
																   new WizardProps( ChartType.XYPlot, false, true, true ),
																   new WizardProps( ChartType.XYPlot, true, true, true ) };
		private static WizardProps[] propXY = new WizardProps[] {
																new WizardProps( ChartType.XYPlot, false, false, true ),
																new WizardProps( ChartType.XYPlot, false, true, false ),
																new WizardProps( ChartType.XYPlot, false, true, true ),
																new WizardProps( ChartType.Bubble, false, false, true ),
																new WizardProps( ChartType.Bubble, false, true, true ) };

		private static WizardProps[] propBar = new WizardProps[] {
																 new WizardProps( ChartType.Bar, false ),
																 WizardProps.createBar3D( false, false ),
																 new WizardProps( ChartType.Bar, true ),
																 WizardProps.createBar3D( true, false ),
																 WizardProps.createInverted( ChartType.Bar, false ),
																 WizardProps.createBar3D( false, true ),
																 WizardProps.createInverted( ChartType.Bar, true ),
																 WizardProps.createBar3D( true, true ) };

		private static WizardProps[] propArea = new WizardProps[] {
																  new WizardProps( ChartType.Area, false ),
																  WizardProps.createArea3D( false ),
																  new WizardProps( ChartType.Area, true ),
																  WizardProps.createArea3D( true ) };

		private static WizardProps[] propPie = new WizardProps[] {
																 WizardProps.createPie( false, false ),
																 WizardProps.createPie( false, true ),
																 WizardProps.createPie( true, false ),
																 WizardProps.createPie( true, true ) };

		private static	WizardProps[] propStock = new WizardProps[] {
																	   new WizardProps( ChartType.HiLo ),
																	   new WizardProps( ChartType.HiLoOpenClose ),
																	   new WizardProps( ChartType.Candle ) };

		private static	WizardProps[] propPolar = new WizardProps[] { 
																	  new WizardProps( ChartType.Polar, false, false, true ),
																	  new WizardProps( ChartType.Polar, false, true, false ),
																	  new WizardProps( ChartType.Polar, false, true, true ),
																	  WizardProps.createRadar(true, false, false ),
																	  WizardProps.createRadar(true, true, false ),
																	  WizardProps.createRadar(true, false, true ) };

		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnNext;
		private System.Windows.Forms.Button btnBack;
		private System.Windows.Forms.TabPage tpGallery;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ListView lvTypes;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ListView lvSubtypes;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TabPage tpData;
		private System.Windows.Forms.TabPage tpView;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TextBox tbInfo;
		private System.Windows.Forms.ImageList ilChartTypes;
		private System.Windows.Forms.ImageList ilLine;
		private System.Windows.Forms.ImageList ilBar;
		private System.Windows.Forms.ImageList ilArea;
		private System.Windows.Forms.ImageList ilPie;
		private System.Windows.Forms.ImageList ilStock;
		private System.Windows.Forms.ImageList ilPolar;
		private System.Windows.Forms.TreeView tvElements;
		private System.Windows.Forms.TextBox tbText;
		private System.Windows.Forms.CheckBox cbVisible;
		private System.Windows.Forms.PropertyGrid pgStyle;
		private System.Windows.Forms.TabControl tabControl2;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.ComboBox cbCompass;
		private System.Windows.Forms.PropertyGrid pgSer;
		private System.Windows.Forms.ListBox lbSer;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Button btnAddSer;
		private System.Windows.Forms.Button btnRemSer;
		private System.Windows.Forms.PropertyGrid pgSpecialData;
		private System.Windows.Forms.PictureBox pbPreview;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ImageList ilXY;
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Initializes a new instance of the <see cref="ChartWizardForm"/> class.
		/// </summary>
		public ChartWizardForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The image lists were created inside components, so disposing it releases them.
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Line"}, 0, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem2 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "XY-plot"}, 1, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem3 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Bar"}, 2, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem4 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Area"}, 3, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem5 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Pie"}, 4, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem6 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Stock"}, 5, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem7 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "Polar/Radar"}, 6, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ChartWizardForm));
			System.Windows.Forms.ListViewItem listViewItem8 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "1"}, 0, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem9 = new System.Windows.Forms.ListViewItem(new string[] {
																													 "2"}, 1, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem10 = new System.Windows.Forms.ListViewItem(new string[] {
																													  "3"}, 2, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem11 = new System.Windows.Forms.ListViewItem(new string[] {
																													  "4"}, 3, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			System.Windows.Forms.ListViewItem listViewItem12 = new System.Windows.Forms.ListViewItem(new string[] {
																													  "5"}, 4, System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204))));
			this.btnApply = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnNext = new System.Windows.Forms.Button();
			this.btnBack = new System.Windows.Forms.Button();
			this.tpGallery = new System.Windows.Forms.TabPage();
			this.label2 = new System.Windows.Forms.Label();
			this.lvTypes = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.ilChartTypes = new System.Windows.Forms.ImageList(this.components);
			this.lvSubtypes = new System.Windows.Forms.ListView();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.ilLine = new System.Windows.Forms.ImageList(this.components);
			this.label1 = new System.Windows.Forms.Label();
			this.tpData = new System.Windows.Forms.TabPage();
			this.pgSpecialData = new System.Windows.Forms.PropertyGrid();
			this.btnRemSer = new System.Windows.Forms.Button();
			this.btnAddSer = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.lbSer = new System.Windows.Forms.ListBox();
			this.pgSer = new System.Windows.Forms.PropertyGrid();
			this.tpView = new System.Windows.Forms.TabPage();
			this.panel2 = new System.Windows.Forms.Panel();
			this.pbPreview = new System.Windows.Forms.PictureBox();
			this.tabControl2 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.cbCompass = new System.Windows.Forms.ComboBox();
			this.tbText = new System.Windows.Forms.TextBox();
			this.cbVisible = new System.Windows.Forms.CheckBox();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.pgStyle = new System.Windows.Forms.PropertyGrid();
			this.tvElements = new System.Windows.Forms.TreeView();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tbInfo = new System.Windows.Forms.TextBox();
			this.ilBar = new System.Windows.Forms.ImageList(this.components);
			this.ilArea = new System.Windows.Forms.ImageList(this.components);
			this.ilPie = new System.Windows.Forms.ImageList(this.components);
			this.ilStock = new System.Windows.Forms.ImageList(this.components);
			this.ilPolar = new System.Windows.Forms.ImageList(this.components);
			this.ilXY = new System.Windows.Forms.ImageList(this.components);
			this.tpGallery.SuspendLayout();
			this.tpData.SuspendLayout();
			this.tpView.SuspendLayout();
			this.panel2.SuspendLayout();
			this.tabControl2.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnApply
			// 
			this.btnApply.Location = new System.Drawing.Point(304, 314);
			this.btnApply.Name = "btnApply";
			this.btnApply.TabIndex = 14;
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel1.Location = new System.Drawing.Point(4, 298);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(384, 4);
			this.panel1.TabIndex = 16;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(12, 314);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 11;
			this.btnCancel.Text = "Cancel";
			// 
			// btnNext
			// 
			this.btnNext.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.btnNext.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnNext.Location = new System.Drawing.Point(196, 314);
			this.btnNext.Name = "btnNext";
			this.btnNext.TabIndex = 13;
			this.btnNext.Text = "OK";
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// btnBack
			// 
			this.btnBack.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.btnBack.Location = new System.Drawing.Point(118, 314);
			this.btnBack.Name = "btnBack";
			this.btnBack.TabIndex = 12;
			this.btnBack.Text = "< Back";
			this.btnBack.Visible = false;
			this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
			// 
			// tpGallery
			// 
			this.tpGallery.Controls.Add(this.label2);
			this.tpGallery.Controls.Add(this.lvTypes);
			this.tpGallery.Controls.Add(this.lvSubtypes);
			this.tpGallery.Controls.Add(this.label1);
			this.tpGallery.Location = new System.Drawing.Point(4, 22);
			this.tpGallery.Name = "tpGallery";
			this.tpGallery.Size = new System.Drawing.Size(376, 238);
			this.tpGallery.TabIndex = 0;
			this.tpGallery.Text = "Gallery";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(128, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(100, 16);
			this.label2.TabIndex = 7;
			this.label2.Text = "Chart sub-type:";
			// 
			// lvTypes
			// 
			this.lvTypes.Alignment = System.Windows.Forms.ListViewAlignment.Default;
			this.lvTypes.BackColor = System.Drawing.SystemColors.Window;
			this.lvTypes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lvTypes.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																					  this.columnHeader1});
			this.lvTypes.FullRowSelect = true;
			this.lvTypes.GridLines = true;
			this.lvTypes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lvTypes.HideSelection = false;
			this.lvTypes.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
																					listViewItem1,
																					listViewItem2,
																					listViewItem3,
																					listViewItem4,
																					listViewItem5,
																					listViewItem6,
																					listViewItem7});
			this.lvTypes.Location = new System.Drawing.Point(4, 32);
			this.lvTypes.MultiSelect = false;
			this.lvTypes.Name = "lvTypes";
			this.lvTypes.Size = new System.Drawing.Size(120, 200);
			this.lvTypes.SmallImageList = this.ilChartTypes;
			this.lvTypes.TabIndex = 4;
			this.lvTypes.View = System.Windows.Forms.View.Details;
			this.lvTypes.SelectedIndexChanged += new System.EventHandler(this.lvTypes_SelectedIndexChanged);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Width = 100;
			// 
			// ilChartTypes
			// 
			this.ilChartTypes.ImageSize = new System.Drawing.Size(16, 16);
			this.ilChartTypes.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilChartTypes.ImageStream")));
			this.ilChartTypes.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// lvSubtypes
			// 
			this.lvSubtypes.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid;
			this.lvSubtypes.BackColor = System.Drawing.SystemColors.Window;
			this.lvSubtypes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lvSubtypes.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						 this.columnHeader2});
			this.lvSubtypes.GridLines = true;
			this.lvSubtypes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lvSubtypes.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
																					   listViewItem8,
																					   listViewItem9,
																					   listViewItem10,
																					   listViewItem11,
																					   listViewItem12});
			this.lvSubtypes.LabelWrap = false;
			this.lvSubtypes.Location = new System.Drawing.Point(132, 32);
			this.lvSubtypes.MultiSelect = false;
			this.lvSubtypes.Name = "lvSubtypes";
			this.lvSubtypes.Size = new System.Drawing.Size(240, 200);
			this.lvSubtypes.SmallImageList = this.ilLine;
			this.lvSubtypes.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.lvSubtypes.TabIndex = 5;
			this.lvSubtypes.View = System.Windows.Forms.View.SmallIcon;
			this.lvSubtypes.SelectedIndexChanged += new System.EventHandler(this.lvSubtypes_SelectedIndexChanged);
			// 
			// columnHeader2
			// 
			// Mono spaces SmallIcon items by this width: 80 holds a 64-pixel image and its number.
			this.columnHeader2.Width = 80;
			// 
			// ilLine
			// 
			this.ilLine.ImageSize = new System.Drawing.Size(16, 16);
			this.ilLine.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilLine.ImageStream")));
			this.ilLine.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 16);
			this.label1.TabIndex = 6;
			this.label1.Text = "Chart type:";
			// 
			// tpData
			// 
			this.tpData.Controls.Add(this.pgSpecialData);
			this.tpData.Controls.Add(this.btnRemSer);
			this.tpData.Controls.Add(this.btnAddSer);
			this.tpData.Controls.Add(this.label3);
			this.tpData.Controls.Add(this.lbSer);
			this.tpData.Controls.Add(this.pgSer);
			this.tpData.Location = new System.Drawing.Point(4, 22);
			this.tpData.Name = "tpData";
			this.tpData.Size = new System.Drawing.Size(376, 238);
			this.tpData.TabIndex = 2;
			this.tpData.Text = "Data";
			this.tpData.Visible = false;
			// 
			// pgSpecialData
			// 
			this.pgSpecialData.CommandsVisibleIfAvailable = true;
			this.pgSpecialData.HelpVisible = false;
			this.pgSpecialData.LargeButtons = false;
			this.pgSpecialData.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.pgSpecialData.Location = new System.Drawing.Point(4, 176);
			this.pgSpecialData.Name = "pgSpecialData";
			this.pgSpecialData.PropertySort = System.Windows.Forms.PropertySort.Alphabetical;
			this.pgSpecialData.Size = new System.Drawing.Size(160, 60);
			this.pgSpecialData.TabIndex = 7;
			this.pgSpecialData.Text = "PropertyGrid";
			this.pgSpecialData.ToolbarVisible = false;
			this.pgSpecialData.ViewBackColor = System.Drawing.SystemColors.Window;
			this.pgSpecialData.ViewForeColor = System.Drawing.SystemColors.WindowText;
			// 
			// btnRemSer
			// 
			this.btnRemSer.Location = new System.Drawing.Point(96, 132);
			this.btnRemSer.Name = "btnRemSer";
			this.btnRemSer.Size = new System.Drawing.Size(56, 23);
			this.btnRemSer.TabIndex = 5;
			this.btnRemSer.Text = "Remove";
			this.btnRemSer.Click += new System.EventHandler(this.btnRemSer_Click);
			// 
			// btnAddSer
			// 
			this.btnAddSer.Location = new System.Drawing.Point(16, 132);
			this.btnAddSer.Name = "btnAddSer";
			this.btnAddSer.Size = new System.Drawing.Size(56, 23);
			this.btnAddSer.TabIndex = 4;
			this.btnAddSer.Text = "Add";
			this.btnAddSer.Click += new System.EventHandler(this.btnAddSer_Click);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(4, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(128, 16);
			this.label3.TabIndex = 3;
			this.label3.Text = "Data series";
			// 
			// lbSer
			// 
			this.lbSer.Location = new System.Drawing.Point(4, 28);
			this.lbSer.Name = "lbSer";
			this.lbSer.Size = new System.Drawing.Size(160, 95);
			this.lbSer.TabIndex = 2;
			this.lbSer.SelectedIndexChanged += new System.EventHandler(this.lbSer_SelectedIndexChanged);
			// 
			// pgSer
			// 
			this.pgSer.CommandsVisibleIfAvailable = true;
			this.pgSer.HelpVisible = false;
			this.pgSer.LargeButtons = false;
			this.pgSer.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.pgSer.Location = new System.Drawing.Point(168, 4);
			this.pgSer.Name = "pgSer";
			this.pgSer.PropertySort = System.Windows.Forms.PropertySort.Alphabetical;
			this.pgSer.Size = new System.Drawing.Size(208, 232);
			this.pgSer.TabIndex = 1;
			this.pgSer.Text = "propertyGrid1";
			this.pgSer.ToolbarVisible = false;
			this.pgSer.ViewBackColor = System.Drawing.SystemColors.Window;
			this.pgSer.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.pgSer.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.pgSer_PropertyValueChanged);
			// 
			// tpView
			// 
			this.tpView.Controls.Add(this.panel2);
			this.tpView.Controls.Add(this.tabControl2);
			this.tpView.Controls.Add(this.tvElements);
			this.tpView.Location = new System.Drawing.Point(4, 22);
			this.tpView.Name = "tpView";
			this.tpView.Size = new System.Drawing.Size(376, 238);
			this.tpView.TabIndex = 1;
			this.tpView.Text = "View";
			this.tpView.Visible = false;
			// 
			// panel2
			// 
			this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panel2.Controls.Add(this.pbPreview);
			this.panel2.Location = new System.Drawing.Point(180, 4);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(196, 232);
			this.panel2.TabIndex = 7;
			// 
			// pbPreview
			// 
			this.pbPreview.Location = new System.Drawing.Point(0, 0);
			this.pbPreview.Name = "pbPreview";
			this.pbPreview.Size = new System.Drawing.Size(192, 228);
			this.pbPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pbPreview.TabIndex = 6;
			this.pbPreview.TabStop = false;
			// 
			// tabControl2
			// 
			this.tabControl2.Controls.Add(this.tabPage1);
			this.tabControl2.Controls.Add(this.tabPage2);
			this.tabControl2.Location = new System.Drawing.Point(0, 92);
			this.tabControl2.Name = "tabControl2";
			this.tabControl2.SelectedIndex = 0;
			this.tabControl2.Size = new System.Drawing.Size(176, 144);
			this.tabControl2.TabIndex = 5;
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.cbCompass);
			this.tabPage1.Controls.Add(this.tbText);
			this.tabPage1.Controls.Add(this.cbVisible);
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(168, 118);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Text";
			// 
			// cbCompass
			// 
			this.cbCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbCompass.Items.AddRange(new object[] {
														   "North",
														   "South",
														   "East",
														   "West"});
			this.cbCompass.Location = new System.Drawing.Point(92, 12);
			this.cbCompass.MaxDropDownItems = 4;
			this.cbCompass.Name = "cbCompass";
			this.cbCompass.Size = new System.Drawing.Size(72, 21);
			this.cbCompass.TabIndex = 3;
			this.cbCompass.SelectedIndexChanged += new System.EventHandler(this.cbCompass_SelectedIndexChanged);
			// 
			// tbText
			// 
			this.tbText.Location = new System.Drawing.Point(4, 44);
			this.tbText.Multiline = true;
			this.tbText.Name = "tbText";
			this.tbText.Size = new System.Drawing.Size(160, 48);
			this.tbText.TabIndex = 1;
			this.tbText.Text = "";
			this.tbText.WordWrap = false;
			this.tbText.TextChanged += new System.EventHandler(this.tbText_TextChanged);
			// 
			// cbVisible
			// 
			this.cbVisible.Location = new System.Drawing.Point(4, 8);
			this.cbVisible.Name = "cbVisible";
			this.cbVisible.Size = new System.Drawing.Size(72, 24);
			this.cbVisible.TabIndex = 2;
			this.cbVisible.Text = "Visible";
			this.cbVisible.CheckedChanged += new System.EventHandler(this.cbVisible_CheckedChanged);
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.pgStyle);
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(168, 118);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Style";
			// 
			// pgStyle
			// 
			this.pgStyle.CommandsVisibleIfAvailable = true;
			this.pgStyle.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pgStyle.HelpVisible = false;
			this.pgStyle.LargeButtons = false;
			this.pgStyle.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.pgStyle.Location = new System.Drawing.Point(0, 0);
			this.pgStyle.Name = "pgStyle";
			this.pgStyle.PropertySort = System.Windows.Forms.PropertySort.Alphabetical;
			this.pgStyle.Size = new System.Drawing.Size(168, 118);
			this.pgStyle.TabIndex = 3;
			this.pgStyle.Text = "propertyGrid1";
			this.pgStyle.ToolbarVisible = false;
			this.pgStyle.ViewBackColor = System.Drawing.SystemColors.Window;
			this.pgStyle.ViewForeColor = System.Drawing.SystemColors.WindowText;
			this.pgStyle.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.pgStyle_PropertyValueChanged);
			// 
			// tvElements
			// 
			this.tvElements.HideSelection = false;
			this.tvElements.ImageIndex = -1;
			this.tvElements.Location = new System.Drawing.Point(0, 4);
			this.tvElements.Name = "tvElements";
			this.tvElements.Nodes.AddRange(new System.Windows.Forms.TreeNode[] {
																				   new System.Windows.Forms.TreeNode("Header"),
																				   new System.Windows.Forms.TreeNode("Footer"),
																				   new System.Windows.Forms.TreeNode("Legend")});
			this.tvElements.SelectedImageIndex = -1;
			this.tvElements.Size = new System.Drawing.Size(176, 76);
			this.tvElements.TabIndex = 0;
			this.tvElements.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvElements_AfterSelect);
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tpGallery);
			this.tabControl1.Controls.Add(this.tpData);
			this.tabControl1.Controls.Add(this.tpView);
			this.tabControl1.ItemSize = new System.Drawing.Size(44, 18);
			this.tabControl1.Location = new System.Drawing.Point(4, 6);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(384, 264);
			this.tabControl1.TabIndex = 15;
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tbInfo
			// 
			this.tbInfo.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.tbInfo.Location = new System.Drawing.Point(8, 280);
			this.tbInfo.Name = "tbInfo";
			this.tbInfo.ReadOnly = true;
			this.tbInfo.Size = new System.Drawing.Size(376, 13);
			this.tbInfo.TabIndex = 17;
			this.tbInfo.TabStop = false;
			this.tbInfo.Text = "textBox1";
			// 
			// ilBar
			// 
			this.ilBar.ImageSize = new System.Drawing.Size(16, 16);
			this.ilBar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilBar.ImageStream")));
			this.ilBar.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ilArea
			// 
			this.ilArea.ImageSize = new System.Drawing.Size(16, 16);
			this.ilArea.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilArea.ImageStream")));
			this.ilArea.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ilPie
			// 
			this.ilPie.ImageSize = new System.Drawing.Size(16, 16);
			this.ilPie.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilPie.ImageStream")));
			this.ilPie.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ilStock
			// 
			this.ilStock.ImageSize = new System.Drawing.Size(16, 16);
			this.ilStock.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilStock.ImageStream")));
			this.ilStock.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ilPolar
			// 
			this.ilPolar.ImageSize = new System.Drawing.Size(16, 16);
			this.ilPolar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilPolar.ImageStream")));
			this.ilPolar.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ilXY
			// 
			this.ilXY.ImageSize = new System.Drawing.Size(64, 64);
			this.ilXY.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilXY.ImageStream")));
			this.ilXY.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// ChartWizardForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(392, 343);
			this.Controls.Add(this.tbInfo);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnNext);
			this.Controls.Add(this.btnBack);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ChartWizardForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Chart Properties";
			this.tpGallery.ResumeLayout(false);
			this.tpData.ResumeLayout(false);
			this.tpView.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.tabControl2.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Executes <see cref="ChartWizardForm"/> in wizard mode.
		/// </summary>
		/// <param name="chart">C1Chart instance object</param>
		/// <returns>DialogResult</returns>
		public DialogResult RunWizard( IChartWizard chart )
		{
			// Each page is shown alone; Next has no DialogResult so it steps instead of closing,
			// and Finish closes with OK.
			m_chart = chart;
			pages = new TabPage[] {
									  tpGallery,
									  tpData,
									  tpView
								  };
			wizard_mode = true;

			Text = "Chart Wizard";
			btnBack.Visible = true;
			btnNext.Text = "Next >";
			btnNext.DialogResult = DialogResult.None;
			btnApply.Text = "Finish";
			btnApply.DialogResult = DialogResult.OK;

			// Reduces the tab control to the first page before the dialog appears.
			updatePages();

			return ShowDialog();
		}

		/// <summary>
		/// Executes <see cref="ChartWizardForm"/> in "propery" mode.
		/// </summary>
		/// <param name="chart">C1Chart instance object</param>
		/// <returns>DialogResult</returns>
		public DialogResult RunPropPages( IChartWizard chart )
		{
			// All three tabs stay visible. OK applies and closes the dialog through its
			// DialogResult.
			m_chart = chart;
			return ShowDialog();
		}

		private void initItems( ListView view, ImageList images )
		{
			// Each image list holds a normal image for each subtype followed by a highlighted
			// copy, so only half its count becomes items; for example, 10 images give items "1" to
			// "5".
			view.Items.Clear();
			for( int i = 0; i < images.Images.Count / 2; i++ )
				view.Items.Add( (i+1).ToString() ).ImageIndex = i;

			// Toggling Scrollable after arranging makes the list recompute its scroll area for the
			// new items.
			view.ArrangeIcons( ListViewAlignment.SnapToGrid );
			view.Scrollable = false;
			view.Scrollable = true;
		}

		private void updateSelection( ListView view )
		{
			// Marks the chosen item by giving it the highlighted image at i + Count and then
			// clears the real selection. The mark is the only selection that lasts, and the
			// re-raised event finds no selection here.
			if( view.SelectedIndices.Count != 0 )
			{
				for( int i = 0; i < view.Items.Count; i++ )
					view.Items[i].ImageIndex = i;
				view.Items[view.SelectedIndices[0]].ImageIndex += view.Items.Count;
				view.Items[view.SelectedIndices[0]].Selected = false;
			}
		}

		private int getSelection( ListView view )
		{
			// Reads the mark left by updateSelection: with 5 items, an item whose ImageIndex is 7
			// gives 2. It returns -1 if nothing is marked.
			for( int i = 0; i < view.Items.Count; i++ )
				if( view.Items[i].ImageIndex == view.Items.Count + i )
					return i;
			return -1;
		}

		private bool findInArray( WizardProps[] props, int n )
		{
			for( int i = 0; i < props.Length; i++ )
			{
				// The first entry the chart matches wins. The type row is selected first so that
				// the subtype list holds that type's items before index i is selected.
				if( m_chart.Test( props[i] ) )
				{
					lvTypes.EnsureVisible( n );
					lvTypes.Items[n].Selected = true;
					lvSubtypes.Items[i].Selected = true;
					return true;
				}
			}
			return false;
		}

		private void findInGallery()
		{
			// The order decides ties: propLine[0] and propXY[1] hold the same parameters, so such
			// a chart is shown as a Line subtype.
			if( findInArray( propLine, 0 ) )
				return;
			if( findInArray( propXY, 1 ) )
				return;
			if( findInArray( propBar, 2 ) )
				return;
			if( findInArray( propArea, 3 ) )
				return;
			if( findInArray( propPie, 4 ) )
				return;
			if( findInArray( propStock, 5 ) )
				return;
			if( findInArray( propPolar, 6 ) )
				return;

			// Not found in standard gallery.
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);

			// Clears the designer's placeholder text.
			tbInfo.Text = "";
			findInGallery();

			// Selecting Header fills the View controls through tvElements_AfterSelect.
			tvElements.SelectedNode = tvElements.Nodes[0];

			SetApplyState();
            // Save Preview Location
            m_pbLocation = pbPreview.Location;
            m_pbSize = pbPreview.Size;
		}
		
		/// <summary>
		/// Updates <see cref="ChartWizardForm"/>'s properties.
		/// </summary>
		private void updateProps()
		{
			props = null;
			if( lvTypes.SelectedIndices.Count != 0 )
			{
				// The case numbers follow the row order of lvTypes, which is the same n that
				// findInGallery uses.
				int n = getSelection( lvSubtypes );
				if( n >= 0 )
					switch( lvTypes.SelectedIndices[0] )
					{
						case 0:
							props = propLine[n];
							break;
						case 1:
							props = propXY[n];
							break;
						case 2:
							props = propBar[n];
							break;
						case 3:
							props = propArea[n];
							break;
						case 4:
							props = propPie[n];
							break;
						case 5:
							props = propStock[n];
							break;
						case 6:
							props = propPolar[n];
							break;
					}
			}
		}

		private void updateInfo()
		{
			// Only the gallery tab shows a description of the chosen entry.
			if( tabControl1.SelectedIndex == 0 )
			{
				updateProps();
				tbInfo.Text = ( props != null ? props.getInfo() : "");
			}
			else
				tbInfo.Text = "";
		}

		private void updateDataPage()
		{
			ChartType type = m_chart.GetChartType();
			updateProps();
			if(props!=null)
			{
				ChartType propsType = props.ChartType;
			}

			// Hands the special-data grid to the chart to fill.
			m_chart.SetDataObject( pgSpecialData );

		}

		private void updatePages()
		{
			tabControl1.TabPages.Clear();
			// With a single page in the control, that page is the selected tab that prepareTab
			// checks.
			tabControl1.TabPages.Add( pages[currentTab] );

			prepareTab();

			// Enabling Back and Next keeps currentTab within 0..pages.Length-1. On the last page,
			// Enter triggers Finish.
			btnBack.Enabled = ( currentTab > 0 );
			btnNext.Enabled = ( currentTab < ( pages.Length - 1 ) );
			if( btnNext.Enabled )
				AcceptButton = btnNext;
			else
			{
				AcceptButton = btnApply;
				btnApply.Select();
			}
		}

		private void updateViewPage()
		{
			update = false;
			string text = string.Empty;
			int compass = 0;
			bool visible = true;
			// The node text (Header, Footer or Legend) picks the element. The compass index
			// follows the combo order North, South, East, West.
			m_chart.GetTitleParameters( tvElements.SelectedNode.Text, pgStyle, out text, out visible, out compass );
			tbText.Text = text;
			cbVisible.Checked = visible;
			cbCompass.SelectedIndex = compass;            
			// Must be restored, or later edits on the View tab would stop reaching the chart.
			update = true;
		}

		private void updatePreview()
		{
			if( !update )
				return;

			// Pushes every title setting at once, then redraws the preview.
			m_chart.UpdateTitle
				( tvElements.SelectedNode.Text, tbText.Text, cbVisible.Checked, cbCompass.SelectedIndex );

		    updatePreviewPicture();
		}

		private void updateViewToChart()
		{
            updatePreviewPicture();
		}

		private void prepareTab()
		{
			// Opening the View tab applies the gallery choice to the chart, even in property mode,
			// so the preview shows the chosen type.
			if( tpView.Equals( tabControl1.SelectedTab ) )
			{
				updateProps();
				if( props != null )
					m_chart.Apply( props );

				updatePreviewPicture();
			}
			if( tpData.Equals( tabControl1.SelectedTab ) )
			{
				// In wizard mode the chosen type is applied first so that the series list reflects
				// it.
				if( wizard_mode )
				{
					updateProps();
					if( props != null )
						m_chart.Apply( props );
				}

				string[] s = m_chart.SetupSeries();
				// Read before Clear drops the selection. The old index is clamped: a selection of
				// 3 with 2 series becomes 1, no selection becomes 0, and no series gives -1.
				int index = lbSer.SelectedIndex;
				if( index == -1 )
					index = 0;
				if( index >= s.Length )
					index = s.Length - 1;

				lbSer.Items.Clear();
				for( int i = 0; i < s.Length; i++ )
					lbSer.Items.Add( s[i] );

				lbSer.SelectedIndex = index;
				lbSer.Refresh();

				updateDataPage();
			}
		}

		private void lvSubtypes_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Marks the chosen subtype, then refreshes the description and the Apply button.
			updateSelection( (ListView)sender );
			updateInfo();
			SetApplyState();
		}

		private void lvTypes_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Reloading the subtypes clears any mark, so props stays null until a subtype of the
			// new type is picked.
			if( lvTypes.SelectedIndices.Count != 0 )
				switch( lvTypes.SelectedIndices[0] )
				{
					case 0:
						lvSubtypes.SmallImageList = ilLine;
						initItems( lvSubtypes, ilLine );
						break;
					case 1:
						lvSubtypes.SmallImageList = ilXY;
						initItems( lvSubtypes, ilXY );
						break;
					case 2:
						lvSubtypes.SmallImageList = ilBar;
						initItems( lvSubtypes, ilBar );
						break;
					case 3:
						lvSubtypes.SmallImageList = ilArea;
						initItems( lvSubtypes, ilArea );
						break;
					case 4:
						lvSubtypes.SmallImageList = ilPie;
						initItems( lvSubtypes, ilPie );
						break;
					case 5:
						lvSubtypes.SmallImageList = ilStock;
						initItems( lvSubtypes, ilStock );
						break;
					case 6:
						lvSubtypes.SmallImageList = ilPolar;
						initItems( lvSubtypes, ilPolar );
						break;
				}

			updateInfo();
			SetApplyState();
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			// Applies the gallery choice, redraws, and saves the chart state. Clearing changed
			// then lets SetApplyState disable Apply until something differs again.
			updateProps();
			if( props != null )
				m_chart.Apply( props );
			updateViewToChart();
			m_chart.SaveState();
			changed = false;
		}

		private void btnBack_Click(object sender, System.EventArgs e)
		{
			if( wizard_mode )
			{
				currentTab--;
				updatePages();
			}
		}

		private void btnNext_Click(object sender, System.EventArgs e)
		{
			// In property mode this button is OK, and clicking it applies before the dialog
			// closes.
			if( wizard_mode )
			{
				currentTab++;
				updatePages();
			}
			else
				btnApply_Click( sender, e );
		}

		private void tvElements_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			updateViewPage();
		}
		
		private void cbVisible_CheckedChanged(object sender, System.EventArgs e)
		{
			updatePreview();
			// updatePreview has already returned early when update is false, so programmatic fills
			// do not count as edits.
			if( update )
				changed = true;
		}

		private void tbText_TextChanged(object sender, System.EventArgs e)
		{
			updatePreview();
			if( update )
				changed = true;
		}

		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			prepareTab();
		}

		private void cbCompass_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			updatePreview();
			if( update )
				changed = true;
		}

		private void lbSer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The property grid edits the selected series; Remove is usable only while a series is
			// selected.
			if( lbSer.SelectedIndex != -1 )
			{
				m_chart.SetSeriesObject( pgSer, lbSer.SelectedIndex );
				btnRemSer.Enabled = true;
			}
			else
				btnRemSer.Enabled = false;
		}

		private void btnAddSer_Click(object sender, System.EventArgs e)
		{
			// Rebuilding the Data tab refreshes the series list and keeps the selection within
			// range.
			m_chart.AddSeries();
			prepareTab();
			changed = true;
		}

		private void btnRemSer_Click(object sender, System.EventArgs e)
		{
			if( lbSer.SelectedIndex != -1 )
			{
				m_chart.RemoveSeries( lbSer.SelectedIndex );
				prepareTab();
				changed = true;
			}
		}

		private void pgSer_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
		{
			changed = true;
			// Keeps the list entry in step with the series label edited in the grid.
			if( e.ChangedItem.Label.Equals( "Label" ) && ( lbSer.SelectedIndex != -1 ) )
				lbSer.Items[lbSer.SelectedIndex] = e.ChangedItem.Value.ToString();
		}

		private void pgStyle_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
		{
			updatePreview();
			if( update )
				changed = true;
		}

        private bool changed
        {
            // Write-only, so that each change also recomputes the Apply button.
            set { m_changed = value; SetApplyState(); }
        }

        private void SetApplyState()
        {
            // The wizard's Finish button stays enabled throughout.
            if (wizard_mode)
            {
                btnApply.Enabled = true;
                return;
            }

            updateProps();
            // Apply is enabled while the chosen gallery entry differs from the chart or edits are
            // unsaved. Right after Apply, Test passes and m_changed is false, so it turns off.
            if (props != null && !m_chart.Test(props))
            {
                btnApply.Enabled = true;
            }
            else if (m_changed)
            {
                btnApply.Enabled = true;
            }
            else
            {
                btnApply.Enabled = false;
            }
        }

        private void updatePreviewPicture()
        {
            // Must run after OnLoad has saved the bounds, since an empty saved size would divide
            // by zero. The chart renders at the box's current size.
            MemoryStream stream = new MemoryStream();
            m_chart.DrawImage(stream, pbPreview.Width, pbPreview.Height);
            Image img = Image.FromStream(stream);
            float fImg = (float)img.Width / (float)img.Height;
            float fPb = (float)m_pbSize.Width / (float)m_pbSize.Height;

            // Fits the image into the saved bounds, keeping its aspect ratio and centring it. For
            // example, with 192x228 bounds and a 200x100 image, the box becomes 192x96 and moves
            // down by 66.
            if (fImg > fPb)
            {
                pbPreview.Width = m_pbSize.Width;
                pbPreview.Height = (int)(m_pbSize.Height * fPb / fImg);
                pbPreview.Left = m_pbLocation.X;
                pbPreview.Top = m_pbLocation.Y + (m_pbSize.Height - pbPreview.Height) / 2;
            }
            else
            {
                pbPreview.Width = (int)(m_pbSize.Width * fImg / fPb);
                pbPreview.Height = m_pbSize.Height;
                pbPreview.Left = m_pbLocation.X + (m_pbSize.Width - pbPreview.Width) / 2;
                pbPreview.Top = m_pbLocation.Y;
            }

            pbPreview.Image = img;
            stream.Close();
        }
	}
}
