/*
 * Runs the main editor window around a PixelGrid control, which holds the project's squares,
 * selection, zoom and undo history, while the form keeps its controls in step with it. Grid-level
 * settings (background colour, background image, square spacing and border colour) are edited in
 * three sections that hold pending changes until Apply copies them into the grid or Cancel reloads
 * them from it. The bottom panel shows the URL, tooltip, image and group name of the selected
 * square's group, and Apply writes them back to the shared group records. Toolbar buttons, main
 * menu items and grid events all route into a small set of Do* methods, which end by calling
 * RefreshGridInfo, RefreshStatus and RefreshEnabled to redraw the status bar, title and enabled
 * states. Two flags, _buttonpressed and _undoredo, keep the form's own control writes from
 * counting as user edits, and user config stores the window layout and the recent-projects list.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.IO;
	using System.Reflection;
	using OBTARIX.Controls;
	using OBTARIX.CommonDialogs;

	/// <summary>
	/// The form owns pixgrid and reacts to its events (mouse over, selection, undo snapshots,
	/// property restore, recent projects), while the grid owns the project data.
	/// </summary>
	public class FMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Passed as the default to ConfigSection.Get for both position keys, but only the "top"
		/// value is compared against it.
		/// </summary>
		private const int INDEFAULT = -999999;

		/// <summary>
		/// Square last shown in the bottom panel, set by ShowSquareInfo and read by
		/// btnSelectAllInGroup_Click for its GroupID.
		/// </summary>
		AdvSquare _lastsquare = null;
		/// <summary>
		/// Image record of _lastsquare's group, looked up by GroupID. Every square in the group
		/// shares it, so Apply changes all of them.
		/// </summary>
		AdvImage _lastimage = null;
		/// <summary>
		/// Info record (URL, tooltip, group name) of _lastsquare's group. It is shared by the group
		/// like _lastimage.
		/// </summary>
		AdvInfo _lastinfo = null;
		/// <summary>
		/// Cached selection count, refreshed by pixgrid_SquaresSelected, DoUndo and DoRedo.
		/// RefreshEnabled uses it to enable Clear and Insert, and ShowSquareInfo uses it to decide
		/// whether the fields are editable.
		/// </summary>
		int _selectedcount = 0;
		/// <summary>
		/// True only while the form writes grid values into the property controls. The change
		/// handlers for back colour, image position, opacity and spacing return early while it is
		/// set.
		/// </summary>
		bool _buttonpressed = false;
		/// <summary>
		/// True only during DoUndo and DoRedo, so txtInfo_TextChanged ignores text set by
		/// ShowSquareInfo.
		/// </summary>
		bool _undoredo = false;
	
		private System.Windows.Forms.StatusBar stbar;
		private System.Windows.Forms.StatusBarPanel stbpanGridInfo;
		private System.Windows.Forms.StatusBarPanel stbpanMouseOver;
		private System.Windows.Forms.StatusBarPanel stbpanSelected;
		private System.Windows.Forms.Panel panSquareInfo;
		private System.Windows.Forms.Panel panGrid;
		private System.Windows.Forms.GroupBox grDummySeparator;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox txtSqInfoRow;
		private System.Windows.Forms.TextBox txtSqInfoCol;
		/// <summary>
		/// Filled by pixgrid.PopulateWithGroups with the squares that share the shown square's
		/// group.
		/// </summary>
		private ListBoxEx lbgroup;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Button btnCheckURL;
		private System.Windows.Forms.MainMenu mnuMain;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.GroupBox groupBox3;
		/// <summary>
		/// Holds the whole project model and view. Almost every command reads from or writes to it.
		/// </summary>
		private PixelGrid pixgrid;
		private OBTARIX.Controls.BlinkingLabel blinkingLabel2;
		private System.Windows.Forms.Panel panMain;
		private OBTARIX.Controls.BlinkingLabel blinkingLabel4;
		private System.Windows.Forms.GroupBox groupBox4;
		private System.Windows.Forms.GroupBox groupBox5;
		private System.Windows.Forms.Label label6;
		private OBTARIX.Controls.UExpander expnleft;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;
		/// <summary>
		/// The track bar keeps its default range of 0 to 10, matching the numeric box's Minimum and
		/// Maximum. btnApplyGrid_Click reads the spacing from this control.
		/// </summary>
		private System.Windows.Forms.TrackBar trackSpacesBetweenSquares;
		private XPNumericUpDown nudSpacesBetweenSquares;
		private MyColorPicker backcolorpick;
		private System.Windows.Forms.Panel panToolbar;
		private System.Windows.Forms.MenuItem menuItem13;
		private System.Windows.Forms.MenuItem menuItem15;
		private System.Windows.Forms.MenuItem menuItem19;
		private System.Windows.Forms.MenuItem menuItem20;
		private System.Windows.Forms.MenuItem menuItem22;
		private System.Windows.Forms.MenuItem menuItem23;
		private System.Windows.Forms.Label label12;
		private MyColorPicker bordercolpick;
		/// <summary>
		/// Item order maps to zoom levels through the formulas in cboZoom_SelectedIndexChanged and
		/// RefreshEnabled, so adding or reordering items breaks both.
		/// </summary>
		private System.Windows.Forms.ComboBox cboZoom;
		private System.Windows.Forms.PictureBox pbZoom;
		private System.Windows.Forms.ImageList ilTool1;
		private System.Windows.Forms.Button btnApplySquareInfo;
		private System.Windows.Forms.TextBox txtSQFileName;
		private System.Windows.Forms.TextBox txtSQToolTip;
		private System.Windows.Forms.TextBox txtSQUrl;
		private System.Windows.Forms.ToolBar toolBar6;
		private System.Windows.Forms.ToolBarButton toolBarButton10;
		private System.Windows.Forms.ToolBar toolBar7;
		private System.Windows.Forms.ToolBarButton toolBarButton11;
		private System.Windows.Forms.ToolBar toolBar9;
		private System.Windows.Forms.ToolBarButton toolBarButton13;
		private System.Windows.Forms.ToolBar toolBar10;
		private System.Windows.Forms.ToolBarButton toolBarButton14;
		private System.Windows.Forms.ToolBar toolGroup;
		private System.Windows.Forms.ToolBar toolOptions;
		private System.Windows.Forms.ToolBarButton tbbOptions;
		private System.Windows.Forms.ToolBar toolUndoRedo;
		private System.Windows.Forms.ToolBarButton tbbUndo;
		private System.Windows.Forms.ToolBarButton tbbRedo;
		private System.Windows.Forms.ToolBar toolFile;
		private System.Windows.Forms.ToolBarButton tbbNew;
		private System.Windows.Forms.ToolBarButton tbbOpen;
		private System.Windows.Forms.ToolBarButton tbbSave;
		private System.Windows.Forms.Button btnSelectAllInGroup;
		private System.Windows.Forms.Button btnSQFileBrowse;
		private System.Windows.Forms.Label lblSQRow;
		private System.Windows.Forms.Label lblSQCol;
		private System.Windows.Forms.Label lblSQURL;
		private System.Windows.Forms.Label lblSQToolTip;
		private System.Windows.Forms.Label lblSQImage;
		private System.Windows.Forms.Button btnApplyGrid;
		private System.Windows.Forms.Button btnApplyBackImage;
		private System.Windows.Forms.Button btnApplyBackColor;
		private System.Windows.Forms.Button btnCancelApplyBackColor;
		private System.Windows.Forms.Button btnCancelApplyBackImage;
		private System.Windows.Forms.Button btnCancelApplyGrid;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ToolBarButton tbbInsert;
		private System.Windows.Forms.ToolBarButton tbbClear;
		private System.Windows.Forms.ToolBar toolWire;
		private System.Windows.Forms.ToolBarButton tbbWire;
		private System.Windows.Forms.MenuItem menuItem10;
		private System.Windows.Forms.MenuItem menuItem28;
		private System.Windows.Forms.MenuItem mnuUndo;
		private System.Windows.Forms.MenuItem mnuRedo;
		private System.Windows.Forms.MenuItem mnuClear;
		private System.Windows.Forms.MenuItem mnuInsert;
		private System.Windows.Forms.MenuItem menuItem14;
		private System.Windows.Forms.MenuItem mnuWireMode;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.TextBox txtGroupName;
		private System.Windows.Forms.Label lblGroupName;
		private System.Windows.Forms.MenuItem mnuInsertColumns;
		private System.Windows.Forms.MenuItem mnuInsertRows;
		private System.Windows.Forms.MenuItem mnuSave;
		private System.Windows.Forms.MenuItem mnuOpen;
		private System.Windows.Forms.MenuItem mnuSaveAs;
		private System.Windows.Forms.MenuItem menuItem6;
		private OBTARIX.Controls.UExpander ueGrid;
		private OBTARIX.Controls.UExpander ueBackImage;
		private OBTARIX.Controls.UExpander ueBackColor;
		private System.Windows.Forms.MenuItem mnuNew;
		private System.Windows.Forms.StatusBarPanel stbpanFree;
		private System.Windows.Forms.MenuItem mnuDeleteColumns;
		private System.Windows.Forms.MenuItem mnuDeleteRows;
		private System.Windows.Forms.ToolBarButton tbbBuild;
		private System.Windows.Forms.ToolBarButton tbbPreview;
		private System.Windows.Forms.ToolBar toolBar3;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBar toolBuild;
		private System.Windows.Forms.ToolTip ttp;
		private System.Windows.Forms.Button btnBISetTransColor;
		private System.Windows.Forms.CheckBox chbBITransColor;
		/// <summary>
		/// The chosen transparent colour lives only in this picture box's BackColor. Apply, Cancel
		/// and restore all read or write it there.
		/// </summary>
		private System.Windows.Forms.PictureBox pbBITransColor;
		/// <summary>
		/// Opacity is a percentage from 1 to 100, mirrored by nudBIOpacity. Apply reads the track
		/// bar value.
		/// </summary>
		private System.Windows.Forms.TrackBar tbBIOpacity;
		private XPNumericUpDown nudBIOpacity;
		private System.Windows.Forms.ComboBox cboBIPosition;
		private System.Windows.Forms.Button btnBIClear;
		private System.Windows.Forms.Button btnBIBrowse;
		private System.Windows.Forms.TextBox txtBIFileName;
		/// <summary>
		/// Its items are cleared and rebuilt on every right click in pixgrid_RightMouseClick.
		/// </summary>
		private System.Windows.Forms.ContextMenu cntMenu;
		private System.Windows.Forms.MenuItem mnuEdit;
		private System.Windows.Forms.MenuItem mnuGrid;
		private System.Windows.Forms.MenuItem mnuBuild;
		private System.Windows.Forms.MenuItem mnuPreview;
		private System.Windows.Forms.MenuItem mnuSepRecent;
		private System.Windows.Forms.MenuItem menuItem2;
		/// <summary>
		/// Its child items are cleared and rebuilt by RefreshMRU from the "MRU" config array.
		/// </summary>
		private System.Windows.Forms.MenuItem mnuRecent;
		private System.Windows.Forms.MenuItem mnuOptions;
		private System.Windows.Forms.ToolBar toolOutputFolder;
		private System.Windows.Forms.ToolBar toolBar4;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ToolBarButton tbbOutputFolder;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem mnuExploreOut;
		private System.Windows.Forms.MenuItem mnuAbout;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem mnuFtpUpload;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Only builds the controls. Grid setup, layout restore and the recent list wait for
		/// FMain_Load.
		/// </summary>
		public FMain()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// components holds the image list and tooltip, which are created with it as their
			// container. Disposing it releases them with the form.
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}





		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FMain));
			this.stbar = new System.Windows.Forms.StatusBar();
			this.stbpanGridInfo = new System.Windows.Forms.StatusBarPanel();
			this.stbpanFree = new System.Windows.Forms.StatusBarPanel();
			this.stbpanMouseOver = new System.Windows.Forms.StatusBarPanel();
			this.stbpanSelected = new System.Windows.Forms.StatusBarPanel();
			this.panSquareInfo = new System.Windows.Forms.Panel();
			this.txtGroupName = new System.Windows.Forms.TextBox();
			this.lblGroupName = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.btnSelectAllInGroup = new System.Windows.Forms.Button();
			this.txtSQFileName = new System.Windows.Forms.TextBox();
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.blinkingLabel4 = new OBTARIX.Controls.BlinkingLabel();
			this.blinkingLabel2 = new OBTARIX.Controls.BlinkingLabel();
			this.btnApplySquareInfo = new System.Windows.Forms.Button();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.btnCheckURL = new System.Windows.Forms.Button();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.lbgroup = new ListBoxEx();
			this.txtSqInfoRow = new System.Windows.Forms.TextBox();
			this.lblSQRow = new System.Windows.Forms.Label();
			this.txtSqInfoCol = new System.Windows.Forms.TextBox();
			this.lblSQCol = new System.Windows.Forms.Label();
			this.txtSQToolTip = new System.Windows.Forms.TextBox();
			this.txtSQUrl = new System.Windows.Forms.TextBox();
			this.lblSQURL = new System.Windows.Forms.Label();
			this.grDummySeparator = new System.Windows.Forms.GroupBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.lblSQToolTip = new System.Windows.Forms.Label();
			this.groupBox5 = new System.Windows.Forms.GroupBox();
			this.lblSQImage = new System.Windows.Forms.Label();
			this.btnSQFileBrowse = new System.Windows.Forms.Button();
			this.expnleft = new OBTARIX.Controls.UExpander();
			this.panel1 = new System.Windows.Forms.Panel();
			this.ueGrid = new OBTARIX.Controls.UExpander();
			this.btnCancelApplyGrid = new System.Windows.Forms.Button();
			this.btnApplyGrid = new System.Windows.Forms.Button();
			this.trackSpacesBetweenSquares = new System.Windows.Forms.TrackBar();
			this.label12 = new System.Windows.Forms.Label();
			this.bordercolpick = new MyColorPicker();
			this.nudSpacesBetweenSquares = new XPNumericUpDown();
			this.label9 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.ueBackImage = new OBTARIX.Controls.UExpander();
			this.btnBISetTransColor = new System.Windows.Forms.Button();
			this.chbBITransColor = new System.Windows.Forms.CheckBox();
			this.pbBITransColor = new System.Windows.Forms.PictureBox();
			this.tbBIOpacity = new System.Windows.Forms.TrackBar();
			this.btnCancelApplyBackImage = new System.Windows.Forms.Button();
			this.btnApplyBackImage = new System.Windows.Forms.Button();
			this.nudBIOpacity = new XPNumericUpDown();
			this.label10 = new System.Windows.Forms.Label();
			this.cboBIPosition = new System.Windows.Forms.ComboBox();
			this.label8 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.btnBIClear = new System.Windows.Forms.Button();
			this.btnBIBrowse = new System.Windows.Forms.Button();
			this.txtBIFileName = new System.Windows.Forms.TextBox();
			this.ueBackColor = new OBTARIX.Controls.UExpander();
			this.btnCancelApplyBackColor = new System.Windows.Forms.Button();
			this.btnApplyBackColor = new System.Windows.Forms.Button();
			this.backcolorpick = new MyColorPicker();
			this.panGrid = new System.Windows.Forms.Panel();
			this.panMain = new System.Windows.Forms.Panel();
			this.pixgrid = new PixelGrid();
			this.panToolbar = new System.Windows.Forms.Panel();
			this.toolBar4 = new System.Windows.Forms.ToolBar();
			this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
			this.ilTool1 = new System.Windows.Forms.ImageList(this.components);
			this.toolOutputFolder = new System.Windows.Forms.ToolBar();
			this.tbbOutputFolder = new System.Windows.Forms.ToolBarButton();
			this.toolBar3 = new System.Windows.Forms.ToolBar();
			this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
			this.toolBuild = new System.Windows.Forms.ToolBar();
			this.tbbBuild = new System.Windows.Forms.ToolBarButton();
			this.tbbPreview = new System.Windows.Forms.ToolBarButton();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.toolWire = new System.Windows.Forms.ToolBar();
			this.tbbWire = new System.Windows.Forms.ToolBarButton();
			this.toolBar10 = new System.Windows.Forms.ToolBar();
			this.toolBarButton14 = new System.Windows.Forms.ToolBarButton();
			this.toolBar9 = new System.Windows.Forms.ToolBar();
			this.toolBarButton13 = new System.Windows.Forms.ToolBarButton();
			this.toolBar7 = new System.Windows.Forms.ToolBar();
			this.toolBarButton11 = new System.Windows.Forms.ToolBarButton();
			this.toolBar6 = new System.Windows.Forms.ToolBar();
			this.toolBarButton10 = new System.Windows.Forms.ToolBarButton();
			this.toolOptions = new System.Windows.Forms.ToolBar();
			this.tbbOptions = new System.Windows.Forms.ToolBarButton();
			this.toolGroup = new System.Windows.Forms.ToolBar();
			this.tbbClear = new System.Windows.Forms.ToolBarButton();
			this.tbbInsert = new System.Windows.Forms.ToolBarButton();
			this.toolUndoRedo = new System.Windows.Forms.ToolBar();
			this.tbbUndo = new System.Windows.Forms.ToolBarButton();
			this.tbbRedo = new System.Windows.Forms.ToolBarButton();
			this.pbZoom = new System.Windows.Forms.PictureBox();
			this.cboZoom = new System.Windows.Forms.ComboBox();
			this.toolFile = new System.Windows.Forms.ToolBar();
			this.tbbNew = new System.Windows.Forms.ToolBarButton();
			this.tbbOpen = new System.Windows.Forms.ToolBarButton();
			this.tbbSave = new System.Windows.Forms.ToolBarButton();
			this.mnuMain = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.mnuNew = new System.Windows.Forms.MenuItem();
			this.mnuOpen = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.mnuSave = new System.Windows.Forms.MenuItem();
			this.mnuSaveAs = new System.Windows.Forms.MenuItem();
			this.mnuSepRecent = new System.Windows.Forms.MenuItem();
			this.mnuRecent = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.menuItem13 = new System.Windows.Forms.MenuItem();
			this.mnuEdit = new System.Windows.Forms.MenuItem();
			this.mnuUndo = new System.Windows.Forms.MenuItem();
			this.mnuRedo = new System.Windows.Forms.MenuItem();
			this.menuItem15 = new System.Windows.Forms.MenuItem();
			this.mnuInsert = new System.Windows.Forms.MenuItem();
			this.menuItem14 = new System.Windows.Forms.MenuItem();
			this.mnuClear = new System.Windows.Forms.MenuItem();
			this.menuItem10 = new System.Windows.Forms.MenuItem();
			this.mnuWireMode = new System.Windows.Forms.MenuItem();
			this.menuItem23 = new System.Windows.Forms.MenuItem();
			this.mnuBuild = new System.Windows.Forms.MenuItem();
			this.mnuPreview = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.mnuExploreOut = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mnuFtpUpload = new System.Windows.Forms.MenuItem();
			this.mnuGrid = new System.Windows.Forms.MenuItem();
			this.mnuInsertColumns = new System.Windows.Forms.MenuItem();
			this.mnuInsertRows = new System.Windows.Forms.MenuItem();
			this.menuItem22 = new System.Windows.Forms.MenuItem();
			this.mnuDeleteColumns = new System.Windows.Forms.MenuItem();
			this.mnuDeleteRows = new System.Windows.Forms.MenuItem();
			this.menuItem28 = new System.Windows.Forms.MenuItem();
			this.mnuOptions = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItem19 = new System.Windows.Forms.MenuItem();
			this.menuItem20 = new System.Windows.Forms.MenuItem();
			this.mnuAbout = new System.Windows.Forms.MenuItem();
			this.ttp = new System.Windows.Forms.ToolTip(this.components);
			this.cntMenu = new System.Windows.Forms.ContextMenu();
			((System.ComponentModel.ISupportInitialize)(this.stbpanGridInfo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanFree)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanMouseOver)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanSelected)).BeginInit();
			this.panSquareInfo.SuspendLayout();
			this.expnleft.SuspendLayout();
			this.panel1.SuspendLayout();
			this.ueGrid.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.trackSpacesBetweenSquares)).BeginInit();
			this.ueBackImage.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.tbBIOpacity)).BeginInit();
			this.ueBackColor.SuspendLayout();
			this.panGrid.SuspendLayout();
			this.panMain.SuspendLayout();
			this.panToolbar.SuspendLayout();
			this.SuspendLayout();
			// 
			// stbar
			// 
			this.stbar.Location = new System.Drawing.Point(0, 528);
			this.stbar.Name = "stbar";
			this.stbar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																					 this.stbpanGridInfo,
																					 this.stbpanFree,
																					 this.stbpanMouseOver,
																					 this.stbpanSelected});
			this.stbar.ShowPanels = true;
			this.stbar.Size = new System.Drawing.Size(792, 22);
			this.stbar.TabIndex = 1;
			this.stbar.Text = "statusBar1";
			// 
			// stbpanGridInfo
			// 
			this.stbpanGridInfo.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.stbpanGridInfo.Width = 281;
			// 
			// stbpanFree
			// 
			this.stbpanFree.Width = 210;
			// 
			// stbpanMouseOver
			// 
			this.stbpanMouseOver.Width = 155;
			// 
			// stbpanSelected
			// 
			this.stbpanSelected.Width = 130;
			// 
			// panSquareInfo
			// 
			this.panSquareInfo.Controls.Add(this.txtGroupName);
			this.panSquareInfo.Controls.Add(this.lblGroupName);
			this.panSquareInfo.Controls.Add(this.label2);
			this.panSquareInfo.Controls.Add(this.label1);
			this.panSquareInfo.Controls.Add(this.btnSelectAllInGroup);
			this.panSquareInfo.Controls.Add(this.txtSQFileName);
			this.panSquareInfo.Controls.Add(this.groupBox4);
			this.panSquareInfo.Controls.Add(this.blinkingLabel4);
			this.panSquareInfo.Controls.Add(this.blinkingLabel2);
			this.panSquareInfo.Controls.Add(this.btnApplySquareInfo);
			this.panSquareInfo.Controls.Add(this.groupBox3);
			this.panSquareInfo.Controls.Add(this.btnCheckURL);
			this.panSquareInfo.Controls.Add(this.groupBox2);
			this.panSquareInfo.Controls.Add(this.lbgroup);
			this.panSquareInfo.Controls.Add(this.txtSqInfoRow);
			this.panSquareInfo.Controls.Add(this.lblSQRow);
			this.panSquareInfo.Controls.Add(this.txtSqInfoCol);
			this.panSquareInfo.Controls.Add(this.lblSQCol);
			this.panSquareInfo.Controls.Add(this.txtSQToolTip);
			this.panSquareInfo.Controls.Add(this.txtSQUrl);
			this.panSquareInfo.Controls.Add(this.lblSQURL);
			this.panSquareInfo.Controls.Add(this.grDummySeparator);
			this.panSquareInfo.Controls.Add(this.groupBox1);
			this.panSquareInfo.Controls.Add(this.lblSQToolTip);
			this.panSquareInfo.Controls.Add(this.groupBox5);
			this.panSquareInfo.Controls.Add(this.lblSQImage);
			this.panSquareInfo.Controls.Add(this.btnSQFileBrowse);
			this.panSquareInfo.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panSquareInfo.Location = new System.Drawing.Point(0, 377);
			this.panSquareInfo.Name = "panSquareInfo";
			this.panSquareInfo.Size = new System.Drawing.Size(792, 151);
			this.panSquareInfo.TabIndex = 2;
			// 
			// txtGroupName
			// 
			this.txtGroupName.Location = new System.Drawing.Point(10, 122);
			this.txtGroupName.Name = "txtGroupName";
			this.txtGroupName.Size = new System.Drawing.Size(94, 20);
			this.txtGroupName.TabIndex = 30;
			this.txtGroupName.Text = "";
			this.txtGroupName.TextChanged += new System.EventHandler(this.txtInfo_TextChanged);
			// 
			// lblGroupName
			// 
			this.lblGroupName.Location = new System.Drawing.Point(8, 103);
			this.lblGroupName.Name = "lblGroupName";
			this.lblGroupName.Size = new System.Drawing.Size(100, 20);
			this.lblGroupName.TabIndex = 31;
			this.lblGroupName.Text = "Group name:";
			this.lblGroupName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label2
			// 
			this.label2.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.label2.Location = new System.Drawing.Point(704, 56);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(36, 20);
			this.label2.TabIndex = 29;
			this.label2.Text = " Row";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label1
			// 
			this.label1.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.label1.Location = new System.Drawing.Point(668, 56);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(36, 20);
			this.label1.TabIndex = 28;
			this.label1.Text = "Col";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnSelectAllInGroup
			// 
			this.btnSelectAllInGroup.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnSelectAllInGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSelectAllInGroup.Location = new System.Drawing.Point(667, 29);
			this.btnSelectAllInGroup.Name = "btnSelectAllInGroup";
			this.btnSelectAllInGroup.Size = new System.Drawing.Size(117, 23);
			this.btnSelectAllInGroup.TabIndex = 27;
			this.btnSelectAllInGroup.Text = "Select all...";
			this.ttp.SetToolTip(this.btnSelectAllInGroup, "Select all sqhares in this group");
			this.btnSelectAllInGroup.Click += new System.EventHandler(this.btnSelectAllInGroup_Click);
			// 
			// txtSQFileName
			// 
			this.txtSQFileName.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.txtSQFileName.Location = new System.Drawing.Point(173, 122);
			this.txtSQFileName.Name = "txtSQFileName";
			this.txtSQFileName.ReadOnly = true;
			this.txtSQFileName.Size = new System.Drawing.Size(331, 20);
			this.txtSQFileName.TabIndex = 24;
			this.txtSQFileName.Text = "";
			// 
			// groupBox4
			// 
			this.groupBox4.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.groupBox4.Location = new System.Drawing.Point(0, 148);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.Size = new System.Drawing.Size(800, 3);
			this.groupBox4.TabIndex = 21;
			this.groupBox4.TabStop = false;
			// 
			// blinkingLabel4
			// 
			this.blinkingLabel4.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.blinkingLabel4.BackColor = System.Drawing.SystemColors.Info;
			this.blinkingLabel4.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
			this.blinkingLabel4.ForeColor = System.Drawing.SystemColors.InfoText;
			this.blinkingLabel4.Location = new System.Drawing.Point(0, 2);
			this.blinkingLabel4.Name = "blinkingLabel4";
			this.blinkingLabel4.Size = new System.Drawing.Size(657, 20);
			this.blinkingLabel4.TabIndex = 20;
			this.blinkingLabel4.Text = "Square properties";
			// 
			// blinkingLabel2
			// 
			this.blinkingLabel2.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.blinkingLabel2.BackColor = System.Drawing.SystemColors.Info;
			this.blinkingLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner;
			this.blinkingLabel2.ForeColor = System.Drawing.SystemColors.InfoText;
			this.blinkingLabel2.Location = new System.Drawing.Point(656, 2);
			this.blinkingLabel2.Name = "blinkingLabel2";
			this.blinkingLabel2.Size = new System.Drawing.Size(136, 20);
			this.blinkingLabel2.TabIndex = 18;
			this.blinkingLabel2.Text = "Squares in same group";
			// 
			// btnApplySquareInfo
			// 
			this.btnApplySquareInfo.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnApplySquareInfo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApplySquareInfo.Location = new System.Drawing.Point(568, 103);
			this.btnApplySquareInfo.Name = "btnApplySquareInfo";
			this.btnApplySquareInfo.Size = new System.Drawing.Size(78, 40);
			this.btnApplySquareInfo.TabIndex = 16;
			this.btnApplySquareInfo.Text = "Apply";
			this.ttp.SetToolTip(this.btnApplySquareInfo, "Apply info values to all squares in this group");
			this.btnApplySquareInfo.Click += new System.EventHandler(this.btnApplySquareInfo_Click);
			// 
			// groupBox3
			// 
			this.groupBox3.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Right);
			this.groupBox3.Location = new System.Drawing.Point(556, 28);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(2, 132);
			this.groupBox3.TabIndex = 15;
			this.groupBox3.TabStop = false;
			this.groupBox3.Visible = false;
			// 
			// btnCheckURL
			// 
			this.btnCheckURL.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnCheckURL.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCheckURL.Location = new System.Drawing.Point(568, 29);
			this.btnCheckURL.Name = "btnCheckURL";
			this.btnCheckURL.Size = new System.Drawing.Size(78, 23);
			this.btnCheckURL.TabIndex = 14;
			this.btnCheckURL.Text = "Check URL";
			this.ttp.SetToolTip(this.btnCheckURL, "Check URL");
			this.btnCheckURL.Click += new System.EventHandler(this.btnCheckURL_Click);
			// 
			// groupBox2
			// 
			this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Right);
			this.groupBox2.Location = new System.Drawing.Point(656, -4);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(2, 164);
			this.groupBox2.TabIndex = 12;
			this.groupBox2.TabStop = false;
			// 
			// lbgroup
			// 
			this.lbgroup.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Right);
			this.lbgroup.IntegralHeight = false;
			this.lbgroup.Location = new System.Drawing.Point(667, 76);
			this.lbgroup.Name = "lbgroup";
			this.lbgroup.Size = new System.Drawing.Size(116, 64);
			this.lbgroup.TabIndex = 11;
			// 
			// txtSqInfoRow
			// 
			this.txtSqInfoRow.Location = new System.Drawing.Point(42, 56);
			this.txtSqInfoRow.Name = "txtSqInfoRow";
			this.txtSqInfoRow.ReadOnly = true;
			this.txtSqInfoRow.Size = new System.Drawing.Size(32, 20);
			this.txtSqInfoRow.TabIndex = 9;
			this.txtSqInfoRow.TabStop = false;
			this.txtSqInfoRow.Text = "";
			// 
			// lblSQRow
			// 
			this.lblSQRow.Location = new System.Drawing.Point(8, 54);
			this.lblSQRow.Name = "lblSQRow";
			this.lblSQRow.Size = new System.Drawing.Size(72, 23);
			this.lblSQRow.TabIndex = 8;
			this.lblSQRow.Text = "Row:";
			this.lblSQRow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtSqInfoCol
			// 
			this.txtSqInfoCol.Location = new System.Drawing.Point(42, 30);
			this.txtSqInfoCol.Name = "txtSqInfoCol";
			this.txtSqInfoCol.ReadOnly = true;
			this.txtSqInfoCol.Size = new System.Drawing.Size(32, 20);
			this.txtSqInfoCol.TabIndex = 7;
			this.txtSqInfoCol.TabStop = false;
			this.txtSqInfoCol.Text = "";
			// 
			// lblSQCol
			// 
			this.lblSQCol.Location = new System.Drawing.Point(8, 28);
			this.lblSQCol.Name = "lblSQCol";
			this.lblSQCol.Size = new System.Drawing.Size(72, 23);
			this.lblSQCol.TabIndex = 6;
			this.lblSQCol.Text = "Col:";
			this.lblSQCol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtSQToolTip
			// 
			this.txtSQToolTip.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.txtSQToolTip.Location = new System.Drawing.Point(173, 56);
			this.txtSQToolTip.MaxLength = 100;
			this.txtSQToolTip.Multiline = true;
			this.txtSQToolTip.Name = "txtSQToolTip";
			this.txtSQToolTip.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtSQToolTip.Size = new System.Drawing.Size(368, 60);
			this.txtSQToolTip.TabIndex = 3;
			this.txtSQToolTip.Text = "";
			this.txtSQToolTip.TextChanged += new System.EventHandler(this.txtInfo_TextChanged);
			// 
			// txtSQUrl
			// 
			this.txtSQUrl.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.txtSQUrl.Location = new System.Drawing.Point(173, 30);
			this.txtSQUrl.Name = "txtSQUrl";
			this.txtSQUrl.Size = new System.Drawing.Size(368, 20);
			this.txtSQUrl.TabIndex = 1;
			this.txtSQUrl.Text = "";
			this.txtSQUrl.TextChanged += new System.EventHandler(this.txtInfo_TextChanged);
			// 
			// lblSQURL
			// 
			this.lblSQURL.Location = new System.Drawing.Point(127, 30);
			this.lblSQURL.Name = "lblSQURL";
			this.lblSQURL.Size = new System.Drawing.Size(100, 20);
			this.lblSQURL.TabIndex = 2;
			this.lblSQURL.Text = "URL:";
			this.lblSQURL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// grDummySeparator
			// 
			this.grDummySeparator.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.grDummySeparator.Location = new System.Drawing.Point(-1, -1);
			this.grDummySeparator.Name = "grDummySeparator";
			this.grDummySeparator.Size = new System.Drawing.Size(795, 3);
			this.grDummySeparator.TabIndex = 0;
			this.grDummySeparator.TabStop = false;
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left);
			this.groupBox1.Location = new System.Drawing.Point(84, 28);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(2, 132);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			this.groupBox1.Visible = false;
			// 
			// lblSQToolTip
			// 
			this.lblSQToolTip.Location = new System.Drawing.Point(127, 54);
			this.lblSQToolTip.Name = "lblSQToolTip";
			this.lblSQToolTip.Size = new System.Drawing.Size(138, 20);
			this.lblSQToolTip.TabIndex = 10;
			this.lblSQToolTip.Text = "Tooltip:";
			this.lblSQToolTip.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox5
			// 
			this.groupBox5.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.groupBox5.Location = new System.Drawing.Point(0, 121);
			this.groupBox5.Name = "groupBox5";
			this.groupBox5.Size = new System.Drawing.Size(658, 3);
			this.groupBox5.TabIndex = 23;
			this.groupBox5.TabStop = false;
			this.groupBox5.Text = "groupBox5";
			this.groupBox5.Visible = false;
			// 
			// lblSQImage
			// 
			this.lblSQImage.Location = new System.Drawing.Point(128, 121);
			this.lblSQImage.Name = "lblSQImage";
			this.lblSQImage.Size = new System.Drawing.Size(100, 20);
			this.lblSQImage.TabIndex = 26;
			this.lblSQImage.Text = "Image:";
			this.lblSQImage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnSQFileBrowse
			// 
			this.btnSQFileBrowse.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnSQFileBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnSQFileBrowse.Location = new System.Drawing.Point(510, 121);
			this.btnSQFileBrowse.Name = "btnSQFileBrowse";
			this.btnSQFileBrowse.Size = new System.Drawing.Size(32, 22);
			this.btnSQFileBrowse.TabIndex = 25;
			this.btnSQFileBrowse.Text = "...";
			this.ttp.SetToolTip(this.btnSQFileBrowse, "Preview image with default viewer");
			this.btnSQFileBrowse.Click += new System.EventHandler(this.btnSQFileBrowse_Click);
			// 
			// expnleft
			// 
			this.expnleft.CaptionColor1 = System.Drawing.SystemColors.Info;
			this.expnleft.CaptionColor2 = System.Drawing.SystemColors.Info;
			this.expnleft.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.expnleft.CaptionText = "Squares grid project properties";
			this.expnleft.CaptionTextAlignment = System.Windows.Forms.HorizontalAlignment.Left;
			this.expnleft.Controls.Add(this.panel1);
			this.expnleft.Dock = System.Windows.Forms.DockStyle.Left;
			this.expnleft.DockPadding.Right = 21;
			this.expnleft.Expanded = true;
			this.expnleft.Location = new System.Drawing.Point(0, 0);
			this.expnleft.Name = "expnleft";
			this.expnleft.Size = new System.Drawing.Size(260, 342);
			this.expnleft.TabIndex = 20;
			this.expnleft.OnCollapse += new OBTARIX.Controls.UExpander.OnCollapseEventHandler(this.expnleft_OnCollapse);
			this.expnleft.OnExpande += new OBTARIX.Controls.UExpander.OnExpandeEventHandler(this.expnleft_OnExpande);
			// 
			// panel1
			// 
			this.panel1.AutoScroll = true;
			this.panel1.Controls.Add(this.ueGrid);
			this.panel1.Controls.Add(this.ueBackImage);
			this.panel1.Controls.Add(this.ueBackColor);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(239, 342);
			this.panel1.TabIndex = 34;
			// 
			// ueGrid
			// 
			this.ueGrid.CaptionColor1 = System.Drawing.SystemColors.Info;
			this.ueGrid.CaptionColor2 = System.Drawing.SystemColors.Info;
			this.ueGrid.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.ueGrid.CaptionPosition = OBTARIX.Controls.ECaptionPosition.Top;
			this.ueGrid.CaptionSize = 19;
			this.ueGrid.CaptionText = "Squares";
			this.ueGrid.CaptionTextAlignment = System.Windows.Forms.HorizontalAlignment.Center;
			this.ueGrid.Controls.Add(this.btnCancelApplyGrid);
			this.ueGrid.Controls.Add(this.btnApplyGrid);
			this.ueGrid.Controls.Add(this.trackSpacesBetweenSquares);
			this.ueGrid.Controls.Add(this.label12);
			this.ueGrid.Controls.Add(this.bordercolpick);
			this.ueGrid.Controls.Add(this.nudSpacesBetweenSquares);
			this.ueGrid.Controls.Add(this.label9);
			this.ueGrid.Controls.Add(this.label6);
			this.ueGrid.Dock = System.Windows.Forms.DockStyle.Top;
			this.ueGrid.DockPadding.Top = 19;
			this.ueGrid.Expanded = true;
			this.ueGrid.Location = new System.Drawing.Point(0, 407);
			this.ueGrid.Name = "ueGrid";
			this.ueGrid.Size = new System.Drawing.Size(222, 230);
			this.ueGrid.TabIndex = 35;
			this.ueGrid.TabStop = false;
			// 
			// btnCancelApplyGrid
			// 
			this.btnCancelApplyGrid.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancelApplyGrid.Location = new System.Drawing.Point(9, 201);
			this.btnCancelApplyGrid.Name = "btnCancelApplyGrid";
			this.btnCancelApplyGrid.Size = new System.Drawing.Size(80, 21);
			this.btnCancelApplyGrid.TabIndex = 45;
			this.btnCancelApplyGrid.TabStop = false;
			this.btnCancelApplyGrid.Text = "Cancel";
			this.btnCancelApplyGrid.Click += new System.EventHandler(this.btnCancelApplyGrid_Click);
			// 
			// btnApplyGrid
			// 
			this.btnApplyGrid.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnApplyGrid.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApplyGrid.Location = new System.Drawing.Point(132, 201);
			this.btnApplyGrid.Name = "btnApplyGrid";
			this.btnApplyGrid.Size = new System.Drawing.Size(80, 21);
			this.btnApplyGrid.TabIndex = 44;
			this.btnApplyGrid.TabStop = false;
			this.btnApplyGrid.Text = "Apply";
			this.btnApplyGrid.Click += new System.EventHandler(this.btnApplyGrid_Click);
			// 
			// trackSpacesBetweenSquares
			// 
			this.trackSpacesBetweenSquares.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.trackSpacesBetweenSquares.AutoSize = false;
			this.trackSpacesBetweenSquares.LargeChange = 2;
			this.trackSpacesBetweenSquares.Location = new System.Drawing.Point(2, 40);
			this.trackSpacesBetweenSquares.Name = "trackSpacesBetweenSquares";
			this.trackSpacesBetweenSquares.Size = new System.Drawing.Size(163, 40);
			this.trackSpacesBetweenSquares.TabIndex = 31;
			this.trackSpacesBetweenSquares.TabStop = false;
			this.trackSpacesBetweenSquares.Scroll += new System.EventHandler(this.trackSpacesBetweenSquares_Scroll);
			// 
			// label12
			// 
			this.label12.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.label12.Location = new System.Drawing.Point(8, 78);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(209, 16);
			this.label12.TabIndex = 43;
			this.label12.Text = "Border color:";
			this.label12.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// bordercolpick
			// 
			this.bordercolpick.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.bordercolpick.Color = System.Drawing.Color.Empty;
			this.bordercolpick.Location = new System.Drawing.Point(0, 92);
			this.bordercolpick.Name = "bordercolpick";
			this.bordercolpick.Size = new System.Drawing.Size(222, 105);
			this.bordercolpick.TabIndex = 42;
			this.bordercolpick.TabStop = false;
			this.bordercolpick.ColorChanged += new System.EventHandler(this.bordercolpick_ColorChanged);
			// 
			// nudSpacesBetweenSquares
			// 
			this.nudSpacesBetweenSquares.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.nudSpacesBetweenSquares.AutoSize = false;
			this.nudSpacesBetweenSquares.Location = new System.Drawing.Point(167, 42);
			this.nudSpacesBetweenSquares.Maximum = 10;
			this.nudSpacesBetweenSquares.Minimum = 0;
			this.nudSpacesBetweenSquares.Name = "nudSpacesBetweenSquares";
			this.nudSpacesBetweenSquares.Size = new System.Drawing.Size(44, 20);
			this.nudSpacesBetweenSquares.TabIndex = 41;
			this.nudSpacesBetweenSquares.TabStop = false;
			this.nudSpacesBetweenSquares.Text = "0";
			this.nudSpacesBetweenSquares.Value = 0;
			this.nudSpacesBetweenSquares.TextChanged += new System.EventHandler(this.nudSpacesBetweenSquares_TextChanged);
			// 
			// label9
			// 
			this.label9.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.label9.Location = new System.Drawing.Point(168, 62);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(24, 16);
			this.label9.TabIndex = 40;
			this.label9.Text = "px";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label6
			// 
			this.label6.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.label6.Location = new System.Drawing.Point(8, 23);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(209, 16);
			this.label6.TabIndex = 30;
			this.label6.Text = "Space between squares:";
			this.label6.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// ueBackImage
			// 
			this.ueBackImage.CaptionColor1 = System.Drawing.SystemColors.Info;
			this.ueBackImage.CaptionColor2 = System.Drawing.SystemColors.Info;
			this.ueBackImage.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.ueBackImage.CaptionPosition = OBTARIX.Controls.ECaptionPosition.Top;
			this.ueBackImage.CaptionSize = 19;
			this.ueBackImage.CaptionText = "Background image";
			this.ueBackImage.CaptionTextAlignment = System.Windows.Forms.HorizontalAlignment.Center;
			this.ueBackImage.Controls.Add(this.btnBISetTransColor);
			this.ueBackImage.Controls.Add(this.chbBITransColor);
			this.ueBackImage.Controls.Add(this.pbBITransColor);
			this.ueBackImage.Controls.Add(this.tbBIOpacity);
			this.ueBackImage.Controls.Add(this.btnCancelApplyBackImage);
			this.ueBackImage.Controls.Add(this.btnApplyBackImage);
			this.ueBackImage.Controls.Add(this.nudBIOpacity);
			this.ueBackImage.Controls.Add(this.label10);
			this.ueBackImage.Controls.Add(this.cboBIPosition);
			this.ueBackImage.Controls.Add(this.label8);
			this.ueBackImage.Controls.Add(this.label7);
			this.ueBackImage.Controls.Add(this.btnBIClear);
			this.ueBackImage.Controls.Add(this.btnBIBrowse);
			this.ueBackImage.Controls.Add(this.txtBIFileName);
			this.ueBackImage.Dock = System.Windows.Forms.DockStyle.Top;
			this.ueBackImage.DockPadding.Top = 19;
			this.ueBackImage.Expanded = true;
			this.ueBackImage.Location = new System.Drawing.Point(0, 154);
			this.ueBackImage.Name = "ueBackImage";
			this.ueBackImage.Size = new System.Drawing.Size(222, 253);
			this.ueBackImage.TabIndex = 34;
			this.ueBackImage.TabStop = false;
			// 
			// btnBISetTransColor
			// 
			this.btnBISetTransColor.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBISetTransColor.Location = new System.Drawing.Point(76, 193);
			this.btnBISetTransColor.Name = "btnBISetTransColor";
			this.btnBISetTransColor.Size = new System.Drawing.Size(56, 22);
			this.btnBISetTransColor.TabIndex = 48;
			this.btnBISetTransColor.TabStop = false;
			this.btnBISetTransColor.Text = "Change";
			this.btnBISetTransColor.Click += new System.EventHandler(this.btnBISetTransColor_Click);
			// 
			// chbBITransColor
			// 
			this.chbBITransColor.Location = new System.Drawing.Point(10, 172);
			this.chbBITransColor.Name = "chbBITransColor";
			this.chbBITransColor.Size = new System.Drawing.Size(198, 20);
			this.chbBITransColor.TabIndex = 47;
			this.chbBITransColor.TabStop = false;
			this.chbBITransColor.Text = "Image transparent color";
			this.chbBITransColor.CheckedChanged += new System.EventHandler(this.chbBITransColor_CheckedChanged);
			// 
			// pbBITransColor
			// 
			this.pbBITransColor.BackColor = System.Drawing.Color.White;
			this.pbBITransColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pbBITransColor.Location = new System.Drawing.Point(28, 194);
			this.pbBITransColor.Name = "pbBITransColor";
			this.pbBITransColor.Size = new System.Drawing.Size(44, 20);
			this.pbBITransColor.TabIndex = 46;
			this.pbBITransColor.TabStop = false;
			// 
			// tbBIOpacity
			// 
			this.tbBIOpacity.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.tbBIOpacity.AutoSize = false;
			this.tbBIOpacity.LargeChange = 2;
			this.tbBIOpacity.Location = new System.Drawing.Point(2, 132);
			this.tbBIOpacity.Maximum = 100;
			this.tbBIOpacity.Minimum = 1;
			this.tbBIOpacity.Name = "tbBIOpacity";
			this.tbBIOpacity.Size = new System.Drawing.Size(163, 40);
			this.tbBIOpacity.TabIndex = 37;
			this.tbBIOpacity.TabStop = false;
			this.tbBIOpacity.TickFrequency = 5;
			this.tbBIOpacity.Value = 1;
			this.tbBIOpacity.Scroll += new System.EventHandler(this.tbBIOpacity_Scroll);
			// 
			// btnCancelApplyBackImage
			// 
			this.btnCancelApplyBackImage.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancelApplyBackImage.Location = new System.Drawing.Point(9, 224);
			this.btnCancelApplyBackImage.Name = "btnCancelApplyBackImage";
			this.btnCancelApplyBackImage.Size = new System.Drawing.Size(80, 21);
			this.btnCancelApplyBackImage.TabIndex = 44;
			this.btnCancelApplyBackImage.TabStop = false;
			this.btnCancelApplyBackImage.Text = "Cancel";
			this.btnCancelApplyBackImage.Click += new System.EventHandler(this.btnCancelApplyBackImage_Click);
			// 
			// btnApplyBackImage
			// 
			this.btnApplyBackImage.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnApplyBackImage.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApplyBackImage.Location = new System.Drawing.Point(132, 224);
			this.btnApplyBackImage.Name = "btnApplyBackImage";
			this.btnApplyBackImage.Size = new System.Drawing.Size(80, 21);
			this.btnApplyBackImage.TabIndex = 43;
			this.btnApplyBackImage.TabStop = false;
			this.btnApplyBackImage.Text = "Apply";
			this.btnApplyBackImage.Click += new System.EventHandler(this.btnApplyBackImage_Click);
			// 
			// nudBIOpacity
			// 
			this.nudBIOpacity.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.nudBIOpacity.AutoSize = false;
			this.nudBIOpacity.Location = new System.Drawing.Point(167, 134);
			this.nudBIOpacity.Maximum = 100;
			this.nudBIOpacity.Minimum = 1;
			this.nudBIOpacity.Name = "nudBIOpacity";
			this.nudBIOpacity.Size = new System.Drawing.Size(44, 20);
			this.nudBIOpacity.TabIndex = 42;
			this.nudBIOpacity.TabStop = false;
			this.nudBIOpacity.Text = "1";
			this.nudBIOpacity.Value = 1;
			this.nudBIOpacity.Validated += new System.EventHandler(this.nudBIOpacity_TextChanged);
			this.nudBIOpacity.TextChanged += new System.EventHandler(this.nudBIOpacity_TextChanged);
			// 
			// label10
			// 
			this.label10.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.label10.Location = new System.Drawing.Point(8, 74);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(209, 16);
			this.label10.TabIndex = 41;
			this.label10.Text = "Position:";
			this.label10.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// cboBIPosition
			// 
			this.cboBIPosition.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.cboBIPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboBIPosition.Items.AddRange(new object[] {
															   "Center",
															   "Top - Left",
															   "Top - Right",
															   "Bottom - Left",
															   "Bottom - Right",
															   "Stretch Image"});
			this.cboBIPosition.Location = new System.Drawing.Point(10, 91);
			this.cboBIPosition.Name = "cboBIPosition";
			this.cboBIPosition.Size = new System.Drawing.Size(201, 21);
			this.cboBIPosition.TabIndex = 40;
			this.cboBIPosition.TabStop = false;
			this.cboBIPosition.SelectedIndexChanged += new System.EventHandler(this.cboBIPosition_SelectedIndexChanged);
			// 
			// label8
			// 
			this.label8.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.label8.Location = new System.Drawing.Point(168, 155);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(24, 16);
			this.label8.TabIndex = 39;
			this.label8.Text = "%";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label7
			// 
			this.label7.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.label7.Location = new System.Drawing.Point(8, 115);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(209, 16);
			this.label7.TabIndex = 36;
			this.label7.Text = "Image opacity: ";
			this.label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// btnBIClear
			// 
			this.btnBIClear.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBIClear.Location = new System.Drawing.Point(10, 48);
			this.btnBIClear.Name = "btnBIClear";
			this.btnBIClear.Size = new System.Drawing.Size(64, 22);
			this.btnBIClear.TabIndex = 35;
			this.btnBIClear.TabStop = false;
			this.btnBIClear.Text = "Clear";
			this.btnBIClear.Click += new System.EventHandler(this.btnBIClear_Click);
			// 
			// btnBIBrowse
			// 
			this.btnBIBrowse.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnBIBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnBIBrowse.Location = new System.Drawing.Point(151, 48);
			this.btnBIBrowse.Name = "btnBIBrowse";
			this.btnBIBrowse.Size = new System.Drawing.Size(60, 22);
			this.btnBIBrowse.TabIndex = 34;
			this.btnBIBrowse.TabStop = false;
			this.btnBIBrowse.Text = "Browse";
			this.btnBIBrowse.Click += new System.EventHandler(this.btnBIBrowse_Click);
			// 
			// txtBIFileName
			// 
			this.txtBIFileName.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.txtBIFileName.Location = new System.Drawing.Point(10, 24);
			this.txtBIFileName.Name = "txtBIFileName";
			this.txtBIFileName.ReadOnly = true;
			this.txtBIFileName.Size = new System.Drawing.Size(201, 20);
			this.txtBIFileName.TabIndex = 33;
			this.txtBIFileName.TabStop = false;
			this.txtBIFileName.Text = "";
			// 
			// ueBackColor
			// 
			this.ueBackColor.CaptionColor1 = System.Drawing.SystemColors.Info;
			this.ueBackColor.CaptionColor2 = System.Drawing.SystemColors.Info;
			this.ueBackColor.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.ueBackColor.CaptionPosition = OBTARIX.Controls.ECaptionPosition.Top;
			this.ueBackColor.CaptionSize = 19;
			this.ueBackColor.CaptionText = "Background color";
			this.ueBackColor.CaptionTextAlignment = System.Windows.Forms.HorizontalAlignment.Center;
			this.ueBackColor.Controls.Add(this.btnCancelApplyBackColor);
			this.ueBackColor.Controls.Add(this.btnApplyBackColor);
			this.ueBackColor.Controls.Add(this.backcolorpick);
			this.ueBackColor.Dock = System.Windows.Forms.DockStyle.Top;
			this.ueBackColor.DockPadding.Top = 19;
			this.ueBackColor.Expanded = true;
			this.ueBackColor.Location = new System.Drawing.Point(0, 0);
			this.ueBackColor.Name = "ueBackColor";
			this.ueBackColor.Size = new System.Drawing.Size(222, 154);
			this.ueBackColor.TabIndex = 33;
			this.ueBackColor.TabStop = false;
			// 
			// btnCancelApplyBackColor
			// 
			this.btnCancelApplyBackColor.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancelApplyBackColor.Location = new System.Drawing.Point(9, 126);
			this.btnCancelApplyBackColor.Name = "btnCancelApplyBackColor";
			this.btnCancelApplyBackColor.Size = new System.Drawing.Size(80, 21);
			this.btnCancelApplyBackColor.TabIndex = 2;
			this.btnCancelApplyBackColor.TabStop = false;
			this.btnCancelApplyBackColor.Text = "Cancel";
			this.btnCancelApplyBackColor.Click += new System.EventHandler(this.btnCancelApplyBackColor_Click);
			// 
			// btnApplyBackColor
			// 
			this.btnApplyBackColor.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.btnApplyBackColor.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApplyBackColor.Location = new System.Drawing.Point(132, 126);
			this.btnApplyBackColor.Name = "btnApplyBackColor";
			this.btnApplyBackColor.Size = new System.Drawing.Size(80, 21);
			this.btnApplyBackColor.TabIndex = 1;
			this.btnApplyBackColor.TabStop = false;
			this.btnApplyBackColor.Text = "Apply";
			this.btnApplyBackColor.Click += new System.EventHandler(this.btnApplyBackColor_Click);
			// 
			// backcolorpick
			// 
			this.backcolorpick.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
			this.backcolorpick.Color = System.Drawing.Color.Empty;
			this.backcolorpick.Location = new System.Drawing.Point(0, 19);
			this.backcolorpick.Name = "backcolorpick";
			this.backcolorpick.Size = new System.Drawing.Size(222, 105);
			this.backcolorpick.TabIndex = 0;
			this.backcolorpick.TabStop = false;
			this.backcolorpick.ColorChanged += new System.EventHandler(this.backcolorpick_ColorChanged);
			// 
			// panGrid
			// 
			this.panGrid.Controls.Add(this.panMain);
			this.panGrid.Controls.Add(this.panToolbar);
			this.panGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panGrid.Location = new System.Drawing.Point(0, 0);
			this.panGrid.Name = "panGrid";
			this.panGrid.Size = new System.Drawing.Size(792, 377);
			this.panGrid.TabIndex = 3;
			// 
			// panMain
			// 
			this.panMain.Controls.Add(this.pixgrid);
			this.panMain.Controls.Add(this.expnleft);
			this.panMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panMain.Location = new System.Drawing.Point(0, 35);
			this.panMain.Name = "panMain";
			this.panMain.Size = new System.Drawing.Size(792, 342);
			this.panMain.TabIndex = 1;
			// 
			// pixgrid
			// 
			this.pixgrid.AutoScroll = true;
			this.pixgrid.AutoScrollMinSize = new System.Drawing.Size(73, 73);
			this.pixgrid.BackColor = System.Drawing.Color.White;
			this.pixgrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pixgrid.GridBorderColor = System.Drawing.Color.DarkGray;
			this.pixgrid.IsDirty = false;
			this.pixgrid.Location = new System.Drawing.Point(260, 0);
			this.pixgrid.Name = "pixgrid";
			this.pixgrid.RulerBackColor = System.Drawing.Color.WhiteSmoke;
			this.pixgrid.RulerBorderColor = System.Drawing.Color.DarkGray;
			this.pixgrid.SelectionColor = System.Drawing.Color.Red;
			this.pixgrid.ShowGridInDesignMode = true;
			this.pixgrid.ShowWire = false;
			this.pixgrid.Size = new System.Drawing.Size(532, 342);
			this.pixgrid.SpaceBetweenSquares = 0;
			this.pixgrid.TabIndex = 0;
			this.pixgrid.MouseOverCell += new MouseOverSquareEventHandler(this.pixgrid_MouseOverSquare);
			this.pixgrid.GetPropertiesForBU += new GetBUPropertiesEventHandler(this.pixgrid_GetPropertiesForBU);
			this.pixgrid.RestoreProperties += new RestorePropertiesEventHandler(this.pixgrid_RestoreProperties);
			this.pixgrid.RightMouseClick += new System.Windows.Forms.MouseEventHandler(this.pixgrid_RightMouseClick);
			this.pixgrid.SaveToRecentProjects += new SaveToRecentProjectsEventHandler(this.pixgrid_SaveToRecentProjects);
			this.pixgrid.SquaresSelected += new SquaresSelectedEventHandler(this.pixgrid_SquaresSelected);
			this.pixgrid.MouseLeave += new System.EventHandler(this.pixgrid_MouseLeave);
			// 
			// panToolbar
			// 
			this.panToolbar.Controls.Add(this.toolBar4);
			this.panToolbar.Controls.Add(this.toolOutputFolder);
			this.panToolbar.Controls.Add(this.toolBar3);
			this.panToolbar.Controls.Add(this.toolBuild);
			this.panToolbar.Controls.Add(this.toolBar1);
			this.panToolbar.Controls.Add(this.toolWire);
			this.panToolbar.Controls.Add(this.toolBar10);
			this.panToolbar.Controls.Add(this.toolBar9);
			this.panToolbar.Controls.Add(this.toolBar7);
			this.panToolbar.Controls.Add(this.toolBar6);
			this.panToolbar.Controls.Add(this.toolOptions);
			this.panToolbar.Controls.Add(this.toolGroup);
			this.panToolbar.Controls.Add(this.toolUndoRedo);
			this.panToolbar.Controls.Add(this.pbZoom);
			this.panToolbar.Controls.Add(this.cboZoom);
			this.panToolbar.Controls.Add(this.toolFile);
			this.panToolbar.Dock = System.Windows.Forms.DockStyle.Top;
			this.panToolbar.Location = new System.Drawing.Point(0, 0);
			this.panToolbar.Name = "panToolbar";
			this.panToolbar.Size = new System.Drawing.Size(792, 35);
			this.panToolbar.TabIndex = 2;
			// 
			// toolBar4
			// 
			this.toolBar4.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar4.AutoSize = false;
			this.toolBar4.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton4});
			this.toolBar4.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar4.Divider = false;
			this.toolBar4.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar4.DropDownArrows = true;
			this.toolBar4.ImageList = this.ilTool1;
			this.toolBar4.Location = new System.Drawing.Point(468, 2);
			this.toolBar4.Name = "toolBar4";
			this.toolBar4.ShowToolTips = true;
			this.toolBar4.Size = new System.Drawing.Size(8, 36);
			this.toolBar4.TabIndex = 17;
			this.toolBar4.Wrappable = false;
			// 
			// toolBarButton4
			// 
			this.toolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// ilTool1
			// 
			this.ilTool1.ImageSize = new System.Drawing.Size(24, 24);
			this.ilTool1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilTool1.ImageStream")));
			this.ilTool1.TransparentColor = System.Drawing.Color.Fuchsia;
			// 
			// toolOutputFolder
			// 
			this.toolOutputFolder.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolOutputFolder.AutoSize = false;
			this.toolOutputFolder.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																								this.tbbOutputFolder});
			this.toolOutputFolder.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolOutputFolder.Divider = false;
			this.toolOutputFolder.Dock = System.Windows.Forms.DockStyle.None;
			this.toolOutputFolder.DropDownArrows = true;
			this.toolOutputFolder.ImageList = this.ilTool1;
			this.toolOutputFolder.Location = new System.Drawing.Point(424, 2);
			this.toolOutputFolder.Name = "toolOutputFolder";
			this.toolOutputFolder.ShowToolTips = true;
			this.toolOutputFolder.Size = new System.Drawing.Size(39, 36);
			this.toolOutputFolder.TabIndex = 16;
			this.toolOutputFolder.Wrappable = false;
			this.toolOutputFolder.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolOutputFolder_ButtonClick);
			// 
			// tbbOutputFolder
			// 
			this.tbbOutputFolder.ImageIndex = 19;
			this.tbbOutputFolder.Tag = "outfolder";
			this.tbbOutputFolder.ToolTipText = "Explore Build Output Folder";
			// 
			// toolBar3
			// 
			this.toolBar3.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar3.AutoSize = false;
			this.toolBar3.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton2});
			this.toolBar3.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar3.Divider = false;
			this.toolBar3.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar3.DropDownArrows = true;
			this.toolBar3.ImageList = this.ilTool1;
			this.toolBar3.Location = new System.Drawing.Point(404, 2);
			this.toolBar3.Name = "toolBar3";
			this.toolBar3.ShowToolTips = true;
			this.toolBar3.Size = new System.Drawing.Size(8, 36);
			this.toolBar3.TabIndex = 15;
			this.toolBar3.Wrappable = false;
			// 
			// toolBarButton2
			// 
			this.toolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBuild
			// 
			this.toolBuild.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBuild.AutoSize = false;
			this.toolBuild.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						 this.tbbBuild,
																						 this.tbbPreview});
			this.toolBuild.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBuild.Divider = false;
			this.toolBuild.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBuild.DropDownArrows = true;
			this.toolBuild.ImageList = this.ilTool1;
			this.toolBuild.Location = new System.Drawing.Point(331, 2);
			this.toolBuild.Name = "toolBuild";
			this.toolBuild.ShowToolTips = true;
			this.toolBuild.Size = new System.Drawing.Size(64, 36);
			this.toolBuild.TabIndex = 14;
			this.toolBuild.Wrappable = false;
			this.toolBuild.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBuild_ButtonClick);
			// 
			// tbbBuild
			// 
			this.tbbBuild.ImageIndex = 17;
			this.tbbBuild.Tag = "build";
			this.tbbBuild.ToolTipText = "Build project";
			// 
			// tbbPreview
			// 
			this.tbbPreview.ImageIndex = 18;
			this.tbbPreview.Tag = "preview";
			this.tbbPreview.ToolTipText = "Preview (build without saving)";
			// 
			// toolBar1
			// 
			this.toolBar1.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar1.AutoSize = false;
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton1});
			this.toolBar1.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar1.Divider = false;
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.ilTool1;
			this.toolBar1.Location = new System.Drawing.Point(744, 2);
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(44, 36);
			this.toolBar1.TabIndex = 13;
			this.toolBar1.Wrappable = false;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.ImageIndex = 16;
			this.toolBarButton1.Tag = "help";
			this.toolBarButton1.ToolTipText = "Options";
			// 
			// toolWire
			// 
			this.toolWire.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolWire.AutoSize = false;
			this.toolWire.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.tbbWire});
			this.toolWire.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolWire.Divider = false;
			this.toolWire.Dock = System.Windows.Forms.DockStyle.None;
			this.toolWire.DropDownArrows = true;
			this.toolWire.ImageList = this.ilTool1;
			this.toolWire.Location = new System.Drawing.Point(490, 2);
			this.toolWire.Name = "toolWire";
			this.toolWire.ShowToolTips = true;
			this.toolWire.Size = new System.Drawing.Size(44, 36);
			this.toolWire.TabIndex = 12;
			this.toolWire.Wrappable = false;
			this.toolWire.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolWire_ButtonClick);
			// 
			// tbbWire
			// 
			this.tbbWire.ImageIndex = 13;
			this.tbbWire.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tbbWire.Tag = "wiremode";
			this.tbbWire.ToolTipText = "Wire Mode";
			// 
			// toolBar10
			// 
			this.toolBar10.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar10.AutoSize = false;
			this.toolBar10.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						 this.toolBarButton14});
			this.toolBar10.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar10.Divider = false;
			this.toolBar10.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar10.DropDownArrows = true;
			this.toolBar10.ImageList = this.ilTool1;
			this.toolBar10.Location = new System.Drawing.Point(654, 2);
			this.toolBar10.Name = "toolBar10";
			this.toolBar10.ShowToolTips = true;
			this.toolBar10.Size = new System.Drawing.Size(8, 36);
			this.toolBar10.TabIndex = 11;
			this.toolBar10.Wrappable = false;
			// 
			// toolBarButton14
			// 
			this.toolBarButton14.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBar9
			// 
			this.toolBar9.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar9.AutoSize = false;
			this.toolBar9.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton13});
			this.toolBar9.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar9.Divider = false;
			this.toolBar9.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar9.DropDownArrows = true;
			this.toolBar9.ImageList = this.ilTool1;
			this.toolBar9.Location = new System.Drawing.Point(311, 2);
			this.toolBar9.Name = "toolBar9";
			this.toolBar9.ShowToolTips = true;
			this.toolBar9.Size = new System.Drawing.Size(8, 36);
			this.toolBar9.TabIndex = 10;
			this.toolBar9.Wrappable = false;
			// 
			// toolBarButton13
			// 
			this.toolBarButton13.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBar7
			// 
			this.toolBar7.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar7.AutoSize = false;
			this.toolBar7.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton11});
			this.toolBar7.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar7.Divider = false;
			this.toolBar7.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar7.DropDownArrows = true;
			this.toolBar7.ImageList = this.ilTool1;
			this.toolBar7.Location = new System.Drawing.Point(212, 2);
			this.toolBar7.Name = "toolBar7";
			this.toolBar7.ShowToolTips = true;
			this.toolBar7.Size = new System.Drawing.Size(8, 36);
			this.toolBar7.TabIndex = 8;
			this.toolBar7.Wrappable = false;
			// 
			// toolBarButton11
			// 
			this.toolBarButton11.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolBar6
			// 
			this.toolBar6.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolBar6.AutoSize = false;
			this.toolBar6.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButton10});
			this.toolBar6.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolBar6.Divider = false;
			this.toolBar6.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar6.DropDownArrows = true;
			this.toolBar6.ImageList = this.ilTool1;
			this.toolBar6.Location = new System.Drawing.Point(112, 2);
			this.toolBar6.Name = "toolBar6";
			this.toolBar6.ShowToolTips = true;
			this.toolBar6.Size = new System.Drawing.Size(8, 36);
			this.toolBar6.TabIndex = 7;
			this.toolBar6.Wrappable = false;
			// 
			// toolBarButton10
			// 
			this.toolBarButton10.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// toolOptions
			// 
			this.toolOptions.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolOptions.AutoSize = false;
			this.toolOptions.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						   this.tbbOptions});
			this.toolOptions.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolOptions.Divider = false;
			this.toolOptions.Dock = System.Windows.Forms.DockStyle.None;
			this.toolOptions.DropDownArrows = true;
			this.toolOptions.ImageList = this.ilTool1;
			this.toolOptions.Location = new System.Drawing.Point(673, 2);
			this.toolOptions.Name = "toolOptions";
			this.toolOptions.ShowToolTips = true;
			this.toolOptions.Size = new System.Drawing.Size(44, 36);
			this.toolOptions.TabIndex = 6;
			this.toolOptions.Wrappable = false;
			this.toolOptions.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolOptions_ButtonClick);
			// 
			// tbbOptions
			// 
			this.tbbOptions.ImageIndex = 15;
			this.tbbOptions.Tag = "options";
			this.tbbOptions.ToolTipText = "Options";
			// 
			// toolGroup
			// 
			this.toolGroup.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolGroup.AutoSize = false;
			this.toolGroup.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						 this.tbbClear,
																						 this.tbbInsert});
			this.toolGroup.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolGroup.Divider = false;
			this.toolGroup.Dock = System.Windows.Forms.DockStyle.None;
			this.toolGroup.DropDownArrows = true;
			this.toolGroup.ImageList = this.ilTool1;
			this.toolGroup.Location = new System.Drawing.Point(233, 2);
			this.toolGroup.Name = "toolGroup";
			this.toolGroup.ShowToolTips = true;
			this.toolGroup.Size = new System.Drawing.Size(64, 36);
			this.toolGroup.TabIndex = 5;
			this.toolGroup.Wrappable = false;
			this.toolGroup.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolGroup_ButtonClick);
			// 
			// tbbClear
			// 
			this.tbbClear.ImageIndex = 11;
			this.tbbClear.Tag = "clear";
			this.tbbClear.ToolTipText = "Clear Selected Squares";
			// 
			// tbbInsert
			// 
			this.tbbInsert.ImageIndex = 12;
			this.tbbInsert.Tag = "insert";
			this.tbbInsert.ToolTipText = "Insert Image To Selected Squares";
			// 
			// toolUndoRedo
			// 
			this.toolUndoRedo.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolUndoRedo.AutoSize = false;
			this.toolUndoRedo.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																							this.tbbUndo,
																							this.tbbRedo});
			this.toolUndoRedo.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolUndoRedo.Divider = false;
			this.toolUndoRedo.Dock = System.Windows.Forms.DockStyle.None;
			this.toolUndoRedo.DropDownArrows = true;
			this.toolUndoRedo.ImageList = this.ilTool1;
			this.toolUndoRedo.Location = new System.Drawing.Point(135, 2);
			this.toolUndoRedo.Name = "toolUndoRedo";
			this.toolUndoRedo.ShowToolTips = true;
			this.toolUndoRedo.Size = new System.Drawing.Size(72, 36);
			this.toolUndoRedo.TabIndex = 3;
			this.toolUndoRedo.Wrappable = false;
			this.toolUndoRedo.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolUndoRedo_ButtonClick);
			// 
			// tbbUndo
			// 
			this.tbbUndo.ImageIndex = 4;
			this.tbbUndo.Tag = "undo";
			this.tbbUndo.ToolTipText = "Undo";
			// 
			// tbbRedo
			// 
			this.tbbRedo.ImageIndex = 5;
			this.tbbRedo.Tag = "redo";
			this.tbbRedo.ToolTipText = "Redo";
			// 
			// pbZoom
			// 
			this.pbZoom.Location = new System.Drawing.Point(546, 6);
			this.pbZoom.Name = "pbZoom";
			this.pbZoom.Size = new System.Drawing.Size(24, 24);
			this.pbZoom.TabIndex = 2;
			this.pbZoom.TabStop = false;
			this.ttp.SetToolTip(this.pbZoom, "Zoom");
			// 
			// cboZoom
			// 
			this.cboZoom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboZoom.Items.AddRange(new object[] {
														 "100%",
														 "200%",
														 "300%",
														 "400%",
														 "500%",
														 "600%",
														 "700%",
														 "800%",
														 "900%",
														 "1000%",
														 "1200%",
														 "1400%",
														 "1600%",
														 "1800%",
														 "2000%"});
			this.cboZoom.Location = new System.Drawing.Point(573, 8);
			this.cboZoom.Name = "cboZoom";
			this.cboZoom.Size = new System.Drawing.Size(66, 21);
			this.cboZoom.TabIndex = 1;
			this.cboZoom.TabStop = false;
			this.cboZoom.SelectedIndexChanged += new System.EventHandler(this.cboZoom_SelectedIndexChanged);
			// 
			// toolFile
			// 
			this.toolFile.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.toolFile.AutoSize = false;
			this.toolFile.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.tbbNew,
																						this.tbbOpen,
																						this.tbbSave});
			this.toolFile.ButtonSize = new System.Drawing.Size(33, 33);
			this.toolFile.Divider = false;
			this.toolFile.Dock = System.Windows.Forms.DockStyle.None;
			this.toolFile.DropDownArrows = true;
			this.toolFile.ImageList = this.ilTool1;
			this.toolFile.Location = new System.Drawing.Point(4, 2);
			this.toolFile.Name = "toolFile";
			this.toolFile.ShowToolTips = true;
			this.toolFile.Size = new System.Drawing.Size(96, 36);
			this.toolFile.TabIndex = 0;
			this.toolFile.Wrappable = false;
			this.toolFile.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolFile_ButtonClick);
			// 
			// tbbNew
			// 
			this.tbbNew.ImageIndex = 0;
			this.tbbNew.Tag = "new";
			this.tbbNew.ToolTipText = "New project";
			// 
			// tbbOpen
			// 
			this.tbbOpen.ImageIndex = 1;
			this.tbbOpen.Tag = "open";
			this.tbbOpen.ToolTipText = "Open project";
			// 
			// tbbSave
			// 
			this.tbbSave.ImageIndex = 2;
			this.tbbSave.Tag = "save";
			this.tbbSave.ToolTipText = "Save Project";
			// 
			// mnuMain
			// 
			this.mnuMain.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.menuItem1,
																					this.mnuEdit,
																					this.menuItem10,
																					this.menuItem23,
																					this.mnuGrid,
																					this.menuItem28,
																					this.menuItem4});
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 0;
			this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.mnuNew,
																					  this.mnuOpen,
																					  this.menuItem6,
																					  this.mnuSave,
																					  this.mnuSaveAs,
																					  this.mnuSepRecent,
																					  this.mnuRecent,
																					  this.menuItem2,
																					  this.menuItem13});
			this.menuItem1.Text = "&File";
			// 
			// mnuNew
			// 
			this.mnuNew.Index = 0;
			this.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.mnuNew.Text = "&New Project";
			this.mnuNew.Click += new System.EventHandler(this.mnuNew_Click);
			// 
			// mnuOpen
			// 
			this.mnuOpen.Index = 1;
			this.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.mnuOpen.Text = "&Open Project";
			this.mnuOpen.Click += new System.EventHandler(this.mnuOpen_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 2;
			this.menuItem6.Text = "-";
			// 
			// mnuSave
			// 
			this.mnuSave.Index = 3;
			this.mnuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.mnuSave.Text = "&Save Project";
			this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
			// 
			// mnuSaveAs
			// 
			this.mnuSaveAs.Index = 4;
			this.mnuSaveAs.Text = "Save Project &As...";
			this.mnuSaveAs.Click += new System.EventHandler(this.mnuSaveAs_Click);
			// 
			// mnuSepRecent
			// 
			this.mnuSepRecent.Index = 5;
			this.mnuSepRecent.Text = "-";
			this.mnuSepRecent.Visible = false;
			// 
			// mnuRecent
			// 
			this.mnuRecent.Index = 6;
			this.mnuRecent.Text = "&Recent Projects";
			this.mnuRecent.Visible = false;
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 7;
			this.menuItem2.Text = "-";
			// 
			// menuItem13
			// 
			this.menuItem13.Index = 8;
			this.menuItem13.Shortcut = System.Windows.Forms.Shortcut.AltF4;
			this.menuItem13.Text = "E&xit";
			this.menuItem13.Click += new System.EventHandler(this.menuItem13_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.Index = 1;
			this.mnuEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuUndo,
																					this.mnuRedo,
																					this.menuItem15,
																					this.mnuInsert,
																					this.menuItem14,
																					this.mnuClear});
			this.mnuEdit.Text = "&Edit";
			// 
			// mnuUndo
			// 
			this.mnuUndo.Index = 0;
			this.mnuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
			this.mnuUndo.Text = "&Undo";
			this.mnuUndo.Click += new System.EventHandler(this.mnuUndo_Click);
			// 
			// mnuRedo
			// 
			this.mnuRedo.Index = 1;
			this.mnuRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ;
			this.mnuRedo.Text = "&Redo";
			this.mnuRedo.Click += new System.EventHandler(this.mnuRedo_Click);
			// 
			// menuItem15
			// 
			this.menuItem15.Index = 2;
			this.menuItem15.Text = "-";
			// 
			// mnuInsert
			// 
			this.mnuInsert.Index = 3;
			this.mnuInsert.Shortcut = System.Windows.Forms.Shortcut.Ins;
			this.mnuInsert.Text = "&Insert Image To Selected Squares";
			this.mnuInsert.Click += new System.EventHandler(this.mnuInsert_Click);
			// 
			// menuItem14
			// 
			this.menuItem14.Index = 4;
			this.menuItem14.Text = "-";
			// 
			// mnuClear
			// 
			this.mnuClear.Index = 5;
			this.mnuClear.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.mnuClear.Text = "&Clear Selected Squares";
			this.mnuClear.Click += new System.EventHandler(this.mnuClear_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Index = 2;
			this.menuItem10.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.mnuWireMode});
			this.menuItem10.Text = "&View";
			// 
			// mnuWireMode
			// 
			this.mnuWireMode.Checked = true;
			this.mnuWireMode.Index = 0;
			this.mnuWireMode.Shortcut = System.Windows.Forms.Shortcut.CtrlW;
			this.mnuWireMode.Text = "&Wire Mode";
			this.mnuWireMode.Click += new System.EventHandler(this.mnuWireMode_Click);
			// 
			// menuItem23
			// 
			this.menuItem23.Index = 3;
			this.menuItem23.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.mnuBuild,
																					   this.mnuPreview,
																					   this.menuItem3,
																					   this.mnuExploreOut,
																					   this.menuItem5,
																					   this.mnuFtpUpload});
			this.menuItem23.Text = "&Project";
			// 
			// mnuBuild
			// 
			this.mnuBuild.Index = 0;
			this.mnuBuild.Shortcut = System.Windows.Forms.Shortcut.F5;
			this.mnuBuild.Text = "&Build";
			this.mnuBuild.Click += new System.EventHandler(this.mnuBuild_Click);
			// 
			// mnuPreview
			// 
			this.mnuPreview.Index = 1;
			this.mnuPreview.Shortcut = System.Windows.Forms.Shortcut.F6;
			this.mnuPreview.Text = "&Preview";
			this.mnuPreview.Click += new System.EventHandler(this.mnuPreview_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Index = 2;
			this.menuItem3.Text = "-";
			// 
			// mnuExploreOut
			// 
			this.mnuExploreOut.Index = 3;
			this.mnuExploreOut.Shortcut = System.Windows.Forms.Shortcut.F10;
			this.mnuExploreOut.Text = "Explore Output Folder";
			this.mnuExploreOut.Click += new System.EventHandler(this.mnuExploreOut_Click);
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 4;
			this.menuItem5.Text = "-";
			// 
			// mnuFtpUpload
			// 
			this.mnuFtpUpload.Index = 5;
			this.mnuFtpUpload.Shortcut = System.Windows.Forms.Shortcut.F12;
			this.mnuFtpUpload.Text = "FTP - Upload Files";
			this.mnuFtpUpload.Click += new System.EventHandler(this.mnuFtpUpload_Click);
			// 
			// mnuGrid
			// 
			this.mnuGrid.Index = 4;
			this.mnuGrid.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					this.mnuInsertColumns,
																					this.mnuInsertRows,
																					this.menuItem22,
																					this.mnuDeleteColumns,
																					this.mnuDeleteRows});
			this.mnuGrid.Text = "&Grid";
			// 
			// mnuInsertColumns
			// 
			this.mnuInsertColumns.Index = 0;
			this.mnuInsertColumns.Shortcut = System.Windows.Forms.Shortcut.CtrlIns;
			this.mnuInsertColumns.Text = "Insert &Columns";
			this.mnuInsertColumns.Click += new System.EventHandler(this.mnuInsertColumns_Click);
			// 
			// mnuInsertRows
			// 
			this.mnuInsertRows.Index = 1;
			this.mnuInsertRows.Shortcut = System.Windows.Forms.Shortcut.ShiftIns;
			this.mnuInsertRows.Text = "Insert &Rows";
			this.mnuInsertRows.Click += new System.EventHandler(this.mnuInsertRows_Click);
			// 
			// menuItem22
			// 
			this.menuItem22.Index = 2;
			this.menuItem22.Text = "-";
			// 
			// mnuDeleteColumns
			// 
			this.mnuDeleteColumns.Index = 3;
			this.mnuDeleteColumns.Shortcut = System.Windows.Forms.Shortcut.CtrlDel;
			this.mnuDeleteColumns.Text = "D&elete Columns";
			this.mnuDeleteColumns.Click += new System.EventHandler(this.mnuDeleteColumns_Click);
			// 
			// mnuDeleteRows
			// 
			this.mnuDeleteRows.Index = 4;
			this.mnuDeleteRows.Shortcut = System.Windows.Forms.Shortcut.ShiftDel;
			this.mnuDeleteRows.Text = "De&lete Rows";
			this.mnuDeleteRows.Click += new System.EventHandler(this.mnuDeleteRows_Click);
			// 
			// menuItem28
			// 
			this.menuItem28.Index = 5;
			this.menuItem28.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.mnuOptions});
			this.menuItem28.Text = "&Tools";
			// 
			// mnuOptions
			// 
			this.mnuOptions.Index = 0;
			this.mnuOptions.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftO;
			this.mnuOptions.Text = "&Options";
			this.mnuOptions.Click += new System.EventHandler(this.mnuOptions_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 6;
			this.menuItem4.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItem19,
																					  this.menuItem20,
																					  this.mnuAbout});
			this.menuItem4.Text = "&Help";
			// 
			// menuItem19
			// 
			this.menuItem19.Index = 0;
			this.menuItem19.Shortcut = System.Windows.Forms.Shortcut.F1;
			this.menuItem19.Text = "&Contents";
			this.menuItem19.Click += new System.EventHandler(this.menuItem19_Click);
			// 
			// menuItem20
			// 
			this.menuItem20.Index = 1;
			this.menuItem20.Text = "-";
			// 
			// mnuAbout
			// 
			this.mnuAbout.Index = 2;
			this.mnuAbout.Shortcut = System.Windows.Forms.Shortcut.AltF1;
			this.mnuAbout.Text = "&About Pixel Ads Builder";
			this.mnuAbout.Click += new System.EventHandler(this.mnuAbout_Click);
			// 
			// FMain
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(792, 550);
			this.Controls.Add(this.panGrid);
			this.Controls.Add(this.panSquareInfo);
			this.Controls.Add(this.stbar);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mnuMain;
			this.MinimumSize = new System.Drawing.Size(730, 430);
			this.Name = "FMain";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Pixel Ads Builder";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FMain_Closing);
			this.Load += new System.EventHandler(this.FMain_Load);
			((System.ComponentModel.ISupportInitialize)(this.stbpanGridInfo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanFree)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanMouseOver)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.stbpanSelected)).EndInit();
			this.panSquareInfo.ResumeLayout(false);
			this.expnleft.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.ueGrid.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.trackSpacesBetweenSquares)).EndInit();
			this.ueBackImage.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.tbBIOpacity)).EndInit();
			this.ueBackColor.ResumeLayout(false);
			this.panGrid.ResumeLayout(false);
			this.panMain.ResumeLayout(false);
			this.panToolbar.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion


		




		/// <summary>
		/// Restores the saved window layout, creates a default project, and then clears every
		/// pending-change state the setup may have left.
		/// </summary>
		private void FMain_Load(object sender, System.EventArgs e)
		{
			// "PABDLG" is the same section FMain_Closing writes, so every key read here has a
			// matching Set there.
			ConfigSection sec = _App.UserConfig["PABDLG"];
			int top = sec.Get("top", INDEFAULT);
			int left = sec.Get("left", INDEFAULT);
			// INDEFAULT is a sentinel for a window position that was never saved. In that case the
			// designer size and the CenterScreen start position stay in effect.
			if (top != INDEFAULT)
			{
				// The "top" key holds Location.X and "left" holds Location.Y, as written in
				// FMain_Closing. The pair round-trips only while both places keep this same order.
				Location = new Point(top, left);
				// The 800 by 600 defaults apply only when a position was saved but a size key is
				// missing.
				Size = new Size(
					sec.Get("width", 800),
					sec.Get("height", 600));
			}
			// Each expander is open when its key has never been saved.
			this.expnleft.Expanded = sec.Get("props_expanded", true);
			this.ueBackColor.Expanded = sec.Get("props_backcolor_expanded", true);
			this.ueBackImage.Expanded = sec.Get("props_backimage_expanded", true);
			this.ueGrid.Expanded = sec.Get("props_square_expanded", true);

			// Index 1 means zoom 2, because cboZoom_SelectedIndexChanged passes index + 1. This
			// agrees with the SetZoom(2) in DoCreateNew.
			cboZoom.SelectedIndex = 1;
			// The zoom icon is image 3 of the toolbar image list. It is shown in a picture box,
			// not on a button.
			this.pbZoom.Image = this.ilTool1.Images[3];
			// Runs after the zoom combo is set. Its own RefreshEnabled sets the combo again from
			// the grid's zoom.
			DoCreateNew();
			// Nothing is selected in a fresh project, so the square panel starts disabled.
			EnableSquareInfo(false);
			// The Recent menu stays hidden unless the config already holds entries.
			RefreshMRU();

			// Every property section starts with nothing pending. Setting up the pickers above can
			// fire change events that enable these buttons, so they are switched off again here.
			this.btnApplyBackColor.Enabled = false;
			this.btnApplyBackImage.Enabled = false;
			this.btnApplyGrid.Enabled = false;
			this.btnCancelApplyBackColor.Enabled = false;
			this.btnCancelApplyBackImage.Enabled = false;
			this.btnCancelApplyGrid.Enabled = false;
		}

		/// <summary>
		/// Handles the grid's MouseOverCell event. For example, col 3 and row 7 show "Mouse over
		/// col: 3  row: 7".
		/// </summary>
		private void pixgrid_MouseOverSquare(int col, int row)
		{
			string str = "Mouse over col: {0}  row: {1}";
			// A column of zero or less means the pointer is outside any square, so the panel is
			// blanked instead of showing a position.
			if (col <= 0)
			{
				stbpanMouseOver.Text = string.Empty;
			}
			else
			{
				stbpanMouseOver.Text = string.Format(str, col, row);
			}
		}

		private void pixgrid_MouseLeave(object sender, System.EventArgs e)
		{
			stbpanMouseOver.Text = string.Empty;
		}
		/// <summary>
		/// Updates the selection count panel, the square panel and the enabled states. Besides the
		/// grid event, new, open, clear and load call it directly.
		/// </summary>
		private void pixgrid_SquaresSelected(int count)
		{
			// The incoming count is ignored and read again from the grid. Callers pass 0 or a
			// stale value, as DoNew and DoOpen do.
			count = pixgrid.SelectedCount();
			_selectedcount = count;
			string str;
			// For example, 1 gives "Selected: 1 square" and 0 or 5 give the plural form.
			if (count == 1)
			{
				str = "Selected: {0} square";
			}
			else
			{
				str = "Selected: {0} squares";
			}
			stbpanSelected.Text = string.Format(str, count);

			System.Console.WriteLine(pixgrid.SelectedCol);
				
			// For any positive count, the panel shows the single square the grid reports in
			// SelectedCol and SelectedRow, even when several squares are selected.
			if (count > 0)
			{
				txtSqInfoCol.Text = pixgrid.SelectedCol.ToString();
				txtSqInfoRow.Text = pixgrid.SelectedRow.ToString();
				// ShowSquareInfo may first ask whether to apply pending edits from the previously
				// shown square.
				ShowSquareInfo(pixgrid.SelectedCol, pixgrid.SelectedRow);
			}
			else
			{
				ClearSquareInfo();
				EnableSquareInfo(false);
			}
			// Runs last so it sees the _selectedcount set above.
			RefreshEnabled();
		}


		/// <summary>
		/// Squares total is Columns × Rows, and free is that total minus the grid's taken count.
		/// For example, 15 x 20 = 300 squares with 12 taken shows "free: 288  taken: 12".
		/// </summary>
		private void RefreshStatus()
		{
			int c = pixgrid.SelectedCount();
			int col = pixgrid.Columns;
			int row = pixgrid.Rows;
			int ts = col * row;
			stbpanFree.Text = "Squares total: " + ts.ToString() +
				"  free: " + (ts - pixgrid.NotFreeSquaresCount).ToString()+
				"  taken: " + pixgrid.NotFreeSquaresCount.ToString();
		}

		/// <summary>
		/// Loads the group records of the square at (col, row) into the bottom panel. It resolves
		/// the square, its group image and its info, fills or blanks the fields, and leaves Apply
		/// disabled.
		/// </summary>
		private void ShowSquareInfo(int col, int row)
		{
			// Pending edits from the previous square are offered for saving before _lastsquare is
			// replaced. Moving this after the reassignment would write them into the newly
			// selected group.
			if (btnApplySquareInfo.Enabled && MessageBox.Show(
				"Would you like to apply Square properties changes to this square/group?",
				"Pixel Ads Builder", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
			{
				// The handler is called directly while _lastinfo and _lastimage still refer to the
				// previously shown group.
				btnApplySquareInfo_Click(this, new EventArgs());
			}

			// A null result, for a position with no square, disables and clears the panel and
			// leaves the _last* fields as they were.
			_lastsquare = pixgrid.GetSquare(col, row);
			if (_lastsquare == null)
			{
				EnableSquareInfo(false);
				ClearSquareInfo();
				return;
			}

			// Image and info are looked up by GroupID, so they are the records every square in the
			// group shares.
			_lastimage = pixgrid.GetImageByGroup(_lastsquare.GroupID);
			_lastinfo = pixgrid.GetInfoByGroup(_lastsquare.GroupID);
			
			// The edit fields are enabled only when the square's group has an image and something
			// is selected. A plain empty square shows blank, disabled fields.
			if (_lastimage != null && _selectedcount > 0)
			{
				EnableSquareInfo(true);
				txtSQUrl.Text = _lastinfo.URL;
				txtSQToolTip.Text = _lastinfo.ToolTip;
				txtSQFileName.Text = _lastimage.ImageFileName;
				txtGroupName.Text = _lastinfo.GroupName;
		
				lbgroup.BeginUpdate();
				lbgroup.Items.Clear();
				// The square's position and group are passed so the grid can list the matching
				// squares. BeginUpdate and EndUpdate hold back redraws until the list is full.
				pixgrid.PopulateWithGroups(lbgroup, new Point(col, row), _lastsquare.GroupID);
				lbgroup.EndUpdate();

				txtSqInfoCol.Text = col.ToString();
				txtSqInfoRow.Text = row.ToString();

				// An empty URL is seeded with a scheme prefix so the user only has to type the
				// rest.
				if (txtSQUrl.Text.Trim().Length == 0)
				{
					// Seeding the URL raises TextChanged too, which the reset at the end of the
					// method undoes.
					txtSQUrl.Text = "http://";
				}
			}
			else
			{
				// The square exists, but its group has no image or nothing is selected, so all
				// fields are blanked.
				EnableSquareInfo(false);
				txtSQUrl.Text = string.Empty;
				txtSQToolTip.Text = string.Empty;
				txtSQFileName.Text = string.Empty;
				txtGroupName.Text = string.Empty;
		
				lbgroup.BeginUpdate();
				lbgroup.Items.Clear();
				lbgroup.EndUpdate();
			}
			// Filling the text boxes above raised TextChanged, which enabled Apply. It is reset so
			// that merely showing a square never counts as an edit.
			btnApplySquareInfo.Enabled = false;
		}


	

		/// <summary>
		/// Named colours are stored by name and all others by ARGB value. For example, Red becomes
		/// "n:Red" and opaque white without a name becomes "i:-1".
		/// </summary>
		public string ColorToString(Color clr)
		{
			if (clr.IsNamedColor)
			{
				return "n:"+clr.Name;
			}
			// ToArgb packs alpha, red, green and blue into one int, so opaque colours come out
			// negative. For example, an unnamed opaque (255, 0, 0) gives "i:-65536".
			return "i:"+clr.ToArgb().ToString();
		}
		/// <summary>
		/// This is the inverse of ColorToString. Any string without the "n:" prefix must parse as
		/// an int after "i:" is removed, or int.Parse throws.
		/// </summary>
		public Color StringToColor(string clr)
		{
			if (clr.StartsWith("n:"))
			{
				// Replace removes every "n:" in the string, not only the leading prefix.
				return Color.FromName(clr.Replace("n:",""));
			}
			return Color.FromArgb(int.Parse(clr.Replace("i:","")));
		}

		/// <summary>
		/// Builds the default project. It loads the selection look from options, creates the grid,
		/// resets zoom and spacing, loads the property controls from the grid, and ends with a
		/// clean dirty flag.
		/// </summary>
		private void DoCreateNew()
		{
			int col = 15;
			int row = 20;
			
			// DoOptions reads the same "OPTDLG_SG" keys with the same defaults, so changes to one
			// place must be made in both.
			ConfigSection sec = _App.UserConfig["OPTDLG_SG"];

			// The selection colour defaults to blue and the target-line colour to red when the
			// options were never saved.
			pixgrid._selcolor = StringToColor(sec.Get("selection_color", "n:Blue"));
			// Config opacity is a percentage from 0 to 100, scaled to a 0–255 alpha. For example,
			// 20 gives (int)(20 × 2.55) = 51.
			pixgrid._selcoloralpha = (int)(sec.Get("selection_color_opacity", 20) * 2.55f);
			pixgrid._selectioncolor = StringToColor(sec.Get("target_lines_color", "n:Red"));
			pixgrid._selectedcoloralpha = (int)(sec.Get("target_lines_color_opacity", 20) * 2.55f);
			pixgrid._showtargetlines = sec.Get("mouse_over_square_target_lines", true);


			// A new project is always 15 columns by 20 rows at zoom 2 with no spacing. Saved
			// selection colours are loaded first so the grid uses them from the first paint.
			pixgrid.CreateNew(col, row);
			pixgrid.SetZoom(2);
			pixgrid.SpaceBetweenSquares = 0;
			// The status bar grid text is refreshed before SetPropsFromPixGrid loads the property
			// sections under _buttonpressed.
			RefreshGridInfo();
			SetPropsFromPixGrid();
			// A count of 0 is passed, but the handler reads the real count from the grid.
			pixgrid_SquaresSelected(0);
			// Setting the grid up counts as no user change, so the dirty flag is cleared after all
			// the setters have run.
			pixgrid.IsDirty = false;
			// Runs after IsDirty is cleared so the title shows no unsaved marker.
			RefreshEnabled();
			RefreshStatus();
		}

		/// <summary>
		/// For example, a 15 x 20 grid with spacing 1 shows "Square grid: 15 x 20 / spacing: 1
		/// pixel", and spacing 0 uses "pixels".
		/// </summary>
		private void RefreshGridInfo()
		{
			string str;
			if (pixgrid.SpaceBetweenSquares == 1)
			{
				str = "Square grid: {0} x {1} / spacing: {2} pixel";
			}
			else
			{
				str = "Square grid: {0} x {1} / spacing: {2} pixels";
			}
			stbpanGridInfo.Text = string.Format(str, pixgrid.Columns, pixgrid.Rows, pixgrid.SpaceBetweenSquares);
		}

		private void backcolorpick_ColorChanged(object sender, System.EventArgs e)
		{
			// _buttonpressed is true while the code itself writes into the controls, during apply,
			// cancel, restore or load. Those writes must not mark the section as having pending
			// changes.
			if (_buttonpressed) return;
			btnApplyBackColor.Enabled = true;
			btnCancelApplyBackColor.Enabled = true;
		}

		/// <summary>
		/// The colour box and its Change button are usable only while the checkbox is ticked.
		/// Unlike its neighbours, this handler has no _buttonpressed check, so every call marks the
		/// image section as pending.
		/// </summary>
		private void chbBITransColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chbBITransColor.Checked)
			{
				pbBITransColor.Enabled = true;
				btnBISetTransColor.Enabled = true;
			}
			else
			{
				pbBITransColor.Enabled = false;
				btnBISetTransColor.Enabled = false;
			}
			btnApplyBackImage.Enabled = true;
			btnCancelApplyBackImage.Enabled = true;
		}

		/// <summary>
		/// Clearing only empties the field. The grid keeps its image until Apply, and an already
		/// empty field marks nothing as pending.
		/// </summary>
		private void btnBIClear_Click(object sender, System.EventArgs e)
		{
			if (this.txtBIFileName.Text.Trim().Length != 0)
			{
				this.txtBIFileName.Text = "";
				btnApplyBackImage.Enabled = true;
				btnCancelApplyBackImage.Enabled = true;
			}
		}

		/// <summary>
		/// The chosen path goes into the read-only field, and the full path is also set as that
		/// field's tooltip.
		/// </summary>
		private void btnBIBrowse_Click(object sender, System.EventArgs e)
		{
			CDLGImportImage d = new CDLGImportImage("Set Background Image", "&Set");
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				txtBIFileName.Text = d.FileName;
				ttp.SetToolTip(txtBIFileName, txtBIFileName.Text);
				btnApplyBackImage.Enabled = true;
				btnCancelApplyBackImage.Enabled = true;
			}
			// The dialog is disposed whether or not the user confirmed.
			d.Dispose();
			d = null;
		}

		/// <summary>
		/// Lets the user pick the transparent colour from the background image itself. The chooser
		/// starts from the current colour, and its pick is copied back only on OK.
		/// </summary>
		private void btnBISetTransColor_Click(object sender, System.EventArgs e)
		{
			// The chooser needs the image, so a missing or empty path stops here with a warning.
			if (!System.IO.File.Exists(txtBIFileName.Text))
			{
				MessageBox.Show(this, "Background image is not yet set!", "Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// A file that exists but cannot be loaded as an image lands in the catch and shows a
			// message instead.
			try
			{
				FTransChose f = new FTransChose(PixelGrid.LoadBackgroundImage(txtBIFileName.Text));
				f.pbSel.BackColor = this.pbBITransColor.BackColor;
				if (f.ShowDialog(this) == DialogResult.OK)
				{
					this.pbBITransColor.BackColor = f.pbSel.BackColor;
					btnApplyBackImage.Enabled = true;
					btnCancelApplyBackImage.Enabled = true;
				}
				f.Dispose();
				f = null;
			}
			catch
			{
				MessageBox.Show(this, "Background image could not be loaded!", "Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Stop);
			}
		}

		/// <summary>
		/// The selected index is stored as BIPosition: 0 is Center, 1 to 4 are the corners in list
		/// order, and 5 is Stretch Image.
		/// </summary>
		private void cboBIPosition_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_buttonpressed) return;
			btnApplyBackImage.Enabled = true;
			btnCancelApplyBackImage.Enabled = true;
		}

		private void tbBIOpacity_Scroll(object sender, System.EventArgs e)
		{
			if (_buttonpressed) return;
			// The track bar and the numeric box mirror each other. Each one's handler copies its
			// value to the other, and both are guarded by _buttonpressed.
			nudBIOpacity.Value = tbBIOpacity.Value;
			btnApplyBackImage.Enabled = true;
			btnCancelApplyBackImage.Enabled = true;
		}

		private void nudBIOpacity_TextChanged(object sender, System.EventArgs e)
		{
			if (_buttonpressed) return;
			// Both run from 1 to 100, so a 0 typed here reads as the minimum, 1.
			tbBIOpacity.Value = nudBIOpacity.Value;
			btnApplyBackImage.Enabled = true;
			btnCancelApplyBackImage.Enabled = true;
		}

		/// <summary>
		/// The guard sits in RepaintSpacesBetweenSquares, after the sync, so the two controls stay
		/// mirrored even while _buttonpressed is set.
		/// </summary>
		private void trackSpacesBetweenSquares_Scroll(object sender, System.EventArgs e)
		{
			nudSpacesBetweenSquares.Value = trackSpacesBetweenSquares.Value;
			RepaintSpacesBetweenSquares();
		}

		private void nudSpacesBetweenSquares_TextChanged(object sender, System.EventArgs e)
		{
			// This is the only place the track bar is written from the numeric box. Cancel,
			// restore and SetPropsFromPixGrid set only the numeric box.
			trackSpacesBetweenSquares.Value = nudSpacesBetweenSquares.Value;
			RepaintSpacesBetweenSquares();
		}

		/// <summary>
		/// Only marks the grid section as pending; the grid gets the new spacing only on Apply.
		/// </summary>
		private void RepaintSpacesBetweenSquares()
		{
			if (_buttonpressed) return;
			btnApplyGrid.Enabled = true;
			btnCancelApplyGrid.Enabled = true;
		}

		private void bordercolpick_ColorChanged(object sender, System.EventArgs e)
		{
			// This handler has no _buttonpressed guard. Cancel and restore call
			// bordercolpick.SetColor while the flag is set, so whether Apply gets re-enabled
			// depends on whether SetColor raises ColorChanged.
			this.btnApplyGrid.Enabled = true;
			this.btnCancelApplyGrid.Enabled = true;
		}

		private void btnApplyBackColor_Click(object sender, System.EventArgs e)
		{
			// The undo snapshot is taken before any grid property changes, so undo returns to the
			// values that were in effect before this Apply.
			pixgrid.SaveForUndoProps(false, GetPropsBackupDef("Background color properties changes"));
			// The flag keeps the control writes below from re-enabling the Apply and Cancel
			// buttons that were just disabled.
			_buttonpressed = true;
			btnApplyBackColor.Enabled = false;
			btnCancelApplyBackColor.Enabled = false;
			// The picker's colour becomes the grid's BackColor.
			pixgrid.BackColor = backcolorpick.Color;
			_buttonpressed = false;
			// The new undo step changes the Undo tooltip and menu text, so the enabled states are
			// redrawn.
			RefreshEnabled();
		}

		private void btnApplyBackImage_Click(object sender, System.EventArgs e)
		{
			pixgrid.SaveForUndoProps(false, GetPropsBackupDef("Background image properties changes"));
			_buttonpressed = true;
			btnApplyBackImage.Enabled = false;
			btnCancelApplyBackImage.Enabled = false;
			pixgrid.BIFileName = txtBIFileName.Text;
			// Opacity comes from the track bar, which the numeric box mirrors.
			pixgrid.BIOpacity = tbBIOpacity.Value;
			pixgrid.BIPosition = cboBIPosition.SelectedIndex;
			// The transparent colour is stored even when the checkbox is off; BITransColorSet
			// decides whether it is used.
			pixgrid.BiTransColor = this.pbBITransColor.BackColor;
			pixgrid.BITransColorSet = this.chbBITransColor.Checked;
			_buttonpressed = false;
			RefreshEnabled();
		}

		private void btnApplyGrid_Click(object sender, System.EventArgs e)
		{
			pixgrid.SaveForUndoProps(false, GetPropsBackupDef("Grid related properties changes"));
			_buttonpressed = true;
			btnApplyGrid.Enabled = false;
			btnCancelApplyGrid.Enabled = false;
			// Spacing is taken from the track bar, not the numeric box.
			pixgrid.SpaceBetweenSquares = trackSpacesBetweenSquares.Value;
			pixgrid.GridBorderColor = bordercolpick.Color;
			_buttonpressed = false;
			// The status bar shows the new spacing straight away.
			RefreshGridInfo();
			RefreshEnabled();
		}

		/// <summary>
		/// Cancel reloads the control from the grid's current value and discards the pending edit.
		/// The grid itself is never touched.
		/// </summary>
		private void btnCancelApplyBackColor_Click(object sender, System.EventArgs e)
		{
			_buttonpressed = true;
			this.btnApplyBackColor.Enabled = false;
			this.btnCancelApplyBackColor.Enabled = false;
			// Reloads the picker from the colour the grid still has.
			backcolorpick.SetColor(pixgrid.BackColor);
			_buttonpressed = false;
		}

		private void btnCancelApplyBackImage_Click(object sender, System.EventArgs e)
		{
			_buttonpressed = true;
			btnApplyBackImage.Enabled = false;
			btnCancelApplyBackImage.Enabled = false;
			txtBIFileName.Text = pixgrid.BIFileName;
			// Both opacity controls are set, because with _buttonpressed set their mirroring
			// handlers return before copying.
			nudBIOpacity.Value = pixgrid.BIOpacity;
			tbBIOpacity.Value = pixgrid.BIOpacity;
			cboBIPosition.SelectedIndex = pixgrid.BIPosition;
			this.pbBITransColor.BackColor = pixgrid.BiTransColor;
			this.chbBITransColor.Checked = pixgrid.BITransColorSet;
			_buttonpressed = false;
		}

		private void btnCancelApplyGrid_Click(object sender, System.EventArgs e)
		{
			_buttonpressed = true;
			this.btnApplyGrid.Enabled = false;
			this.btnCancelApplyGrid.Enabled = false;
			// Only the numeric box is set here; the track bar follows through
			// nudSpacesBetweenSquares_TextChanged.
			nudSpacesBetweenSquares.Value = pixgrid.SpaceBetweenSquares;
			bordercolpick.SetColor(pixgrid.GridBorderColor);
			_buttonpressed = false;
			RefreshGridInfo();
		}

		private void cboZoom_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Indexes 0 to 9 are zoom 1 to 10; from 1200% on the steps are 2, so index 10 is zoom 12.
			int index = cboZoom.SelectedIndex;
			// For example, index 14 gives 14 × 2 − 8 = 20, shown as 2000%, and index 3 gives 4.
			pixgrid.SetZoom(index < 10 ? index + 1 : index * 2 - 8);
		}

		private void btnApplySquareInfo_Click(object sender, System.EventArgs e)
		{
			// The undo snapshot is taken before the group's info and image records are
			// overwritten. This assumes _lastinfo and _lastimage were set by ShowSquareInfo.
			pixgrid.SaveForUndoInfoText(false);
			_lastinfo.URL = txtSQUrl.Text;
			_lastinfo.ToolTip = txtSQToolTip.Text;
			_lastinfo.GroupName = txtGroupName.Text;
			// The file name field is read-only, so this writes back the name ShowSquareInfo
			// loaded.
			_lastimage.ImageFileName = txtSQFileName.Text;
			// The new undo step changes the Undo tooltip and menu text.
			RefreshEnabled();
			btnApplySquareInfo.Enabled = false;
		}

		/// <summary>
		/// Switches the whole square panel at once. RefreshEnabled treats txtSQFileName.Enabled as
		/// the panel's state.
		/// </summary>
		private void EnableSquareInfo(bool doenable)
		{
			lblSQCol.Enabled = doenable;
			lblSQRow.Enabled = doenable;
			txtSqInfoCol.Enabled = doenable;
			txtSqInfoRow.Enabled = doenable;

			lblSQURL.Enabled = doenable;
			lblSQToolTip.Enabled = doenable;
			lblSQImage.Enabled = doenable;
			txtSQUrl.Enabled = doenable;
			txtSQToolTip.Enabled = doenable;
			txtSQFileName.Enabled = doenable;
			this.btnSQFileBrowse.Enabled = doenable;
			// Enabling also turns Apply on, so ShowSquareInfo switches Apply off again after
			// filling the fields.
			btnApplySquareInfo.Enabled = doenable;
			btnCheckURL.Enabled = doenable;
			btnSelectAllInGroup.Enabled = doenable;
			lbgroup.Enabled = doenable;
			this.lblGroupName.Enabled = doenable;
			this.txtGroupName.Enabled = doenable;
		}
		/// <summary>
		/// Empties the fields and the group list. Enabled state and the _last* fields are left
		/// unchanged.
		/// </summary>
		private void ClearSquareInfo()
		{
			txtSqInfoCol.Clear();
			txtSqInfoRow.Clear();
			txtSQUrl.Clear();
			txtSQToolTip.Clear();
			txtSQFileName.Clear();
			this.txtGroupName.Clear();
			lbgroup.BeginUpdate();
			lbgroup.Items.Clear();
			lbgroup.EndUpdate();
		}
		#region toolbar

		/// <summary>
		/// Toolbar buttons are told apart by their Tag string, set in InitializeComponent, and not
		/// by object reference.
		/// </summary>
		private string TBButtonID(object sender)
		{
			return ((ToolBarButton)sender).Tag.ToString();
		}

		/// <summary>
		/// Each handler in this region switches on the button's Tag. A tag not listed falls through
		/// with no action.
		/// </summary>
		private void toolFile_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "new":
					DoNew();
					break;
				case "open":
					DoOpen();
					break;
				case "save":
					DoSave();
					break;
			}
			#endregion
		}

		
		private void toolUndoRedo_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "undo":
					DoUndo();
					break;
				case "redo":
					DoRedo();
					break;
			}
			#endregion
		}

		private void toolDelete_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "delete":
					break;
			}
			#endregion
		}

		private void toolGroup_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "insert":
					DoPictureInsert();
					break;
				case "clear":
					DoClear();
					break;
			}
			#endregion
		}

		private void toolBuild_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "build":
					DoBuild();
					break;
				case "preview":
					// Preview goes straight to the grid, as mnuPreview_Click does.
					this.pixgrid.ShowPreview(this);
					break;
			}
			#endregion
		}
		private void toolOutputFolder_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "outfolder":
					this.pixgrid.ExploreOutFolder();
					break;
			}
			#endregion
		}


		/// <summary>
		/// Reads Pushed as the button's new state and copies it to the tooltip, the grid's wire
		/// display and the View menu check.
		/// </summary>
		private void toolWire_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "wiremode":
					if (tbbWire.Pushed)
					{
						tbbWire.ToolTipText = "Wire Mode On";
					}
					else
					{
						tbbWire.ToolTipText = "Wire Mode Off";
					}
					pixgrid.ShowWire = tbbWire.Pushed;
					mnuWireMode.Checked = tbbWire.Pushed;
					break;
			}
			#endregion
		}

		private void toolOptions_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "options":
					DoOptions();
					break;
			}
			#endregion
		}
		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			#region
			switch (TBButtonID(e.Button))
			{
				case "help":
					ShowHelp();
					break;
			}
			#endregion
		}
		#endregion




		/// <summary>
		/// This returns true when the current project may be discarded. Answering Yes saves first,
		/// and if the grid is still dirty afterwards (for example, Save As was cancelled) the close
		/// is refused.
		/// </summary>
		private bool CanClose()
		{
			if (pixgrid.IsDirty)
			{
				// The prompt shows the full path of the current project.
				DialogResult ret = MessageBox.Show(this, "'"+pixgrid.FullFileName+"' is changed but not saved. Do you want to save it?",
					"Pixel Ads Builder",
					MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
				if (ret == DialogResult.Yes)
				{
					DoSave();
					if (pixgrid.IsDirty)
					{
						return false;
					}
					return true;
				}
				if (ret == DialogResult.No)
				{
					return true;
				}
				if (ret == DialogResult.Cancel)
				{
					return false;
				}
			}
			// A clean grid can always be discarded without a prompt.
			return true;
		}




		/// <summary>
		/// Resets all three property sections to the grid's current values and disables their Apply
		/// and Cancel buttons. It is run after any load, save, undo or redo.
		/// </summary>
		private void CancelAllProps()
		{
			// Each Cancel handler sets and clears _buttonpressed itself, so the three can run one
			// after another.
			btnCancelApplyBackColor_Click(this, new EventArgs());
			btnCancelApplyBackImage_Click(this, new EventArgs());
			btnCancelApplyGrid_Click(this, new EventArgs());
		}
		/// <summary>
		/// Shows the options dialog and, on OK, reloads the selection look from the same config
		/// keys DoCreateNew uses, so new settings take effect without reopening the project.
		/// </summary>
		private void DoOptions()
		{
			FOptions d = new FOptions();
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				ConfigSection sec = _App.UserConfig["OPTDLG_SG"];

				pixgrid._selcolor = StringToColor(sec.Get("selection_color", "n:Blue"));
				pixgrid._selcoloralpha = (int)(sec.Get("selection_color_opacity", 20) * 2.55f);
				pixgrid._selectioncolor = StringToColor(sec.Get("target_lines_color", "n:Red"));
				pixgrid._selectedcoloralpha = (int)(sec.Get("target_lines_color_opacity", 20) * 2.55f);
				pixgrid._showtargetlines = sec.Get("mouse_over_square_target_lines", true);

				// The grid's cached brushes depend on the selection colours, so they are rebuilt
				// before the repaint.
				pixgrid.RecreatePB();
				pixgrid.Invalidate();
			}
			// The dialog is disposed whether or not the user confirmed.
			d.Dispose();
			d = null;
		}
		private void DoBuild()
		{
			pixgrid.ExecuteBuild(this);
		}
		private void DoNew()
		{
			if (!CanClose())
			{
				return;
			}
			// The dialog's numeric boxes give the new grid size in columns and rows.
			FNew d = new FNew();
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				// Cancelling the dialog keeps the old grid and its dirty flag; the state refresh
				// below still runs.
				pixgrid.CreateNew((int)d.nudCols.Value, (int)d.nudRows.Value);
				pixgrid.IsDirty = false;
			}
			d.Dispose();
			d = null;
			SetPropsFromPixGrid();
			pixgrid_SquaresSelected(0);
			// Set after pixgrid_SquaresSelected, which had stored the grid's own count.
			_selectedcount = 0;
			// Pending edits in the property sections are dropped, because they belong to the
			// project being replaced.
			CancelAllProps();
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}
		private void DoOpen()
		{
			if (!CanClose())
			{
				return;
			}
			CDLGOpen dp = new CDLGOpen();
			if (dp.ShowDialog(this) == DialogResult.OK)
			{
				// The opened file replaces the grid contents, and the square panel is emptied
				// because its group records belong to the old project.
				pixgrid.Open(dp.FileName);
				ClearSquareInfo();
				EnableSquareInfo(false);
				pixgrid.IsDirty = false;
			}
			dp.Dispose();
			dp = null;
			SetPropsFromPixGrid();
			pixgrid_SquaresSelected(0);
			_selectedcount = 0;
			CancelAllProps();
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}
		private void DoSave()
		{
			// A project that has never been saved has no file name, so Save falls through to Save
			// As.
			if (!pixgrid.IsFileNameSet)
			{
				DoSaveAs();
				return;
			}
			// Saves over the current file.
			pixgrid.Save(pixgrid.FullFileName);
			// Edits in the property sections that were never applied are not in the saved file,
			// and they are discarded here.
			CancelAllProps();
			RefreshEnabled();
		}
		private void DoSaveAs()
		{
			CDLGSave ds = new CDLGSave();
			if (ds.ShowDialog(this) == DialogResult.OK)
			{
				string fn = ds.FileName;
				// The .xpix extension is always enforced. For example, "C:\p\ads.txt" is saved as
				// "C:\p\ads.xpix" and "C:\p\ads" as "C:\p\ads.xpix".
				if (Path.GetExtension(fn).ToLower() != ".xpix")
				{
					fn = Path.Combine(Path.GetDirectoryName(fn), Path.GetFileNameWithoutExtension(fn) + ".xpix");
				}
				// Only the grid's own state is written; pending property edits are discarded by
				// the CancelAllProps below.
				pixgrid.Save(fn);
			}
			ds.Dispose();
			ds = null;
			// Runs even when the dialog was cancelled.
			CancelAllProps();
			RefreshEnabled();
		}

		private void DoUndo()
		{
			// _undoredo stops the text boxes, refilled by ShowSquareInfo, from enabling Apply as
			// though the user had typed.
			_undoredo = true;
			// The grid reverts one step and reports which kind of step it was.
			BUType type = pixgrid.DoUndo();
			// Undo may change the selection, so the cached count is read again before
			// RefreshEnabled uses it.
			_selectedcount = pixgrid.SelectedCount();
			SetPropsFromPixGrid();
			RefreshEnabled();
			// A properties-only undo step leaves the square selection unchanged, so the square
			// panel is refreshed only for other step types.
			if (type != BUType.Properties)
			{
				ShowSquareInfo(pixgrid.SelectedCol, pixgrid.SelectedRow);
			}
			// CancelAllProps runs after SetPropsFromPixGrid. The restore path enables the
			// background image Apply button through chbBITransColor_CheckedChanged, and this call
			// turns it off again.
			CancelAllProps();
			RefreshGridInfo();
			RefreshStatus();
			_undoredo = false;
		}

		/// <summary>
		/// Mirrors DoUndo step for step, with the grid moving forward one step instead.
		/// </summary>
		private void DoRedo()
		{
			_undoredo = true;
			BUType type = pixgrid.DoRedo();
			_selectedcount = pixgrid.SelectedCount();
			SetPropsFromPixGrid();
			RefreshEnabled();
			if (type != BUType.Properties)
			{
				ShowSquareInfo(pixgrid.SelectedCol, pixgrid.SelectedRow);
			}
			CancelAllProps();
			RefreshGridInfo();
			RefreshStatus();
			_undoredo = false;
		}
		private void DoPictureInsert()
		{
			// The grid handles the import for the current selection.
			pixgrid.ImportToSquares();
			// A column above 0 is taken as "something selected", the same convention
			// pixgrid_MouseOverSquare uses for the pointer.
			if (pixgrid.SelectedCol > 0)
			{
				txtSqInfoCol.Text = pixgrid.SelectedCol.ToString();
				txtSqInfoRow.Text = pixgrid.SelectedRow.ToString();
				ShowSquareInfo(pixgrid.SelectedCol, pixgrid.SelectedRow);
			}
			else
			{
				ClearSquareInfo();
				EnableSquareInfo(false);
			}
			RefreshEnabled();
			RefreshGridInfo();
			RefreshStatus();
		}
		private void DoClear()
		{
			// Clears the selected squares in the grid and then refreshes through the selection
			// handler.
			pixgrid.ClearAllSelected();
			pixgrid_SquaresSelected(pixgrid.SelectedCount());
			RefreshGridInfo();
			RefreshStatus();
		}

		/// <summary>
		/// Captures every grid-level property into one undo record. A change to any single section
		/// restores all of them together.
		/// </summary>
		private OBDef GetPropsBackupDef(string reason)
		{
			OBDef od = new OBDef();
			od.ActionText = reason;
			// Marking the record as Properties lets DoUndo and DoRedo skip the square panel for
			// this step.
			od.BackupType = BUType.Properties;
			od.BackgroundColor = pixgrid.BackColor;
			od.GridColor = pixgrid.GridBorderColor;
			od.Spaceing = pixgrid.SpaceBetweenSquares;
			od.BIFileName = pixgrid.BIFileName;
			od.BIOpacity = pixgrid.BIOpacity;
			od.BIPosition = pixgrid.BIPosition;
			od.BiTransColor = pixgrid.BiTransColor;
			od.BITransColorSet = pixgrid.BITransColorSet;

			return od;
		}

		/// <summary>
		/// Writes one undo record back to both the grid and the property controls. _buttonpressed
		/// is held for the whole method so none of the writes count as pending edits.
		/// </summary>
		private void pixgrid_RestoreProperties(OBDef objdef)
		{
			_buttonpressed = true;
			pixgrid.BackColor = objdef.BackgroundColor;
			backcolorpick.SetColor(objdef.BackgroundColor);
			pixgrid.GridBorderColor = objdef.GridColor;
			pixgrid.SpaceBetweenSquares = objdef.Spaceing;
			bordercolpick.SetColor(objdef.GridColor);
			// Only the numeric box is set; the track bar follows through its TextChanged handler.
			this.nudSpacesBetweenSquares.Value = objdef.Spaceing;

			pixgrid.BIFileName = objdef.BIFileName;
			pixgrid.BIOpacity = objdef.BIOpacity;
			pixgrid.BIPosition = objdef.BIPosition;
			pixgrid.BiTransColor = objdef.BiTransColor;
			pixgrid.BITransColorSet = objdef.BITransColorSet;

			this.txtBIFileName.Text = objdef.BIFileName;
			// Both opacity controls are set, because the mirroring handlers return early while
			// _buttonpressed is set.
			this.nudBIOpacity.Value = objdef.BIOpacity;
			tbBIOpacity.Value = objdef.BIOpacity;
			this.cboBIPosition.SelectedIndex = objdef.BIPosition;
			this.pbBITransColor.BackColor = objdef.BiTransColor;
			this.chbBITransColor.Checked = objdef.BITransColorSet;
			// Setting Checked to the value it already has raises no event, so the handler is
			// called directly to sync the enabled state of the colour box and button.
			this.chbBITransColor_CheckedChanged(this, new EventArgs());
			_buttonpressed = false;
		}
		/// <summary>
		/// The grid asks the form for a snapshot of the grid-level properties. The reason text is
		/// left empty here.
		/// </summary>
		private void pixgrid_GetPropertiesForBU(ref OBDef objdef)
		{
			objdef = GetPropsBackupDef("");
		}
		/// <summary>
		/// Brings toolbar buttons, menu items, the zoom combo and the title in line with the grid
		/// and _selectedcount. Nearly every command ends by calling it.
		/// </summary>
		private void RefreshEnabled()
		{
			if (tbbWire.Pushed)
			{
				tbbWire.ToolTipText = "Wire Mode On";
			}
			else
			{
				tbbWire.ToolTipText = "Wire Mode Off";
			}
			mnuWireMode.Checked = tbbWire.Pushed;
			
			// Each menu item takes the enabled state of its toolbar button.
			tbbUndo.Enabled = pixgrid.CanUndo();
			tbbRedo.Enabled = pixgrid.CanRedo();
			mnuUndo.Enabled = tbbUndo.Enabled;
			mnuRedo.Enabled = tbbRedo.Enabled;
			
			// For example, a last step saved as "Insert Columns" gives the tooltip and menu text
			// "Undo Insert Columns".
			tbbUndo.ToolTipText = "Undo "+pixgrid.GetNextUndoReason();
			tbbRedo.ToolTipText = "Redo "+pixgrid.GetNextRedoReason();
			mnuUndo.Text = tbbUndo.ToolTipText;
			mnuRedo.Text = tbbRedo.ToolTipText;

			// Clear and Insert act on the selection, so they need at least one selected square.
			tbbClear.Enabled = _selectedcount > 0;
			tbbInsert.Enabled = _selectedcount > 0;
			mnuClear.Enabled = _selectedcount > 0;
			mnuInsert.Enabled = _selectedcount > 0;
		
			// Save and Save As stay available even for a clean project.
			mnuSave.Enabled = true;
			tbbSave.Enabled = true;
		
			mnuSaveAs.Enabled = true;
		
			// The output folder lives beside the project file, so it needs a saved file name.
			tbbOutputFolder.Enabled = pixgrid.IsFileNameSet;
			mnuExploreOut.Enabled = tbbOutputFolder.Enabled;

			// The combo is kept in step with the grid's zoom, which undo or redo may have changed.
			// The index is zoom minus 1 up to 1000%, then one for each 200%.
			this.cboZoom.SelectedIndex = pixgrid._zoom <= 10 ? pixgrid._zoom-1 : (pixgrid._zoom+8)/2;
			
			// Apply must stay off while the square panel is disabled, because _lastinfo and
			// _lastimage may not refer to the selection.
			if (!txtSQFileName.Enabled)
			{
				btnApplySquareInfo.Enabled = false;
			}
			FormatTitle();
		}

		/// <summary>
		/// A trailing "*" marks unsaved changes, and the short FileName is shown instead of the
		/// full path.
		/// </summary>
		private void FormatTitle()
		{
			if (pixgrid.IsDirty)
			{
				this.Text = "Pixel Ads Builder (DEMO) - [" + pixgrid.FileName + "] *";
			}
			else
			{
				this.Text = "Pixel Ads Builder (DEMO) - [" + pixgrid.FileName + "]";
			}
		}

		private void btnSelectAllInGroup_Click(object sender, System.EventArgs e)
		{
			// _lastsquare is only set once a square has been shown. The button is enabled only in
			// that state, through EnableSquareInfo.
			pixgrid.SelectAllInSameGroup(_lastsquare.GroupID);
		}

		/// <summary>
		/// Runs on every close, including Exit from the menu. It asks about unsaved work and stores
		/// the window layout.
		/// </summary>
		private void FMain_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// A cancelled or failed save keeps the form open, and in that case the layout is not
			// stored.
			if (!CanClose())
			{
				e.Cancel = true;
				return;
			}
			ConfigSection sec = _App.UserConfig["PABDLG"];
			sec.Set("props_expanded", this.expnleft.Expanded);
			sec.Set("props_backcolor_expanded", this.ueBackColor.Expanded);
			sec.Set("props_backimage_expanded", this.ueBackImage.Expanded);
			sec.Set("props_square_expanded", this.ueGrid.Expanded);

			sec.Set("top", this.Location.X);
			sec.Set("left", this.Location.Y);
			sec.Set("width", this.Size.Width);
			sec.Set("height", this.Size.Height);
			// Writes the section to disk now, since the form is about to close.
			sec.Save();
		}

		private void mnuNew_Click(object sender, System.EventArgs e)
		{
			DoNew();
		}

		private void mnuOpen_Click(object sender, System.EventArgs e)
		{
			DoOpen();
		}

		private void mnuSave_Click(object sender, System.EventArgs e)
		{
			DoSave();
		}

		private void mnuSaveAs_Click(object sender, System.EventArgs e)
		{
			DoSaveAs();
		}

		private void mnuUndo_Click(object sender, System.EventArgs e)
		{
			DoUndo();
		}

		private void mnuRedo_Click(object sender, System.EventArgs e)
		{
			DoRedo();
		}

		private void mnuClear_Click(object sender, System.EventArgs e)
		{
			DoClear();
		}

		private void mnuInsert_Click(object sender, System.EventArgs e)
		{
			DoPictureInsert();
		}

		/// <summary>
		/// Toggles its own Checked flag and pushes that state to the grid and the toolbar button.
		/// RefreshEnabled later sets Checked from tbbWire.Pushed, so the button's state is the one
		/// both follow.
		/// </summary>
		private void mnuWireMode_Click(object sender, System.EventArgs e)
		{
			mnuWireMode.Checked = !mnuWireMode.Checked;
			if (mnuWireMode.Checked)
			{
				tbbWire.ToolTipText = "Wire Mode On";
			}
			else
			{
				tbbWire.ToolTipText = "Wire Mode Off";
			}
			pixgrid.ShowWire = mnuWireMode.Checked;
			tbbWire.Pushed = mnuWireMode.Checked;
		}



		/// <summary>
		/// Before the left panel collapses, focus is forced out of every property section so no
		/// hidden control keeps it.
		/// </summary>
		private void expnleft_OnCollapse(object sender, System.EventArgs e)
		{
			FocusOffAll(this.ueBackColor);
			FocusOffAll(this.ueBackImage);
			FocusOffAll(this.ueGrid);
			// Moving focus to the toolbar before the panel collapses keeps the caret off hidden
			// controls. DoEvents lets the layout settle right away.
			this.toolBuild.Focus();
			this.toolBuild.Select();
			Application.DoEvents();
		}

		/// <summary>
		/// Hiding and showing a control that contains the focus forces the focus to leave it. The
		/// method recurses so nested children are handled too.
		/// </summary>
		private void FocusOffAll(Control owner)
		{
			foreach (Control c in owner.Controls)
			{
				if (c.ContainsFocus)
				{
					c.Hide();
					c.Show();
				}
				// Recursion reaches controls nested inside panels and group boxes at any depth.
				FocusOffAll(c);
			}
		}

		/// <summary>
		/// Lets the expanded panel lay out and paint before the handler returns.
		/// </summary>
		private void expnleft_OnExpande(object sender, System.EventArgs e)
		{
			Application.DoEvents();
		}

		/// <summary>
		/// Wired to the URL, tooltip and group name boxes. Any typed change there marks the square
		/// panel as pending.
		/// </summary>
		private void txtInfo_TextChanged(object sender, System.EventArgs e)
		{
			if (_undoredo)
			{
				return; 
			}
			btnApplySquareInfo.Enabled = true;
		}


		/// <summary>
		/// All control writes here run under _buttonpressed, so loading grid values never shows as
		/// pending edits.
		/// </summary>
		private void SetPropsFromPixGrid()
		{
			_buttonpressed = true;
			// Only the numeric box is set; the track bar follows through its TextChanged handler.
			nudSpacesBetweenSquares.Value = pixgrid.SpaceBetweenSquares;
			backcolorpick.SetColor(pixgrid.BackColor);
			bordercolpick.SetColor(pixgrid.GridBorderColor);

			this.txtBIFileName.Text = pixgrid.BIFileName;
			this.nudBIOpacity.Value = pixgrid.BIOpacity;
			tbBIOpacity.Value = pixgrid.BIOpacity;
			this.cboBIPosition.SelectedIndex = pixgrid.BIPosition;
			this.pbBITransColor.BackColor = pixgrid.BiTransColor;
			this.chbBITransColor.Checked = pixgrid.BITransColorSet;
			// Called directly, as in pixgrid_RestoreProperties, to sync the colour box and button
			// with the checkbox.
			this.chbBITransColor_CheckedChanged(this, new EventArgs());
			_buttonpressed = false;
		}

		private void mnuInsertColumns_Click(object sender, System.EventArgs e)
		{
			// Columns are capped at 100. With 85 columns, the dialog allows inserting up to 15
			// more.
			if (pixgrid.Columns >= 100)
			{
				MessageBox.Show(this, "You cannot insert columns anymore. Maximum number of 100 columns is alredy reached!",
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int maxcols = 100 - pixgrid.Columns;
			FInsertColumns d = new FInsertColumns();
			// The dialog cannot ask for more than the remaining room up to 100 columns.
			d.nudCols.Maximum = maxcols;
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				// The undo snapshot is taken only after the user confirms, so cancelling the
				// dialog adds no undo step.
				pixgrid.SaveForUndo(true, "Insert Columns");
				if (d.rbLeft.Checked)
				{
					// The radio button picks the side of the grid that receives the empty columns.
					pixgrid.InsertEmptyCol((int)d.nudCols.Value, PixelGridPosition.Left);
				}
				else
				{
					pixgrid.InsertEmptyCol((int)d.nudCols.Value, PixelGridPosition.Right);
				}
			}
			d.Dispose();
			d = null;
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}

		private void mnuInsertRows_Click(object sender, System.EventArgs e)
		{
			// Rows share the 100 cap. For example, a 20-row grid may take up to 80 more.
			if (pixgrid.Rows >= 100)
			{
				MessageBox.Show(this, "You cannot insert rows anymore. Maximum number of 100 rows is alredy reached!",
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int maxrows = 100 - pixgrid.Rows;
			FInsertRows d = new FInsertRows();
			d.nudRows.Maximum = maxrows;
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				// As with columns, the undo snapshot is taken only after the dialog is confirmed.
				pixgrid.SaveForUndo(true, "Insert Rows");
				if (d.rbTop.Checked)
				{
					pixgrid.InsertEmptyRow((int)d.nudRows.Value, PixelGridPosition.Top);
				}
				else
				{
					pixgrid.InsertEmptyRow((int)d.nudRows.Value, PixelGridPosition.Bottom);
				}
			}
			d.Dispose();
			d = null;
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}

		private void mnuDeleteColumns_Click(object sender, System.EventArgs e)
		{
			// At least 4 columns must remain. Checking the range chosen in the dialog against that
			// limit is left to FDeleteColumns and RemoveCols.
			if (pixgrid.Columns <=4)
			{
				MessageBox.Show(this, "You cannot delete columns anymore. Minimum number of 4 columns is alredy reached!",
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int maxcols = pixgrid.Columns;
			// The current column count goes both to the dialog's constructor and to both bounds,
			// so From and To cannot exceed the last column.
			FDeleteColumns d = new FDeleteColumns(maxcols);
			d.nudFrom.Maximum = maxcols;
			d.nudTo.Maximum = maxcols;
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				// The snapshot comes before RemoveCols so undo brings the deleted columns back.
				pixgrid.SaveForUndo(true, "Delete Columns");
				int fromcol = (int)d.nudFrom.Value;
				int tocol = (int)d.nudTo.Value;
				pixgrid.RemoveCols(fromcol, tocol);
			}
			d.Dispose();
			d = null;
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}

		private void mnuDeleteRows_Click(object sender, System.EventArgs e)
		{
			// At least 4 rows must remain, as with columns.
			if (pixgrid.Rows <=4)
			{
				MessageBox.Show(this, "You cannot delete rows anymore. Minimum number of 4 rows is alredy reached!",
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			int maxrows = pixgrid.Rows;
			FDeleteRows d = new FDeleteRows(maxrows);
			d.nudFrom.Maximum = maxrows;
			d.nudTo.Maximum = maxrows;
			if (d.ShowDialog(this) == DialogResult.OK)
			{
				// The snapshot comes before RemoveRows so undo brings the deleted rows back.
				pixgrid.SaveForUndo(true, "Delete Rows");
				int from = (int)d.nudFrom.Value;
				int to = (int)d.nudTo.Value;
				pixgrid.RemoveRows(from, to);
			}
			d.Dispose();
			d = null;
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}

		private void btnSQFileBrowse_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Hands the shown image path to _App.Open. Any exception it throws ends in the
				// error box.
				_App.Open(txtSQFileName.Text);
			}
			catch
			{
				MessageBox.Show("Error!", "Pixel Ads Builder", MessageBoxButtons.YesNo, MessageBoxIcon.Error);
			}
		}

		private void btnCheckURL_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The URL text is handed to _App.Open, and any exception counts as an invalid URL.
				_App.Open(txtSQUrl.Text);
			}
			catch
			{
				MessageBox.Show("URL is not valid!",
					"Pixel Ads Builder", MessageBoxButtons.YesNo, MessageBoxIcon.Error);
			}
		}

		private void pixgrid_RightMouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			cntMenu.MenuItems.Clear();
			// The context menu is rebuilt on each click from the Edit and Grid menus. Merging
			// copies the items, so hiding them here leaves the main menu unchanged.
			cntMenu.MergeMenu(mnuEdit);
			// A separator divides the merged Edit items from the Grid items.
			cntMenu.MenuItems.Add("-");
			cntMenu.MergeMenu(mnuGrid);
			// The first three merged items are Undo, Redo and their separator from mnuEdit. They
			// are hidden only while this popup is open.
			cntMenu.MenuItems[0].Visible = false;
			cntMenu.MenuItems[1].Visible = false;
			cntMenu.MenuItems[2].Visible = false;

		
			// The click point is relative to the grid, and the grid sits beside expnleft and below
			// the toolbar. Its Left and the toolbar height are added to map the point onto the
			// form.
			cntMenu.Show(this, new Point(this.pixgrid.Left+e.X, this.panToolbar.Height+e.Y));

			cntMenu.MenuItems[0].Visible = true;
			cntMenu.MenuItems[1].Visible = true;
			cntMenu.MenuItems[2].Visible = true;
		}

		private void mnuPreview_Click(object sender, System.EventArgs e)
		{
			pixgrid.ShowPreview(this);
		}

		private void mnuBuild_Click(object sender, System.EventArgs e)
		{
			DoBuild();
		}

		/// <summary>
		/// Moves filename to the front of the recent list and stores the list. For example, a list
		/// of A, B, C becomes B, A, C when B is saved.
		/// </summary>
		private void pixgrid_SaveToRecentProjects(string filename)
		{
			ArrayList arpr = new ArrayList();
			int pos = 1;
			foreach (MenuItem mi in mnuRecent.MenuItems)
			{
				// Menu texts carry a 4-character prefix such as "&3  ", which is stripped before
				// comparing. The prefix stays 4 characters only because the list is kept to
				// single-digit numbers.
				if (mi.Text.ToLower().Remove(0, 4) != filename.ToLower())
				{
					++pos;
					// At most 7 older entries are kept, and the new file goes in front, giving 8
					// items. Any earlier copy of the same file is dropped, so the file never
					// appears twice.
					if (arpr.Count > 6)
					{
						break;
					}
					arpr.Add(mi.Text.Remove(0, 4));
				}
				
			}
			// The new file goes first, ahead of the older entries kept above.
			arpr.Insert(0, filename);

			// The list is written to config right away, not only when the form closes.
			_App.UserConfig.SetArray("MRU", arpr);
			_App.UserConfig.Save();

			RefreshMRU();
		}

		private void RefreshMRU()
		{
			// The menu is rebuilt from config each time, so its items always match the stored
			// "MRU" array.
			mnuRecent.MenuItems.Clear();
			ArrayList arpr = _App.UserConfig.GetArray("MRU");
			int cnt = 0;
			foreach (string s in arpr)
			{
				// Blank stored entries are skipped, so the accelerator numbers stay contiguous
				// from 1.
				if (s.Trim().Length > 0)
				{
					++cnt;
					// For example, the first non-blank entry shows as "&1  " followed by the path,
					// and the & makes 1 its keyboard accelerator.
					mnuRecent.MenuItems.Add(new MenuItem("&"+cnt.ToString()+"  "+s, new EventHandler(MRUClick)));
				}
			}
			// The Recent menu and its separator are only ever shown here, once there is at least
			// one entry. An empty list leaves them hidden.
			if (mnuRecent.MenuItems.Count > 0)
			{
				mnuRecent.Visible = true;
				this.mnuSepRecent.Visible = true;
			}
		}

		/// <summary>
		/// Opens a recent project straight from its menu text, skipping the open dialog, after the
		/// same unsaved-changes check as DoOpen.
		/// </summary>
		private void MRUClick(object sender, EventArgs e)
		{
			MenuItem mi = (MenuItem)sender;
			if (!CanClose())
			{
				return;
			}
			// The path is taken from the menu text after the same 4-character prefix that
			// RefreshMRU adds.
			pixgrid.Open(mi.Text.Remove(0, 4));
			ClearSquareInfo();
			EnableSquareInfo(false);
			SetPropsFromPixGrid();
			pixgrid_SquaresSelected(0);
			// The dirty flag is cleared after the selection refresh, so loading leaves the title
			// without the unsaved marker.
			pixgrid.IsDirty = false;
			_selectedcount = 0;
			CancelAllProps();
			RefreshGridInfo();
			RefreshStatus();
			RefreshEnabled();
		}

		private void mnuOptions_Click(object sender, System.EventArgs e)
		{
			DoOptions();
		}

		private void mnuExploreOut_Click(object sender, System.EventArgs e)
		{
			pixgrid.ExploreOutFolder();
		}

		private void menuItem19_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}
		/// <summary>
		/// Looks for help.chm in the folder of the entry assembly and hands it to _App.Open. Any
		/// failure is reported as the file not being found.
		/// </summary>
		private void ShowHelp()
		{
			try
			{
				_App.Open(
					Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)+Path.DirectorySeparatorChar+"help.chm");
			}
			catch
			{
				MessageBox.Show("Unable to find 'help.chm'!",
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void menuItem13_Click(object sender, System.EventArgs e)
		{
			// Closing runs FMain_Closing, which asks about unsaved changes first.
			Close();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
			About d = new About();
			d.ShowDialog(this);
			d.Dispose();
			d = null;
		}

		/// <summary>
		/// Collects this project's build output and offers it in the upload dialog, with every file
		/// pre-checked. It needs a saved project and at least one output file besides the shared
		/// stylesheet.
		/// </summary>
		private void mnuFtpUpload_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Without a file name there is no folder to look for build output in.
				if (!pixgrid.IsFileNameSet)
				{
					MessageBox.Show("You must save and build your project before you can upload your files!",
						"Pixel Ads Builder",
						MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
				string fullfilename = pixgrid.FullFileName;
				// Build output is expected in a _pab_output folder next to the project file. The
				// folder is created if it is missing, so the listing below never fails on it.
				string outdir = Path.GetDirectoryName(fullfilename) + "\\_pab_output\\";
				// Only files named after the project with an underscore are offered. For example,
				// "Ads.xpix" matches "ads_page.html".
				string template = Path.GetFileNameWithoutExtension(pixgrid.FileName).ToLower() + "_";

				if (!Directory.Exists(outdir))
				{
					Directory.CreateDirectory(outdir);
				}
				DirectoryInfo di = new DirectoryInfo(outdir);
				FileInfo[] fia = di.GetFiles();

				// The upload dialog is given the output folder; the file list is filled below.
				FFtpUpload ff = new FFtpUpload(outdir);
				foreach (FileInfo fi in fia)
				{
					// Sample and snippet files are never listed for upload, whatever their prefix.
					if (fi.Name.ToLower().IndexOf("_sample") != -1 ||
						fi.Name.ToLower().IndexOf("_snippet") != -1)
					{
						continue;
					}

					// The true flag adds each matching file already checked.
					if (fi.Name.ToLower().StartsWith(template))
					{
						ff.clbFiles.Items.Add(fi.Name, true);
					}
					else if (fi.Name.ToLower() == "pixelads.xsl")
					{
						ff.clbFiles.Items.Add(fi.Name, true);
					}

				}
				// No matching files means the project has not been built.
				if (ff.clbFiles.Items.Count == 0)
				{
					MessageBox.Show("You must build your project before you can upload your files!",
						"Pixel Ads Builder",
						MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				else if (
					ff.clbFiles.Items.Count == 1 &&
					((string)ff.clbFiles.Items[0]).ToLower() == "pixelads.xsl")
				{
					MessageBox.Show("You must build your project before you can upload your files!",
						"Pixel Ads Builder",
						MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				else
				{
					ff.ShowDialog(this);
				}

				ff.Dispose();
				ff = null;
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message,
					"Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
	}
}
