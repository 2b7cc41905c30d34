/*
 * Provides a scrollable Windows Forms control for editing a grid of ad squares, where each square
 * shows a _pixelsinline-sized slice of an imported picture, and for saving, loading and exporting
 * that grid. Squares live in _squers, indexed [col,row] from zero, while the public methods and
 * the mouse state use 1-based column and row numbers. Pictures and group metadata sit in the
 * _images and _info arrays, indexed by ids from GetNextImageID and GetNextFreeGroupID; squares
 * point into them by ImageID and GroupID. Editing methods take an undo snapshot before changing
 * squares, and DoUndo and DoRedo swap snapshots between the two ObjectBackup stacks. CreateNew (or
 * Open, which calls it) fills _squers, whose initial slots are null, and the Load handler builds
 * the pens and brushes that OnPaint needs.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.IO;
	using System.Drawing.Imaging;
	using System.Xml;
	using System.Text;
	using System.Web;
	
	using PixelAdsBuilder.Forms;

	/// <summary>
	/// Summary description for PixelGrid.
	/// </summary>
	public class PixelGrid : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Reentrancy guard for OnPaint: it is set while a paint pass runs, so a nested paint
		/// request returns at once.
		/// </summary>
		private bool _ispainting = false;
		/// <summary>
		/// Gap in pixels between the rulers and the first square; together with _rulersize it forms
		/// _defoffset, which is 25 + 3 = 28 by default.
		/// </summary>
		private int	 _spaceoffset = 3;
		private int	 _columns = 4;		
		private int  _rows = 4;	
		/// <summary>
		/// Source pixels per square: each square shows a _pixelsinline by _pixelsinline slice of
		/// its image and takes that many pixels in the exported bitmap.
		/// </summary>
		private int  _pixelsinline = 10;
		/// <summary>
		/// On-screen side of one square, set by Recalculate as _pixelsinline times _zoom, so 10 at
		/// zoom 2 gives 20.
		/// </summary>
		private int  _horverpixels = 10;
		/// <summary>
		/// Zoom factor; ZoomIn and ZoomOut keep it between 1 and 19, and CreateNew and Open default
		/// it to 2.
		/// </summary>
		public int	 _zoom = 1;
		
		private int    _rulersize = 25;
		private System.Drawing.Color  _rulerbackcolor = Color.WhiteSmoke;
		private System.Drawing.Color  _rulerbordercolor = Color.DarkGray;
		public int	   _selcoloralpha = 50;
		private System.Drawing.Color  _gridbordercolor = Color.DarkGray;

		public System.Drawing.Color   _selectioncolor = Color.Red;
		public int	  _selectedcoloralpha = 50;
		public bool	  _showtargetlines = true;

		/// <summary>
		/// Square cells indexed [column, row] from zero. CreateNew, undo/redo and the insert and
		/// remove methods replace the whole array, so do not cache a reference to it.
		/// </summary>
		private AdvSquare[,]		 _squers = new AdvSquare[4,4];
		/// <summary>
		/// Ruler size plus _spaceoffset: the client-space offset of the first cell, used in hit
		/// testing and in the visible-range math.
		/// </summary>
		private int    _defoffset;
		private int    _positionx;
		private int    _positiony;
		private int    _gridwidth;			//size of whole grid width 
		private int    _gridheight;			//size of whole grid height 
		/// <summary>
		/// 1-based column and row under the pointer. Both are 0 when the pointer is outside the
		/// cells, on a ruler or in a spacing gap. They drive the target lines and clicks.
		/// </summary>
		private int	   _mouseoverrow = 0;
		private int	   _mouseovercol = 0;
		private int	   _lastselectedcol = 0;	//selected colums for SELECT FROM TO selection
		private int	   _lastselectedrow = 0;	//selected rows for SELECT FROM TO selection
		private System.Drawing.Color	_rulerfontcolor = Color.Black;
		public	System.Drawing.Color	_selcolor = Color.Blue;
		
		private RubberbandRectangle		rbb = new RubberbandRectangle();
		
		/// <summary>
		/// Spacing between squares in exported pixels; Recalculate scales it by _zoom into
		/// _betweenoffset for on-screen drawing.
		/// </summary>
		private int						_spacebetweensquares = 0;
		private int						_betweenoffset = 0;
		private bool					_showgridindesign = true;
		/// <summary>
		/// DisplayRectangle as captured by Recalculate. When the control is scrolled, its X and Y
		/// are negative, and their absolute values are the scroll offsets used to find the visible
		/// cells.
		/// </summary>
		private Rectangle				_dsprect;
		private ToolTip					ttp;
		/// <summary>
		/// Picture slots indexed by image id, fixed at 50000 entries. Slot 0 stays unused after
		/// CreateNew because GetNextImageID increments before returning.
		/// </summary>
		private AdvImage[]  _images = new AdvImage[50000];
		/// <summary>
		/// Group metadata (name, URL, tooltip) indexed by group id and sized like _images.
		/// GetNextFreeGroupID puts a fresh entry in each slot it hands out.
		/// </summary>
		public AdvInfo[]   _info = new AdvInfo[50000];
		/// <summary>
		/// Last group id handed out; CreateNew resets it to 0.
		/// </summary>
		private int	    _globalgroup = 0;		//global counter
		private bool	_showwire = false;

		private Font	_rulerfont;
		/// <summary>
		/// Brush for the translucent overlay on selected squares, built by RecreatePB from
		/// _selcolor and _selcoloralpha.
		/// </summary>
		private SolidBrush _htbr;
		private System.Drawing.Pen _pngridborder;
		/// <summary>
		/// Translucent brush for the target-line bands and the ruler highlights.
		/// </summary>
		private SolidBrush _brselect;
		private SolidBrush _brrulerfont;
		private System.Drawing.Pen _pnrulerborder;
		private System.Drawing.Pen _pnrulerborderdashed;
		private SolidBrush _brrulerback;
		/// <summary>
		/// Count of squares holding an image. It is refreshed only as a side effect of
		/// SelectedCount.
		/// </summary>
		private int		   _notfreesquares = 0;
		/// <summary>
		/// Last image id handed out; CreateNew resets it to 0.
		/// </summary>
		private int		   _lastimageid = 0;

		//undo stack
		private ObjectBackup _undo = new ObjectBackup();
		//redo stack
		private ObjectBackup _redo = new ObjectBackup();

		/// <summary>
		/// Set by CreateNew and by edits, undo and redo; cleared after a successful Save or Open.
		/// </summary>
		private bool	_isdirty = false;
		/// <summary>
		/// Full path of the project file, or UNDEF_FN while the grid has never been saved or
		/// opened. IsFileNameSet and ExecuteBuild test against that sentinel.
		/// </summary>
		private string  _filename = UNDEF_FN;
		private const string UNDEF_FN = "untitled";
		
		//background image
		public string			BIFileName = "";
		/// <summary>
		/// Placement of the background picture in the exported bitmap: 0 centre, 1 top-left, 2
		/// top-right, 3 bottom-left, 4 bottom-right, 5 scaled to fill (see GenerateBMP).
		/// </summary>
		public int				BIPosition = 0;
		/// <summary>
		/// Background opacity in percent; GenerateBMP turns it into an alpha scale of
		/// BIOpacity/100.
		/// </summary>
		public int				BIOpacity = 50;
		public System.Drawing.Color			BiTransColor = Color.White;
		public bool				BITransColorSet = false;
		/// <summary>
		/// Placeholder drawn for squares whose picture failed to load; CreateNew takes it from the
		/// first entry of ilres.
		/// </summary>
		private Bitmap			_bmpdontexist = null;


		private System.Windows.Forms.ImageList ilres;

		private const int WM_HSCROLL = 0x114;
		private const int WM_VSCROLL = 0x115;
		private const int WM_MOUSEWHEEL = 0x20A;

		private System.Windows.Forms.MouseEventHandler m_MouseRightClickEventHandler; 
		/// <summary>
		/// Each event below keeps its handlers in a private delegate through explicit add/remove
		/// accessors. The matching On method raises the event only when a handler is attached.
		/// </summary>
		public event System.Windows.Forms.MouseEventHandler RightMouseClick 
		{ 
			add { m_MouseRightClickEventHandler += value; } 
			remove { m_MouseRightClickEventHandler -= value; } 
		}

		private MouseOverSquareEventHandler m_MouseOverSquareEventHandler; 
		public event MouseOverSquareEventHandler MouseOverCell
		{ 
			add { m_MouseOverSquareEventHandler += value; } 
			remove { m_MouseOverSquareEventHandler -= value; } 
		}

		private SquaresSelectedEventHandler m_SquaresSelectedEventHandler; 
		public event SquaresSelectedEventHandler SquaresSelected
		{ 
			add { m_SquaresSelectedEventHandler += value; } 
			remove { m_SquaresSelectedEventHandler -= value; } 
		}
		
		private RestorePropertiesEventHandler m_RestorePropertiesEventHandler; 
		public event RestorePropertiesEventHandler RestoreProperties
		{ 
			add { m_RestorePropertiesEventHandler += value; } 
			remove { m_RestorePropertiesEventHandler -= value; } 
		}


		private GetBUPropertiesEventHandler m_GetPropertiesForBUEventHandler; 
		public event GetBUPropertiesEventHandler GetPropertiesForBU
		{ 
			add { m_GetPropertiesForBUEventHandler += value; } 
			remove { m_GetPropertiesForBUEventHandler -= value; } 
		}

		private SaveToRecentProjectsEventHandler m_SaveToRecentProjectsEventHandler; 
		public event SaveToRecentProjectsEventHandler SaveToRecentProjects
		{ 
			add { m_SaveToRecentProjectsEventHandler += value; } 
			remove { m_SaveToRecentProjectsEventHandler -= value; } 
		}


		protected virtual void OnSaveToRecentProjects(string filename)
		{
			if (m_SaveToRecentProjectsEventHandler != null)
				m_SaveToRecentProjectsEventHandler( filename );
		}

		protected virtual void OnMouseRightClick(MouseEventArgs e)
		{
			if (m_MouseRightClickEventHandler != null)
				m_MouseRightClickEventHandler(this, e);
		}

		protected virtual void OnMouseOverSquare(int col, int row)
		{
			if (m_MouseOverSquareEventHandler != null)
				m_MouseOverSquareEventHandler( col, row );
		}

		protected virtual void OnSquaresSelected(int count)
		{
			if (m_SquaresSelectedEventHandler != null)
				m_SquaresSelectedEventHandler( count );
		}

		/// <summary>
		/// Asks handlers to apply the property values stored in objdef; used when undoing or
		/// redoing a Properties backup.
		/// </summary>
		protected virtual void OnRestoreProperties(OBDef objdef)
		{
			if (m_RestorePropertiesEventHandler != null)
				m_RestorePropertiesEventHandler( objdef );
		}

		/// <summary>
		/// Passes the OBDef by reference so a handler can fill it with the current property values.
		/// DoUndo and DoRedo take their property snapshots this way before restoring.
		/// </summary>
		protected virtual void OnGetPropertiesForBU(ref OBDef objdef)
		{
			if (m_GetPropertiesForBUEventHandler != null)
				m_GetPropertiesForBUEventHandler( ref objdef );
		}
		



		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public PixelGrid()
		{
			// Turns on double-buffered user painting with redraw on resize, so the whole control
			// is drawn in OnPaint without flicker.
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
			UpdateStyles();
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PixelGrid));
			this.ttp = new System.Windows.Forms.ToolTip(this.components);
			this.ilres = new System.Windows.Forms.ImageList(this.components);
			// 
			// ilres
			// 
			this.ilres.ImageSize = new System.Drawing.Size(10, 10);
			this.ilres.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilres.ImageStream")));
			this.ilres.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// PixelGrid
			// 
			this.AutoScroll = true;
			this.Name = "PixelGrid";
			this.Load += new System.EventHandler(this.PixelGrid_Load);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PixelGrid_MouseMove);
			this.MouseLeave += new System.EventHandler(this.PixelGrid_MouseLeave);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PixelGrid_MouseDown);
		}

		//redraw on scrolling
		protected override void WndProc(ref System.Windows.Forms.Message m)
		{
			// Only the visible cells are painted and the rulers sit at fixed client positions, so
			// every scroll or wheel message invalidates the control to redraw the content for the
			// new offset.
			if (m.Msg == WM_VSCROLL) Invalidate();
			if (m.Msg == WM_HSCROLL) Invalidate();
			if (m.Msg == WM_MOUSEWHEEL) Invalidate();
			base.WndProc(ref m);
		}
		
		//it is need for start up
		private void Recalculate()
		{
			
			// Runs on every paint because zoom, spacing and the scroll position can change between
			// paints. Example: _pixelsinline 10, zoom 2, spacing 1 and 4 columns give
			// _horverpixels 20, _betweenoffset 2 and _gridwidth 4*20 + 4*2 = 88. A zoom of 0 or
			// less falls back to 1x for the square size.
			if (_zoom <= 0) 
			{
				_horverpixels = _pixelsinline;
			} 
			else 
			{
				_horverpixels = _pixelsinline * _zoom;
			}

			// The ruler font is rebuilt on each call, and the previous one disposed, so zoom
			// changes switch between the 6 and 7 point sizes.
			if (_rulerfont != null) _rulerfont.Dispose();
			if (_zoom > 1)
				_rulerfont = new System.Drawing.Font("Arial", 7);
			else
				_rulerfont = new System.Drawing.Font("Arial", 6);

			_betweenoffset = _spacebetweensquares;
			_betweenoffset *= _zoom;
			// The width counts a gap after every column, including the last.
			_gridwidth = (_columns * _horverpixels) + ((_betweenoffset)*_columns);
			_gridheight = (_rows * _horverpixels) + ((_betweenoffset)*_rows);
			
			//Dinamicaly calculeted display rectangle!!!
			_dsprect = DisplayRectangle;
			_defoffset = _rulersize + _spaceoffset; 

			//start position of the first square
			_positionx = _dsprect.X + _rulersize + _spaceoffset;
			// The first square starts just past the rulers, shifted by the scroll offset carried
			// in DisplayRectangle. The scroll area that follows adds the ruler, the spacing on
			// both sides and 2 pixels, so with the 88-pixel grid above its width is 88 + 2 + 25 +
			// 6 = 121.
			_positiony = _dsprect.Y + _rulersize + _spaceoffset;

			//for autoscroll
			AutoScrollMinSize = new System.Drawing.Size(_gridwidth+2+_rulersize+(_spaceoffset*2), _gridheight+2+_rulersize+(_spaceoffset*2));
		}

		private void PixelGrid_Load(object sender, System.EventArgs e)
		{
			// Builds the pens and brushes once the control loads; painting before that would find
			// them null.
			RecreatePB();
		}

		public void RecreatePB()
		{
			// Recreates every pen and brush from the current colour fields. Call it after changing
			// those fields directly, as LoadDefaultProperties and Open do.
			_htbr = new SolidBrush( Color.FromArgb(_selcoloralpha, _selcolor) );
			_pngridborder  = new System.Drawing.Pen(_gridbordercolor, 1.0f);
			_brselect = new System.Drawing.SolidBrush(Color.FromArgb(_selectedcoloralpha, _selectioncolor));
			_brrulerfont = new SolidBrush(_rulerfontcolor);
			_pnrulerborder = new System.Drawing.Pen(_rulerbordercolor);
			_pnrulerborderdashed = new System.Drawing.Pen(_rulerbordercolor);
			_pnrulerborderdashed.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
			_brrulerback = new System.Drawing.SolidBrush(_rulerbackcolor);
		}

		
		//paint event handler
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			// Skips a nested paint while one is in progress. The flag is cleared after the try
			// block, so an exception does not leave painting blocked.
			if (_ispainting)  return;
			_ispainting = true;
        
			try 
			{
				// The grid is drawn before the rulers so the ruler strips cover any cells scrolled
				// beneath them. Any exception is written to the console and swallowed, so a bad
				// square, such as a null slot, ends that paint early instead of crashing the form.
				Recalculate();
				DrawGrid( e.Graphics );
				DrawRulers( e.Graphics );
			}
			catch 
			{
				Console.WriteLine("Painting error! (OnPaint)"); 
			} 

			_ispainting = false;
		} 

		//Draw ruller around grid
		private void DrawRulers(System.Drawing.Graphics gr)
		{
			//VERTICAL RULLER
			gr.FillRectangle( _brrulerback, 0, _rulersize, _rulersize, (Height-_rulersize) );
			// The rulers are painted in client coordinates and do not scroll, so they stay at the
			// left and top while the cell positions follow the scroll offset.
			gr.DrawLine( _pnrulerborder, _rulersize, _rulersize, _rulersize, Height);
			
			//HORIZONTAL RULLER
			gr.FillRectangle(_brrulerback, _rulersize, 0, (Width-_rulersize), _rulersize);
			//hor line after
			gr.DrawLine( _pnrulerborder, _rulersize, _rulersize, Width, _rulersize);

			// Visible range of cells, zero-based: the scroll offset divided by the cell pitch.
			// Example: scrolled 45 pixels with pitch 22 gives first column 2. A width of 300 gives
			// last column (45 + 300 - 28) / 22 = 14, which is then clamped to the array bounds.
			int firstcol = Math.Abs(_dsprect.X) / (_horverpixels + _betweenoffset);
			int firstrow = Math.Abs(_dsprect.Y) / (_horverpixels + _betweenoffset);
			int lastcol = (Math.Abs(_dsprect.X) + Width - _defoffset)  / (_horverpixels+_betweenoffset);
			int lastrow = (Math.Abs(_dsprect.Y) + Height - _defoffset) / (_horverpixels+_betweenoffset);
			if (lastcol > _squers.GetUpperBound(0)) lastcol = _squers.GetUpperBound(0);
			if (lastrow > _squers.GetUpperBound(1)) lastrow = _squers.GetUpperBound(1);
			if (_columns == 0 | _rows == 0) 
			{
				firstcol = -1;
				firstrow = -1;
				lastcol = -1;
				lastrow = -1;
			}
			
			// Tick marks cover the bottom 16 pixels of each ruler, from vtop = 25 - 16 = 9 down to
			// the ruler edge.
			int hth = 16;
			int vtop = _rulersize - hth;

			// Offset that centres a label on a square: half the square size minus half the font
			// height.
			int s = (_horverpixels / 2) - _rulerfont.Height/2;
			for (int i = firstcol; i <= lastcol; i++) 
			{
				int colpos = _positionx + (i * (_horverpixels + _betweenoffset)); 
				gr.DrawLine(_pnrulerborderdashed, colpos, vtop, colpos, _rulersize);
				int lastlinex = colpos + _horverpixels-1;
				// With spacing on, a second tick marks the square's last pixel, so the gap shows
				// on the ruler.
				if (_spacebetweensquares>0) gr.DrawLine(_pnrulerborderdashed, lastlinex, vtop, lastlinex, _rulersize);
				string l = (i+1).ToString();
				// At zoom 1 or less, labels are drawn rotated. The transform turns by -90 degrees
				// about the column's point on the ruler edge, which maps the offset (3, s) to (s,
				// -3). The number therefore reads upward from just above the border, s pixels into
				// the column. The original transform is restored afterwards.
				if (_zoom <= 1)
				{
					System.Drawing.Drawing2D.Matrix origMatrix = gr.Transform;
					System.Drawing.Drawing2D.Matrix rotMatrix = new System.Drawing.Drawing2D.Matrix();
					rotMatrix.RotateAt(-90, new Point(colpos, _rulersize));
					gr.Transform = rotMatrix;
					gr.DrawString(l, _rulerfont, _brrulerfont, colpos+3, _rulersize+s);
					gr.Transform = origMatrix;
				}
				else
				{
					// At larger zoom the label is centred horizontally over the square, measured
					// with MeasureString, and placed 3 pixels above the ruler edge.
					gr.DrawString((i+1).ToString(), _rulerfont, _brrulerfont, colpos+((_horverpixels/2)-(gr.MeasureString(l, _rulerfont).Width/2)), _rulersize-_rulerfont.Height-3 );
				}
			}
			
			for (int j = firstrow; j <= lastrow; j++)
			{
				int rowpos = _positiony + (j * (_horverpixels+_betweenoffset));
				gr.DrawLine(_pnrulerborderdashed, vtop, rowpos, _rulersize, rowpos);
				int lastliney = rowpos + _horverpixels-1;
				if (_spacebetweensquares>0) gr.DrawLine(_pnrulerborderdashed, vtop, lastliney, _rulersize, lastliney);
				string x = (j+1).ToString();
				// Row labels are right-aligned 3 pixels before the ruler edge.
				gr.DrawString(x, _rulerfont, _brrulerfont, _rulersize-gr.MeasureString(x, _rulerfont).Width-3, rowpos+s);
			}

			// Highlights the hovered square's column and row on the rulers. _mouseovercol and
			// _mouseoverrow are 1-based, so the - 1 turns them into cell indexes.
			if (_showtargetlines)
			{
				if (_mouseovercol > 0 & _mouseoverrow > 0)
				{
					int colp = _positionx + (((_mouseovercol-1) * (_horverpixels+_betweenoffset)));
					int rowp = _positiony + (((_mouseoverrow-1) * (_horverpixels+_betweenoffset)));

					//set ruller selection
					gr.FillRectangle(_brselect, colp, 0, (_horverpixels), _rulersize);
					gr.FillRectangle(_brselect, 0, rowp, _rulersize, (_horverpixels));
				
					//vert
					rbb.DrawXORLine2(gr, colp, -1, colp, _rulersize);
					rbb.DrawXORLine2(gr, colp + _horverpixels-1, -1, colp+_horverpixels-1, _rulersize);
					//hor
					rbb.DrawXORLine2(gr, -1, rowp, _rulersize, rowp);
					rbb.DrawXORLine2(gr, -1, rowp + _horverpixels-1, _rulersize, rowp + _horverpixels-1);
				}
			}
			// Painted last so the top-left corner where the two rulers cross stays blank.
			gr.FillRectangle(_brrulerback, 0, 0, _rulersize, _rulersize);	
		}

		//called from DrawGrid
		private void DrawSquare(System.Drawing.Graphics gr, int col, int row)
		{
			// col and row arrive 1-based and become zero-based here; each square starts at
			// _positionx plus col times the pitch. Unselected squares draw the border (when
			// enabled) and then the picture. Selected squares draw the picture, then the
			// translucent _htbr overlay and an XOR outline.
			col--;
			row--;
			
			//start drawing point
			int sqx = _positionx + (col * _horverpixels) + (col*_betweenoffset);
			int sqy = _positiony + (row * _horverpixels) + (row*_betweenoffset);

			AdvSquare sq = _squers[col, row];
			
			if (!sq.IsSelected) 
			{
				if (_showgridindesign) gr.DrawRectangle(_pngridborder, sqx, sqy, _horverpixels-1, _horverpixels-1);
				if (sq.HaveImage) 
				{
					// Source size read from the picture: _pixelsinline pixels below zoom 2 and one
					// less from zoom 2 on, stretched over the on-screen square. Example: zoom 2
					// with _pixelsinline 10 draws 9 source pixels into 20.
					int zm;
					if (_zoom < 2) 
						zm = _pixelsinline;
					else
						zm = _pixelsinline-1;
					// Wireframe mode draws an X across the square instead of the picture.
					if (_showwire) 
					{
						//show wireframe
						rbb.DrawXORLine(gr, sqx + _horverpixels, sqy, sqx, sqy + _horverpixels);
						rbb.DrawXORLine(gr, sqx, sqy, sqx + _horverpixels, sqy + _horverpixels);
					} 
					else 
					{
						AdvImage img = _images[sq.ImageID];
						// A slot whose Bitmap failed to load shows the placeholder from ilres.
						if (img.Image == null)
						{
							gr.DrawImage(_bmpdontexist, new Rectangle(sqx, sqy, _horverpixels, _horverpixels), 0, 0, zm, zm, System.Drawing.GraphicsUnit.Pixel);
						}
						else
						{
							// Skips the slice when its offset lies past the picture's size, as
							// with a selection larger than the imported image.
							if (sq.ImagePoint.X <= img.Image.Width & sq.ImagePoint.Y <= img.Image.Height)
								gr.DrawImage(img.Image, new Rectangle(sqx, sqy, _horverpixels, _horverpixels), sq.ImagePoint.X, sq.ImagePoint.Y, zm, zm, System.Drawing.GraphicsUnit.Pixel);
						}
					}
				}
			}
			else // SELECTED !!!
			{
				//is image selected
				if (sq.HaveImage) 
				{
					int zm;
					if (_zoom < 2) 
						zm = _pixelsinline;
					else
						zm = _pixelsinline-1;
					if (_showwire) 
					{
						//show wireframe
						rbb.DrawXORLine(gr, sqx + _horverpixels, sqy, sqx, sqy + _horverpixels);
						rbb.DrawXORLine(gr, sqx, sqy, sqx + _horverpixels, sqy + _horverpixels);
					} 
					else 
					{
						AdvImage img = _images[sq.ImageID];
						if (img.Image == null)
						{
							gr.DrawImage(_bmpdontexist, new Rectangle(sqx, sqy, _horverpixels, _horverpixels), 0, 0, zm, zm, System.Drawing.GraphicsUnit.Pixel);
						}
						else
						{
							if (sq.ImagePoint.X <= img.Image.Width & sq.ImagePoint.Y <= img.Image.Height)
								gr.DrawImage(img.Image, new Rectangle(sqx, sqy, _horverpixels, _horverpixels), sq.ImagePoint.X, sq.ImagePoint.Y, zm, zm, System.Drawing.GraphicsUnit.Pixel);
						}
					}
				}
				//selection color not with alpha over image
				gr.FillRectangle(_htbr, sqx, sqy, _horverpixels, _horverpixels);
				rbb.DrawXORRectangle(gr, sqx, sqy, sqx + _horverpixels, sqy + _horverpixels);

			}
		}
		
		//used in OnPaint
		private void DrawGrid(System.Drawing.Graphics gr)
		{
			//find out which part of grid must be displayed

			//first visible col
			int firstcol = Math.Abs(_dsprect.X) / (_horverpixels + _betweenoffset);
			//first visible row
			int firstrow = Math.Abs(_dsprect.Y) / (_horverpixels + _betweenoffset);
			//last visible col
			int lastcol = (Math.Abs(_dsprect.X) + Width - _defoffset)  / (_horverpixels+_betweenoffset);
			//last visible row
			int lastrow = (Math.Abs(_dsprect.Y) + Height - _defoffset) / (_horverpixels+_betweenoffset);
			
			// Clamps the last visible column and row to the array, since the client area can reach
			// past the grid.
			if (lastcol > _squers.GetUpperBound(0)) lastcol = _squers.GetUpperBound(0);
			if (lastrow > _squers.GetUpperBound(1)) lastrow = _squers.GetUpperBound(1);

			// Draws cells column by column; DrawSquare takes 1-based numbers, hence the + 1.
			for (int i = firstcol; i <= lastcol; i++) 
			{
				for (int j = firstrow; j <= lastrow; j++) 
				{
					DrawSquare(gr, i+1, j+1);
				}
			}
			
			//target lines
			if (_showtargetlines)
			{
				// Target lines are translucent bands across the whole client area through the
				// hovered column and row, outlined with XOR rectangles. The hovered square is then
				// drawn again on top so the bands do not cover it.
				if (_mouseovercol > 0 & _mouseoverrow > 0)
				{
					//col:row pos
					int colp = _positionx + (((_mouseovercol-1) * (_horverpixels+_betweenoffset)));
					int rowp = _positiony + (((_mouseoverrow-1) * (_horverpixels+_betweenoffset)));

					//set selection for targetlines
					gr.FillRectangle(_brselect, colp, 0, _horverpixels, Height);
					gr.FillRectangle(_brselect, 0, rowp, Width, _horverpixels);

					//target lines
					rbb.DrawXORRectangle(gr, colp, -1, colp + _horverpixels, ClientSize.Height + 1);
					rbb.DrawXORRectangle(gr, -1, rowp, ClientSize.Width + 1, rowp + _horverpixels);
					DrawSquare(gr, _mouseovercol, _mouseoverrow);				//draw mouseover square
				}
			}

		}

		public void LoadDummyImages()
		{
			int a = 0;
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					//new square
					AdvSquare sq = new AdvSquare();
					
					//set image
					sq.HaveImage = true;
					
					sq.ImageID = a;
					_images[a] = new AdvImage();
					_images[a].ImageFileName = "C:\\test.bmp";
					_images[a].Image = new Bitmap("C:\\test.bmp");

					//set image start point to be displayed on square
					sq.ImagePoint =  new Point(0,0);

					//add new square back to the square array
					_squers[col, row] = sq;
					a++;
				}
			}
		}


		private void PixelGrid_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			//set temporary variables to compare in the end
			int oldcol = _mouseovercol;
			// The previous hover cell is kept for comparison at the end, so the event and repaint
			// fire only on a change.
			int oldrow = _mouseoverrow;

			//calculate column on the fly
			int tmpcol = ((Math.Abs(_dsprect.X) + e.X - _defoffset) / (_horverpixels+_betweenoffset));
			// Hit test in content coordinates: scroll offset plus pointer position minus
			// _defoffset, divided by the pitch and made 1-based. Example: with no scroll, pitch 22
			// and e.X 60, (60 - 28) / 22 = 1, giving column 2.
			int tmprow = ((Math.Abs(_dsprect.Y) + e.Y - _defoffset) / (_horverpixels+_betweenoffset));
			
			tmpcol++;
			tmprow++;
			
			// reset mouseover vars what has been found before
			if (tmpcol > _columns | tmprow > _rows | e.X < _defoffset | e.Y < _defoffset) 
			{
				// Outside the grid or over a ruler, the hover cell is cleared.
				_mouseovercol = 0;
				_mouseoverrow = 0;
			} 
			else 
			{
				//exclude some mouseovers
				int df = Math.Abs(_dsprect.X) + e.X - _defoffset;
				// Excludes the spacing gaps. For 1-based column k, c is where the gap after square
				// k starts, and d lies beyond any pixel that maps to k, so df >= c means the
				// pointer is in the gap. Example: square 20 and gap 2 with k = 2 give c = 42, and
				// df 43 falls in the gap and clears the hover. With no spacing, c equals the next
				// square's start and nothing is excluded.
				int bd = Math.Abs(_dsprect.Y) + e.Y - _defoffset;

				int c = (tmpcol * _horverpixels) + ((tmpcol-1) * (_betweenoffset));
				int d = ((tmpcol+1) * _horverpixels) + (tmpcol * (_betweenoffset));

				int x = (tmprow * _horverpixels) + ((tmprow-1) * (_betweenoffset));
				int v = ((tmprow+1) * _horverpixels) + (tmprow * (_betweenoffset));

				if (df >= c & df < d | bd >= x & bd < v) 
				{
					_mouseovercol = 0;
					_mouseoverrow = 0;
				} 
				else 
				{
					_mouseovercol = tmpcol;
					_mouseoverrow = tmprow;
				}
			}

			//if changed then redrow
			if (oldcol != _mouseovercol | oldrow != _mouseoverrow) 
			{
				// Listeners get the new 1-based cell, or 0,0 when the pointer leaves. A repaint is
				// needed only when target lines are shown.
				OnMouseOverSquare(_mouseovercol, _mouseoverrow);
				if (_showtargetlines) Invalidate();
			}
		}
		
		
		public int ZoomIn()
		{
			// Zoom stops at 19. The return value is the zoom in percent, for example 300 at zoom
			// 3.
			_zoom++;
			if (_zoom >= 20) _zoom--;
			Invalidate();
			return _zoom * 100;
		}
		public int ZoomOut()
		{
			// Zoom cannot go below 1.
			_zoom--;
			if (_zoom <= 0) _zoom++;
			Invalidate();
			return _zoom * 100;
		}

		public void SetZoom(int zoom)
		{
			// No bounds are applied here; Recalculate treats zero or less as 1x for the square
			// size.
			_zoom = zoom;
			Invalidate();
		}

		private void PixelGrid_MouseLeave(object sender, System.EventArgs e)
		{
			//reset mouse coordinates
			_mouseovercol = 0;
			// Clearing the hover cell removes the target lines on the next paint.
			_mouseoverrow = 0;
			Invalidate();
		}

		
		private void PixelGrid_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{	
			//left click
			if (e.Button == MouseButtons.Left) 
			{
				//if on grid select/deselect
				if (_mouseovercol > 0 & _mouseoverrow > 0) 
				{
					//if CONTROL pressed don't deselect all squares
					if ((Control.ModifierKeys & Keys.Control) > 0) 
					{
						// Control-click toggles just this square and keeps the rest of the
						// selection.
						AdvSquare sqp = _squers[_mouseovercol-1, _mouseoverrow-1];
						sqp.IsSelected = !sqp.IsSelected;
					} 
					else if ((Control.ModifierKeys & Keys.Shift) > 0) 
					{
						//SELECT ALL FROM-TO SQUARE
						
						//if bigger then corrent columns assing to last number
						if (_lastselectedcol > _columns) _lastselectedcol = _columns;
						//if bigger then corrent rows assing to last number
						if (_lastselectedrow > _rows) _lastselectedrow = _rows;


						// Shift-click selects the rectangle between the anchor square from the
						// last click and this one; the anchor is first clamped to the grid, which
						// may have shrunk. The four branches order the corners for SelectFromTo or
						// SelectFromToDesc. For example, anchor (5,2) and click (3,4) is the
						// up-right case, so SelectFromToDesc walks columns 5 down to 3 and rows 4
						// down to 2. Equal columns or rows fall into the first two branches.
						if (_lastselectedcol != 0)
						{
							//NORMAL mode   ><
							if(_mouseovercol <= _lastselectedcol && _mouseoverrow <= _lastselectedrow) 
								SelectFromTo(_mouseovercol, _mouseoverrow, _lastselectedcol, _lastselectedrow);
							//DOWN-RIGHT
							else if (_mouseovercol >= _lastselectedcol && _mouseoverrow >= _lastselectedrow) 
								SelectFromTo(_lastselectedcol, _lastselectedrow, _mouseovercol, _mouseoverrow);
							//UP-RIGHT
							else if (_mouseovercol <= _lastselectedcol && _mouseoverrow >= _lastselectedrow) 
								SelectFromToDesc(_mouseovercol, _mouseoverrow, _lastselectedcol, _lastselectedrow);
							//DOWN-LEFT
							else if (_mouseovercol >= _lastselectedcol && _mouseoverrow <= _lastselectedrow) 
								SelectFromToDesc(_lastselectedcol, _lastselectedrow, _mouseovercol, _mouseoverrow);
						}
					} 
					else 
					{
						// A plain click clears the selection and then toggles the clicked square,
						// so the square always ends up selected.
						DeselectAll();
						AdvSquare sq = _squers[_mouseovercol-1, _mouseoverrow-1];
						sq.IsSelected = !sq.IsSelected;
					}
					
					//remember selected col:row
					AdvSquare sqx = _squers[_mouseovercol-1, _mouseoverrow-1];
					// The clicked square becomes the anchor for a later shift-click only if it
					// ended up selected; 0 means no anchor.
					if (!sqx.IsSelected) 
					{
						_lastselectedcol = 0;
						_lastselectedrow = 0;
					} 
					else 
					{
						_lastselectedcol = _mouseovercol;
						_lastselectedrow = _mouseoverrow;
					}
				} 
				else 
				{
					//deselect all squares
					DeselectAll();
				}
				
				//trigered selectedcounter event
				OnSquaresSelected(0);

				//redraw
				Invalidate();
			} 
			else if (e.Button == MouseButtons.Right) 
			{
				// Right clicks go to RightMouseClick listeners without changing the selection.
				OnMouseRightClick(e);
			}
		}
		
		public int GetSquareXPos(int col)
		{
			// Client x of a 1-based column's left edge, including scroll offset and spacing. The
			// value is valid once a paint has run Recalculate.
			col--;
			return _positionx + (col * (_horverpixels + _betweenoffset));
		}
		public int GetSquareYPos(int row)
		{
			row--;
			return _positiony + (row * (_horverpixels + _betweenoffset));
		}
		
		//used in grouping and also in SelectionInfo of BuilderForm
		public int SelectedCount()
		{
			// Besides counting selected squares, refreshes _notfreesquares with the number of
			// squares holding an image, which Save and NotFreeSquaresCount read.
			int	nSelectedCount = 0;
			_notfreesquares = 0;
			
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0;j <= _squers.GetUpperBound(1);j++) 
				{
					AdvSquare cell = _squers[i,j];
					if (cell.IsSelected) 
					{
						nSelectedCount++;
					}
					if (cell.HaveImage) 
					{
						_notfreesquares++;
					}
				}
			}
			return nSelectedCount;
		}
		
		public int AddImage(string imagefilename)
		{
			// Takes the next image id even if loading then fails; a reused slot keeps its AdvImage
			// object and gets the new file. Returns the id, or -3 after telling the user when the
			// Bitmap constructor throws.
			int newimageid = GetNextImageID;
			AdvImage img = _images[newimageid];
			if (img == null) 
			{
				img = new AdvImage();
				_images[newimageid] = img;
			}
			try
			{
				img.ImageFileName = imagefilename;
				img.Image = new Bitmap(imagefilename);
			}
			catch 
			{
				MessageBox.Show("Image cannot be loaded. It is possible that image is in worng format!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return -3;
			}
			
			return newimageid;
		}

		public void ImportToSquares()
		{
			//detect squares and groups
			Point squaredepends = AreOnlyEmptySquares();
			// Refuses when any selected square already belongs to a group, and names the first
			// such square.
			if (squaredepends.X > -1)
			{
				MessageBox.Show(string.Format("Col:{0} Row:{1} is alredy taken!", squaredepends.X, squaredepends.Y), "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			//selection bounds
			Point topleft = GetSelectionTopLeftSquare();
			// The bounding box of the selection; an X of 0 below means nothing is selected.
			Point bottomright = GetSelectionBottomRightSquare();
			
			//check if some squares are selected
			if (topleft.X == 0)
			{
				MessageBox.Show(this, "You must select squares where you want to import picture!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			//image file
			string filename;
			CDLGImportImage cdlg = new CDLGImportImage("Insert Image", "&Insert");

			if (cdlg.ShowDialog(this) != DialogResult.OK) 
			{
				cdlg.Dispose();
				cdlg = null;
				return;
			}
			
			filename = cdlg.FileName;			
			//cleanup
			cdlg.Dispose();
			cdlg = null;

			//fill and save 
			int newimageid = AddImage(filename);
			
			// Takes a new group id, with a fresh AdvInfo, for the picture.
			int newgroupid = GetNextFreeGroupID;
			
			if (newimageid == -3) return;
			IsDirty = true;
			
			// x and y are the pixel offsets into the picture for the current column and row of the
			// bounding box. They advance for every box cell, selected or not, so the picture keeps
			// its layout across unselected holes. Example: box columns 3 to 5 and rows 2 to 3 with
			// _pixelsinline 10 give square (4,3) the offset (10,10).
			int x = 0;
			int y = 0;

			//save for undo
			SaveForUndo(false, "Insert Image");

			//now fill
			for(int col = topleft.X; col <= bottomright.X; col++)
			{
				y = 0;
				for(int row = topleft.Y; row <= bottomright.Y; row++)
				{
					AdvSquare sqinner = _squers[col-1,row-1];
					if (sqinner.IsSelected) 
					{
						sqinner.ImageID = newimageid;
						sqinner.ImagePoint =  new Point(x,y);
						sqinner.HaveImage = true;
						sqinner.GroupID = newgroupid;
						_info[newgroupid].GroupName = "Group" + newgroupid.ToString();
					}
					y += _pixelsinline;
				}
				x += _pixelsinline;
			}
			Invalidate();
		}

		//deselect all squares in grid
		public void DeselectAll()
		{
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					_squers[col, row].IsSelected = false;
				}
			}
		}

		//select items from to
		public void SelectFromTo(int col1, int row1, int col2, int row2)
		{
			Point s1a = new Point(col1, row1);
			Point s2b = new Point(col2, row2);
			// Inclusive 1-based rectangle with col1 <= col2 and row1 <= row2; otherwise the loops
			// run zero times.
			for (int i = s1a.X; i <= s2b.X; i++) 
			{
				for (int j = s1a.Y; j <= s2b.Y; j++) 
				{
					AdvSquare cell = _squers[i-1,j-1];
					cell.IsSelected = true;
				}
			}
		}

		private void SelectFromToDesc(int col1, int row1, int col2, int row2)
		{
			Point s1a = new Point(col1, row1);
			Point s2b = new Point(col2, row2);
			// Walks columns from col2 down to col1 and rows from row1 down to row2. This covers
			// the rectangle when col1 <= col2 and row1 >= row2, which is the case MouseDown passes
			// in.
			for (int i = s2b.X; i >= s1a.X; i--) 
			{
				for (int j = s1a.Y; j >= s2b.Y; j--) 
				{
					AdvSquare cell = _squers[i-1,j-1];
					cell.IsSelected = true;
				}
			}
		}

		public Point GetFirstSelectedLeft()
		{
			// Scans column by column, so the result has the smallest selected column; its row is
			// just the first selected row in that column. Returns 1-based numbers, or (0,0) when
			// nothing is selected.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					if (_squers[i,j].IsSelected) return new Point(i+1,j+1);
				}
			}	
			return new Point(0,0);
		}
		
		public Point GetFirstSelectedTop()
		{
			// Row-first scan, so the result's Y is the smallest selected row.
			for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
			{
				for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
				{
					if (_squers[i,j].IsSelected) return new Point(i+1,j+1);
				}
			}
			return new Point(0,0);
		}
		
		public Point GetLastSelectedRight()
		{
			// Reverse column scan, so X is the largest selected column.
			for (int i = _squers.GetUpperBound(0); i >= 0 ; i--) 
			{
				for (int j = _squers.GetUpperBound(1); j >= 0; j--) 
				{
					if (_squers[i,j].IsSelected) return new Point(i+1,j+1);
				}
			}
			return new Point(0,0);
		}
	
		public Point GetLastSelectedBottom()
		{
			// Reverse row scan, so Y is the largest selected row.
			for (int j = _squers.GetUpperBound(1); j >= 0; j--) 
			{
				for (int i = _squers.GetUpperBound(0); i >= 0; i--) 
				{
					if (_squers[i,j].IsSelected) return new Point(i+1,j+1);
				}
			}
			return new Point(0,0);
		}
	
		//Get information about first selected left square (3, 2) for example
		public Point GetSelectionTopLeftSquare()
		{
			// Combines the smallest selected column with the smallest selected row, giving the
			// bounding box corner, which need not itself be selected. Example: squares (2,3) and
			// (4,1) selected give (2,1).
			Point a = GetFirstSelectedLeft();
			Point b = GetFirstSelectedTop();
			if (a.X == 0 || b.X == 0) 
			{
				return new Point(0,0);
			}
			return new Point(a.X, b.Y);
		}

		//Get information about last selected right square (3, 2) for example
		public Point GetSelectionBottomRightSquare()
		{
			// Same for the far corner; with the example above, the result is (4,3).
			Point a = GetLastSelectedRight();
			Point b = GetLastSelectedBottom();
			if (a.X == 0 | b.X == 0) 
			{
				return new Point(0,0);
			}
			return new Point(a.X, b.Y);
		}

		//Used for new Grid -  cols or rows, Load from file
		private void InternalDestroyAllSquares()
		{
			// Disposes and nulls every slot of the current array.
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					if (_squers[col, row] != null) 
					{
						_squers[col, row].Dispose();
						_squers[col, row] = null; 
					}
				}
			}
		}
		//Used for new Grid - explicitly destroy image array
		private void InternalDestroyAllAdvImages()
		{
			for(int i = 0; i <= _images.GetUpperBound(0); i++)
			{
				AdvImage img = _images[i];
				if (img != null) 
				{
					img.Dispose();
					img = null;
					_images[i] = null; 
				}
			}
		}
		//Used for new Grid - explicitly destroy info array
		private void InternalDestroyAllInfos()
		{
			for(int i = 0; i <= _info.GetUpperBound(0); i++)
			{
				AdvInfo inf = _info[i];
				if (inf != null) 
				{
					inf = null;
					_info[i] = null; 
				}
			}
		}
		
		private void LoadDefaultProperties()
		{
			
			
			// Resets colours, spacing and background settings for a new grid, then rebuilds the
			// brushes so the new border colour takes effect.
			_gridbordercolor = Color.FromArgb(160, 160, 160);
			this.BackColor = Color.FromArgb(232, 232, 232);
			_spacebetweensquares = 0;

			BIFileName = "";
			BIPosition = 0;
			BiTransColor = Color.White;
			BIOpacity = 50;
			BITransColorSet = false;
			RecreatePB();
		}



		public void CreateNew(int cols, int rows)
		{
			// Resets all project state for an empty cols by rows grid: counters, anchor, zoom 2,
			// default properties, the square, image and info arrays, and both undo stacks. Every
			// square is created here, so right after this call no slot of _squers is null. Open
			// relies on the counter reset to give the k-th loaded group the id k.
			_bmpdontexist = (Bitmap)ilres.Images[0];
			_filename = UNDEF_FN;
			_lastimageid = 0;
			_globalgroup = 0;
			_lastselectedcol = 0;
			_lastselectedrow = 0;
			
			_zoom = 2;
			
			//start squares
			_columns = cols;
			_rows = rows;
			LoadDefaultProperties();

			//delete all squares
			InternalDestroyAllSquares();
			//explicitly destroy image array
			InternalDestroyAllAdvImages();
			//explicitly destroy info array
			InternalDestroyAllInfos();
			
			//recreate squers array
			_squers = new AdvSquare[_columns, _rows];
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					_squers[col, row] = new AdvSquare();
				}
			}

			_undo.Clear();
			_undo = null;
			_redo.Clear();
			_redo = null;
			_undo = new ObjectBackup();
			_redo = new ObjectBackup();
			// A new grid counts as unsaved.
			_isdirty = true;
			Invalidate();
		}

		//Deletes all square
		//used from EDIT | DELETE main menu
		public void DeleteSelected()
		{
			// Selected squares that hold an image are replaced by fresh empty squares; selected
			// empty squares keep their state, selection included.
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					AdvSquare cell = _squers[col, row];
					if (cell.IsSelected & cell.HaveImage) 
					{
						cell.Dispose();
						cell = null;
						cell = new AdvSquare();
						_squers[col, row] = cell;
					}
				}
			}
			Invalidate();
		}

		public AdvSquare GetSquare(int col, int row)
		{
			col--;
			row--;
			// Takes 1-based numbers. Zero gives null, and so does an out-of-range value, through
			// the caught index exception.
			if (col == -1) return null;
			if (row == -1) return null;
			try
			{
				return _squers[col, row];
			}
			catch
			{
				return null;
			}
		}

		public AdvImage GetImageByGroup(int groupid)
		{
			if (groupid == -1) return null;
			// Indexes the image array directly with the group id; -1 gives null.
			return _images[groupid];
		}

		public AdvInfo GetInfoByGroup(int groupid)
		{
			if (groupid == -1) return null;
			return _info[groupid];
		}

		public int GetNextFreeGroupID
		{
			get
			{
				// Every read of this property takes a new id and overwrites that slot of _info
				// with an empty AdvInfo, so reading it just to inspect it uses up ids. After
				// CreateNew the first id is 1.
				_globalgroup++;
				_info[_globalgroup] = new AdvInfo();
				Console.WriteLine("GRPID: " + _globalgroup.ToString());
				return _globalgroup;
			}
		}
 
		
		private int GetNextImageID
		{
			get
			{
				// Each read advances the counter; the first id after CreateNew is 1.
				_lastimageid++;
				Console.WriteLine("IMGID: " + _lastimageid.ToString());
				return _lastimageid;
			}
		}
		
		//Checks if there is selected some square that already has an image
		//Last squares test
		private Point AreOnlyEmptySquares()
		{
			// Treats GroupID -1 as ungrouped. Returns the 1-based position of the first selected
			// square that is in a group, or (-1,-1) when none is.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare spt = _squers[i,j];
					if (spt.IsSelected && spt.GroupID != -1) return new Point(i+1,j+1);
				}
			}
			return new Point(-1, -1);
		}

		//Checks if there is selected some square that already has an image
		//All Selected squares test
		private Point IsAllForGroupingOk()
		{
			// A positive X is the first selected square whose group differs from an earlier
			// selected one. X of -1 with Y holding a group id means every grouped selected square
			// shares that group, and (-1,-1) means none is grouped. Example: selected squares in
			// groups 4, -1 and 4 give (-1,4). The value -2 marks no group seen yet.
			int freeg = -2;
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare spt = _squers[i,j];
					if (spt.IsSelected && spt.GroupID != -1) 
					{
						if (freeg == -2) {
							freeg = spt.GroupID;
						} else if (spt.GroupID != freeg) 
						{
							return new Point(i+1,j+1);
						}
					}
				}
			}
			if (freeg != -2) return new Point(-1,freeg);
			return new Point(-1,-1);
		}

		//get first square that is already inside group
		private AdvSquare GetFirstFilledInGroup()
		{
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare spt = _squers[i,j];
					if (spt.IsSelected & spt.GroupID != -1) 
					{
					}
				}
			}
			
			return null;
		}


		public string ColorToString(Color clr)
		{
			// Named colours are written by name, others as the signed ARGB integer, so
			// Color.FromArgb(160, 160, 160) becomes i:-6250336. StringToColor reverses both forms.
			if (clr.IsNamedColor) 
			{
				return "n:" + clr.Name;
			}
			else 
			{
				return "i:" + clr.ToArgb().ToString();
			}
		}

		public Color StringToColor(string clr)
		{
			// Anything without the n: prefix is parsed as an integer after removing i:, so
			// malformed text throws FormatException.
			if (clr.StartsWith("n:")) 
			{
				return Color.FromName(clr.Replace("n:", ""));
			} 
			else 
			{
				return Color.FromArgb(Int32.Parse(clr.Replace("i:", "")));
			}
		}

		public bool Save(string filename)
		{
			FileStream fs = null;
			try 
			{
				// A doubled backslash is folded to one, so paths built by joining pieces still
				// open; a leading one (a network share) stays.
				filename = filename.Substring(0, 1) + filename.Substring(1).Replace("\\\\", "\\");
				// The path is stored even before the write succeeds; the catch block resets it to
				// UNDEF_FN.
				_filename = filename;
				//correct nr free squares
				SelectedCount();
				
				// Parallel lists: usedids holds each group id once, and imageids holds the image
				// id of the first square seen in that group.
				ArrayList usedids = new ArrayList();
				ArrayList imageids = new ArrayList();

				// FileMode.Create truncates an existing project file.
				fs = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
				XmlTextWriter tw = new XmlTextWriter(fs, Encoding.UTF8);
				tw.Formatting = Formatting.Indented;
				tw.WriteStartDocument(true);
				tw.WriteStartElement("pixeladsgrid");
				tw.WriteAttributeString("version", "1.0.");
				
				//info block
				tw.WriteStartElement("info");
				tw.WriteAttributeString("columns", _columns.ToString());
				tw.WriteAttributeString("rows", _rows.ToString());
				// Free squares are the total minus those holding an image, as refreshed by
				// SelectedCount above.
				tw.WriteAttributeString("freesquares", ((_columns * _rows) - _notfreesquares).ToString() );
				tw.WriteAttributeString("lastzoom", _zoom.ToString());
				tw.WriteEndElement();

				tw.WriteStartElement("properties");
				tw.WriteAttributeString("backcolor", ColorToString(this.BackColor));
				tw.WriteAttributeString("bordercolor", ColorToString(_gridbordercolor));
				tw.WriteAttributeString("spacing", _spacebetweensquares.ToString());
				tw.WriteEndElement();

				//background image
				tw.WriteStartElement("background_image");
				tw.WriteAttributeString("filename", BIFileName);
				tw.WriteAttributeString("opacity", BIOpacity.ToString());
				tw.WriteAttributeString("position", BIPosition.ToString());
				tw.WriteAttributeString("trans_color", ColorToString(BiTransColor));
				tw.WriteAttributeString("tc_set", BITransColorSet.ToString());
				tw.WriteEndElement();

				//start squares
				tw.WriteStartElement("squares");

				for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
				{
					for (int j = 0;j <= _squers.GetUpperBound(1);j++) 
					{
						AdvSquare cell = _squers[i,j];
						if (cell.HaveImage) 
						{
							// Each group id goes into the groups section once, with its image,
							// however many squares share it. For example, a 3x2 imported picture
							// gives six square elements and one group element.
							if (!usedids.Contains(cell.GroupID)) 
							{
								usedids.Add(cell.GroupID);
								imageids.Add(cell.ImageID);
							}
							
							// Only squares with an image are written; Open rebuilds the rest as
							// empty squares.
							tw.WriteStartElement("square");
							tw.WriteAttributeString("col", (i+1).ToString());
							tw.WriteAttributeString("row", (j+1).ToString());
							tw.WriteAttributeString("pntx", cell.ImagePoint.X.ToString());
							tw.WriteAttributeString("pnty", cell.ImagePoint.Y.ToString());
							tw.WriteAttributeString("himg", cell.HaveImage.ToString());
							tw.WriteAttributeString("grid", cell.GroupID.ToString());
							tw.WriteEndElement();
						}
					}
				}
				tw.WriteEndElement();

				//start groups
				tw.WriteStartElement("groups");
				// One group element per distinct id, carrying the image file name from the first
				// square of that group.
				for (int i = 0; i < usedids.Count; i++) 
				{
					int usedid = (int)usedids[i];
					AdvImage img = _images[(int)imageids[i]];
					AdvInfo info = _info[usedid];
					tw.WriteStartElement("group");
					tw.WriteAttributeString("id", usedid.ToString());
					tw.WriteAttributeString("name", info.GroupName);
					tw.WriteAttributeString("imgfn", img.ImageFileName);
					tw.WriteAttributeString("url", info.URL);
					tw.WriteAttributeString("ttp", info.ToolTip);
					tw.WriteEndElement();
				}
				tw.WriteEndElement();
				//end groups
				
				//close pixeladsgrid
				tw.WriteEndElement();
				
				
				
				tw.Flush();
				tw.Close();
				fs.Close();
				fs = null;
				// Only a complete write clears the dirty flag and reports the file for the recent
				// list.
				IsDirty = false;
				OnSaveToRecentProjects(filename);
				return true;
			} 
			catch(Exception err)
			{
				try 
				{
					// On failure the half-written file is closed and deleted, and _filename goes
					// back to UNDEF_FN, so IsFileNameSet is false again.
					if (fs != null) fs.Close();
					if(File.Exists(_filename)) File.Delete(_filename);
				} 
				catch 
				{
					//doesnt matter
				}
				
				_filename = UNDEF_FN;
				MessageBox.Show(err.Message, "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
		}

		public bool Open(string filename)
		{
			try
			{
				Hashtable usedids = new Hashtable();
				
				//create new doc
				XmlDocument doc = new XmlDocument();
				// With no resolver, loading does not fetch external DTDs or entities referenced by
				// the file.
				doc.XmlResolver = null;
				
				//load it
				doc.Load(filename);

				//get parts
				XmlNode info = doc.SelectSingleNode("pixeladsgrid/info");
				XmlNode props = doc.SelectSingleNode("pixeladsgrid/properties");
				XmlNode bgimage = doc.SelectSingleNode("pixeladsgrid/background_image");
				XmlNode xmlnode = doc.SelectSingleNode("pixeladsgrid/squares");
				XmlNode groupnodes = doc.SelectSingleNode("pixeladsgrid/groups");

				//get info part
				_columns = int.Parse(GetAttribute(info, "columns"));
				_rows = int.Parse(GetAttribute(info, "rows"));

				//create new things and recreate squers
				CreateNew(_columns, _rows);
				
				
				// CreateNew set zoom 2 and the default properties; the file's values now override
				// them, and zoom 2 is kept when lastzoom is absent.
				if (info.Attributes["lastzoom"] == null) 
				{
					_zoom = 2;
				} 
				else 
				{
					_zoom = int.Parse(GetAttribute(info, "lastzoom"));
				}

				_filename = filename;				
				
				//get background image props
				BIFileName = GetAttribute(bgimage, "filename");
				BIOpacity = int.Parse(GetAttribute(bgimage, "opacity"));
				BIPosition = int.Parse(GetAttribute(bgimage, "position"));
				BiTransColor = StringToColor(GetAttribute(bgimage, "trans_color"));
				BITransColorSet = bool.Parse(GetAttribute(bgimage, "tc_set"));
				
				//get props
				this.BackColor = StringToColor(GetAttribute(props, "backcolor"));
				_gridbordercolor = StringToColor(GetAttribute(props, "bordercolor"));
				_spacebetweensquares = int.Parse(GetAttribute(props, "spacing"));

				
				foreach (XmlNode s in groupnodes.SelectNodes("group")) 
				{
					// Renumbers the group ids from the file. After CreateNew both counters are 0
					// and each group takes one id of each kind, so the k-th group gets group id k
					// and image id k, and usedids maps the stored id to k. Example: groups stored
					// as 7 and 12 become 1 and 2.
					int newgroupid = GetNextFreeGroupID;
					int newimageid = GetNextImageID;
						
					int stayid = int.Parse(GetAttribute(s, "id"));
					
					AdvImage img = new AdvImage();
					img.ImageFileName = GetAttribute(s, "imgfn");
					try 
					{
						// A picture that cannot be read leaves Image null, which the painters show
						// as the placeholder.
						img.Image = new Bitmap(img.ImageFileName);
					} 
					catch 
					{
					}
					
					AdvInfo information = new AdvInfo();
					information.GroupName  = GetAttribute(s, "name");
					information.URL = GetAttribute(s, "url");
					information.ToolTip = GetAttribute(s, "ttp");

					usedids.Add(stayid, newgroupid);
					_images[newimageid] = img;
					_info[newgroupid] = information;
				}
				
				foreach (XmlNode n in xmlnode.SelectNodes("square")) 
				{
					
					int col = int.Parse(GetAttribute(n, "col")) - 1;
					int row = int.Parse(GetAttribute(n, "row")) - 1;
					if (col == 8) 
					{
						Console.WriteLine("");
					}
					int groupid = int.Parse(GetAttribute(n, "grid"));
					AdvSquare sq = new AdvSquare();
					// Looks up the renumbered group. A square naming a group absent from the
					// groups section unboxes null, throws, and fails the whole load. ImageID
					// equals GroupID because of the lockstep numbering above.
					sq.GroupID = (int)usedids[groupid];
					sq.ImageID = sq.GroupID;
					sq.HaveImage = Boolean.Parse(GetAttribute(n, "himg"));
					sq.IsSelected = false;
					int x = int.Parse(GetAttribute(n, "pntx"));
					int y = int.Parse(GetAttribute(n, "pnty"));
					
					sq.ImagePoint =  new Point(x,y);
					_squers[col, row] = sq;
				}
				RecreatePB();
				Invalidate();
				// An opened file counts as clean, and it is reported for the recent list.
				IsDirty = false;
				OnSaveToRecentProjects(filename);
				return true;
			} 
			catch (Exception err)
			{
				//empty 15x25
				CreateNew(15, 25);
				MessageBox.Show(err.Message, "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return false;
			}
		}

		//get node attribute value - used in OpenGrid
		private string GetAttribute(XmlNode node, string attrname)
		{
			// Throws NullReferenceException when the attribute is absent; callers rely on Open's
			// catch.
			XmlAttribute attr = node.Attributes[attrname];
			return attr.Value;
		}
				
		public void GroupAllSelected()
		{
			//count selected
			int selcount = SelectedCount();
			// Grouping needs at least two selected squares.
			if (selcount <= 1)
			{
				MessageBox.Show("You must select more then one square in order to use squares grouping!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			//detect squares and groups
			Point squaredepends = IsAllForGroupingOk();
			if (squaredepends.X > -1)
			{
				MessageBox.Show(string.Format("Col:{0} Row:{1} alredy belongs to other group!", squaredepends.X, squaredepends.Y), "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}
			
			int newgroupid;
			// Reuses the single existing group of the selection, or takes a new id when no
			// selected square is grouped.
			if (squaredepends.Y == -1) 
			{
				newgroupid = GetNextFreeGroupID;
			} 
			else 
			{
				newgroupid = squaredepends.Y;
			}

			AdvSquare random = GetFirstFilledInGroup();

			// Only GroupID changes; pictures and offsets stay as they were.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0;j <= _squers.GetUpperBound(1);j++) 
				{
					AdvSquare sqg = _squers[i,j];
					if (sqg.IsSelected) 
					{
						sqg.GroupID = newgroupid;
					}
				}
			}
		}

		//manage changes, to true - manage itself
		public void SaveForUndo(bool special, string reason)
		{
			// DoRedo passes true to keep the redo history; a normal edit passes false and so
			// discards it. Each square goes through Clone. The grid size is stored with the
			// snapshot because undo can restore a grid of a different size.
			if (!special) _redo.Clear();
			OBDef objdef = new OBDef();
			objdef.Squares = new AdvSquare[_columns, _rows];
			objdef.Columns = _columns;
			objdef.Rows = _rows;
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					objdef.Squares[i,j] = (AdvSquare)_squers[i,j].Clone();
				}
			}
			objdef.LastSelCol = SelectedCol;
			objdef.LastSelRow = SelectedRow;
			objdef.ActionText = reason;
			objdef.BackupType = BUType.Squares;
			_undo.AddToBackup(objdef);
			IsDirty = true;
		}
		public void SaveForRedo(string reason)
		{
			// Takes the same snapshot as SaveForUndo and pushes it onto the redo stack without
			// clearing anything.
			OBDef objdef = new OBDef();
			objdef.Squares = new AdvSquare[_columns, _rows];
			objdef.Columns = _columns;
			objdef.Rows = _rows;
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					objdef.Squares[i,j] = (AdvSquare)_squers[i,j].Clone();
				}
			}
			objdef.LastSelCol = SelectedCol;
			objdef.LastSelRow = SelectedRow;
			objdef.ActionText = reason;
			objdef.BackupType = BUType.Squares;
			_redo.AddToBackup(objdef);
			IsDirty = true;
		}
		public void SaveForUndoInfoText(bool special)
		{
			if (!special) _redo.Clear();
			OBDef objdef = new OBDef();
			objdef.BackupType = BUType.InfoText;
			objdef.ActionText = "Square Info Values Change";
			// Snapshots the whole _info array slot by slot through Clone, keeping null slots null.
			objdef.Info = new AdvInfo[_info.Length];
			for (int i = 0; i < _info.Length; i++) 
			{
				if (_info[i] != null) objdef.Info[i] = (AdvInfo)_info[i].Clone();
			}
			_undo.AddToBackup(objdef);
			IsDirty = true;
			Console.WriteLine("UNDO COUNT: " + _undo.Count.ToString());
			Console.WriteLine("REDO COUNT: " + _redo.Count.ToString());
		}
		public void SaveForRedoInfoText()
		{
			OBDef objdef = new OBDef();
			objdef.BackupType = BUType.InfoText;
			objdef.ActionText = "Square Info Values Change";
			objdef.Info = new AdvInfo[_info.Length];
			for (int i = 0; i < _info.Length; i++) 
			{
				if (_info[i] != null) objdef.Info[i] = (AdvInfo)_info[i].Clone();
			}
			_redo.AddToBackup(objdef);
			IsDirty = true;
			Console.WriteLine("UNDO COUNT: " + _undo.Count.ToString());
			Console.WriteLine("REDO COUNT: " + _redo.Count.ToString());
		}

		//MISC PROPERTIES
		//Save for undo in build helper class
		public void SaveForUndoProps(bool special, OBDef objdef)
		{
			_undo.AddToBackup(objdef);
			IsDirty = true;
		}
		//Save for redo in buildhelper class
		public void SaveForRedoProps(OBDef objdef)
		{
			_redo.AddToBackup(objdef);
			IsDirty = true;
		}


		public BUType DoUndo()
		{
			// Takes the last undo entry. Before applying it, pushes the current state of the same
			// kind onto the redo stack under the same action text, so DoRedo can return to it.
			// Squares snapshots replace the array and grid size and clear the shift anchor.
			// Properties snapshots go through the GetPropertiesForBU and RestoreProperties events,
			// and InfoText snapshots replace _info.
			OBDef objdef = _undo.GetLast();
			if (objdef.BackupType == BUType.Squares) 
			{
				SaveForRedo(objdef.ActionText);
				if (objdef != null) 
				{
					_squers = objdef.Squares;
					_columns = objdef.Columns;
					_rows = objdef.Rows;
					_lastselectedcol = 0;
					_lastselectedrow = 0;
				}
			} 
				//**** MISC ****
			else if (objdef.BackupType == BUType.Properties) 
			{
				OBDef newobjdef = new OBDef();
				OnGetPropertiesForBU( ref newobjdef);
				newobjdef.ActionText = objdef.ActionText;
				SaveForRedoProps(newobjdef);
				OnRestoreProperties(objdef);
			} 
			else if (objdef.BackupType == BUType.InfoText) 
			{
				SaveForRedoInfoText();
				if (objdef != null) 
				{
					_info = objdef.Info;
				}
			}

			IsDirty = true;
			Invalidate();
			return objdef.BackupType;
		}

		public BUType DoRedo()
		{
			OBDef objdef = _redo.GetLast();
			if (objdef.BackupType == BUType.Squares) 
			{
				// Passes true so that taking this undo snapshot keeps the rest of the redo stack.
				SaveForUndo(true, objdef.ActionText);
				if (objdef != null) 
				{
					_squers = objdef.Squares;
					_columns = objdef.Columns;
					_rows = objdef.Rows;
					_lastselectedcol = 0;
					_lastselectedrow = 0;
				}
			} 
			else if (objdef.BackupType == BUType.Properties) 
			{
				OBDef newobjdef = new OBDef();
				OnGetPropertiesForBU( ref newobjdef);
				newobjdef.ActionText = objdef.ActionText;
				SaveForUndoProps(true, newobjdef);
				//MISC PROPS
				OnRestoreProperties(objdef);
			} 
			else if (objdef.BackupType == BUType.InfoText) 
			{
				SaveForUndoInfoText(true);
				if (objdef != null) 
				{
					_info = objdef.Info;
				}
			}

			IsDirty = true;
			Invalidate();
			return objdef.BackupType;
		}
		public bool CanUndo()
		{
			return !_undo.IsBackupEmpty();
		}
		public bool CanRedo()
		{
			return !_redo.IsBackupEmpty();
		}
		public string GetNextUndoReason()
		{
			return _undo.ActionText();
		}
		public string GetNextRedoReason()
		{
			return _redo.ActionText();
		}

		
		//populate with all squares in the project with same group id
		//used in ERROR checking
		public void PopulateWithGroups(ListBoxEx lb, Point square, int groupid)
		{
			// Lists every other square in the group as tab-separated 1-based column and row; the
			// given square, also 1-based, is left out.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare cell = _squers[i,j];
					if (cell.GroupID == groupid && (i != square.X-1 | j != square.Y-1))
					{
						lb.Items.Add("  " + (i+1).ToString() + "\t" + (j+1).ToString());
					}
				}
			}
		}

		//select all squares in same group
		//used in ERROR checking
		public void SelectAllInSameGroup(int groupid)
		{
			// Makes the selection exactly the squares of groupid.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare cell = _squers[i,j];
					if (cell.GroupID == groupid)
					{
						cell.IsSelected = true;
					}
					else 
					{
						cell.IsSelected = false;
					}
				}
			}
			Invalidate();
		}

		//clear all selected squares
		public void ClearAllSelected()
		{
			// Does nothing, and takes no undo snapshot, unless at least one selected square is in
			// a group with id above 0.
			int cnt = SelectedCount();
			if (cnt < 1) return;
			
			bool anygrouped = false;
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare cell = _squers[i,j];
					if (cell.IsSelected & cell.GroupID > 0)
					{
						anygrouped = true;
						break;
					}
				}
				if (anygrouped)
					break;
			}

			if (!anygrouped) 
				return;
			
			//save for undo
			SaveForUndo(false, "Clear Selected Squares");

			// Empties every selected square, grouped or not; the pictures and infos stay in their
			// arrays.
			for (int i = 0; i <= _squers.GetUpperBound(0); i++) 
			{
				for (int j = 0; j <= _squers.GetUpperBound(1); j++) 
				{
					AdvSquare cell = _squers[i,j];
					if (cell.IsSelected)
					{
						cell.HaveImage = false;
						cell.GroupID = -1;
						cell.ImagePoint = new Point(0,0);
					}
				}
			}
			IsDirty = true;
			Invalidate();
		}

		//*** ROWS ***
		
		public void InsertEmptyCol(int count, PixelGridPosition insertat)
		{
			//recreate 
			_columns += count;
			// New array with count more columns. For Left, the first count columns are new and old
			// column c moves to c + count; otherwise old columns keep their index and the new ones
			// are appended. Example: 4 columns plus 2 at the left put old column 0 at index 2.
			AdvSquare[,] newgrid = new AdvSquare[_columns, _rows];
			for(int col = 0; col <= newgrid.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= newgrid.GetUpperBound(1); row++)
				{
					if (insertat == PixelGridPosition.Left) 
					{
						if (col < count) 
						{
							newgrid[col, row] = new AdvSquare();
						} 
						else 
						{
							//reset bounds with new columns
							newgrid[col, row] = _squers[col - count, row];
						}
					} 
					else 
					{
						if (col <= _squers.GetUpperBound(0))
							newgrid[col, row] = _squers[col, row];
						else
							newgrid[col, row] = new AdvSquare();
					}
				}
			}
			InternalDestroyAllSquares();
			_squers = newgrid;
			IsDirty = true;
			Invalidate();
		}

		public void InsertEmptyRow(int count, PixelGridPosition insertat)
		{
			//recreate 
			_rows += count;
			// Rows work the same way; here PixelGridPosition.Left means the new rows go on top.
			AdvSquare[,] newgrid = new AdvSquare[_columns, _rows];
			for(int col = 0; col <= newgrid.GetUpperBound(0); col++)
			{
				for(int row = 0; row <= newgrid.GetUpperBound(1); row++)
				{
					if (insertat == PixelGridPosition.Left) 
					{
						if (row < count) 
						{
							newgrid[col, row] = new AdvSquare();
						} 
						else 
						{
							//reset bounds with new columns
							newgrid[col, row] = _squers[col, row - count];
						}
					} 
					else 
					{
						if (row <= _squers.GetUpperBound(1))
							newgrid[col, row] = _squers[col, row];
						else
							newgrid[col, row] = new AdvSquare();
					}
				}
			}
			InternalDestroyAllSquares();
			_squers = newgrid;
			IsDirty = true;
			Invalidate();
		}

		public void RemoveCols(int from, int to)
		{
			if (_columns == 0 | _rows == 0) return;
			from--;
			to--;
			// from and to are 1-based and inclusive, and kept columns shift left by the number
			// skipped so far. Example: removing columns 2 to 3 of 5 leaves 3 columns, with old
			// indexes 0, 3 and 4 at 0, 1 and 2.
			int removed = to-from+1;
			_columns -= removed;
			AdvSquare[,] newgrid = new AdvSquare[_columns, _rows];
			int skipped = 0;
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				if (col >= from && col <= to) 
				{
					skipped++;
				}
				else 
				{
					for(int row = 0; row <= _squers.GetUpperBound(1); row++)
					{
						newgrid[col-skipped, row] = _squers[col, row];
					}
				}
			}
			InternalDestroyAllSquares();
			_squers = newgrid;
			// Removing every column also zeroes the rows, leaving a 0 by 0 grid that the early
			// return above then guards.
			if (_columns == 0) _rows = 0;
			IsDirty = true;
			Invalidate();
		}

		public void RemoveRows(int from, int to)
		{
			if (_columns == 0 | _rows == 0) return;
			from--;
			to--;
			// Same as RemoveCols, along the row axis.
			int removed = to-from+1;
			_rows -= removed;
			AdvSquare[,] newgrid = new AdvSquare[_columns, _rows];
			int skipped = 0;
			for(int row = 0; row <= _squers.GetUpperBound(1); row++)
			{
				if (row >= from && row <= to) 
				{
					skipped++;
				}
				else 
				{
					for(int col = 0; col <= _squers.GetUpperBound(0); col++)
					{
						newgrid[col, row-skipped] = _squers[col, row];
					}
				}
			}
			InternalDestroyAllSquares();
			_squers = newgrid;
			if (_columns == 0) _rows = 0;
			IsDirty = true;
			Invalidate();
		}

		//handles dirty variable
		public int NotFreeSquaresCount
		{
			get 
			{ 
				return _notfreesquares; 
			}
		}
		public bool IsDirty
		{
			get 
			{
				return _isdirty;
			}
			set 
			{
				_isdirty = value;
			}
		}
		public string FullFileName
		{
			get
			{
				return _filename;
			}
		}
		public string FileName 
		{
			get 
			{
				return Path.GetFileName(_filename);
			}
		}
		public bool IsFileNameSet 
		{
			get 
			{
				// True once the grid has been saved to or opened from a path.
				if (_filename == UNDEF_FN)
					return false;
				else
					return true;	
			}
		}
		public int SelectedCol 
		{
			// Anchor square of the last click, 1-based, or 0 when there is none; stored in undo
			// snapshots.
			get  { return _lastselectedcol; }
		}
		public int SelectedRow 
		{ 
			get { return _lastselectedrow; } 
		}

		public System.Drawing.Color GridBorderColor 
		{
			get 
			{
				return _gridbordercolor;
			}
			set 
			{
				// Compares ARGB values, so a named and an unnamed form of the same colour do not
				// trigger a repaint. A real change rebuilds the pen for the new colour.
				if (value.ToArgb() != _gridbordercolor.ToArgb())
				{
					_gridbordercolor = value;
					_pngridborder  = new System.Drawing.Pen(value, 1.0f);
					Invalidate();
				}
			}
		}

		public System.Drawing.Color SelectionColor 
		{
			get 
			{
				return _selectioncolor;
			}
			set 
			{
				if (value.ToArgb() != _selectioncolor.ToArgb())
				{
					_selectioncolor = value;
					_brselect = new System.Drawing.SolidBrush(Color.FromArgb(50, _selectioncolor));
					Invalidate();
				}
			}
		}

		public System.Drawing.Color RulerBackColor 
		{
			get { return _rulerbackcolor; }
			set 
			{
				if (value.ToArgb() != _rulerbackcolor.ToArgb())
				{
					_rulerbackcolor = value;
					_brrulerback = new System.Drawing.SolidBrush(_rulerbackcolor);
					Invalidate();
				}
			}
		}

		public System.Drawing.Color RulerBorderColor 
		{
			get { return _rulerbordercolor; }
			set 
			{
				if (value.ToArgb() != _rulerbordercolor.ToArgb())
				{
					_rulerbordercolor = value;
					_pnrulerborder = new System.Drawing.Pen(_rulerbordercolor);
					_pnrulerborderdashed = new System.Drawing.Pen(_rulerbordercolor);
					_pnrulerborderdashed.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
					Invalidate();
				}
			}
		}

		public bool ShowGridInDesignMode
		{
			get 
			{
				return _showgridindesign;
			}
			set 
			{ 
				if (value != _showgridindesign) 
				{
					_showgridindesign = value;
					Invalidate(); 
				}
			}
		}
		public int  SpaceBetweenSquares
		{
			get 
			{
				return _spacebetweensquares;
			}
			set 
			{ 
				if (value != _spacebetweensquares) 
				{
					// The on-screen spacing is recomputed from this on the next paint; the export
					// uses it unscaled.
					_spacebetweensquares = value;
					Invalidate(); 
				}
			}
			
		}
		public bool ShowWire 
		{
			get 
			{
				return _showwire;
			}
			set 
			{
				if (value != _showwire) 
				{
					_showwire = value;
					Invalidate();
				}
			}
		}
		public int Columns
		{
			get 
			{
				return _columns;
			}
		}
		public int Rows
		{
			get 
			{
				return _rows;
			}
		}
		
		public void ShowPreview(IWin32Window owner)
		{
			FPreview ffp = new FPreview();
			// Shows the export bitmap without writing any file.
			ffp.pb.Image = GenerateBMP();
			ffp.ShowDialog(owner);
			ffp.Dispose();
			ffp = null;
		}
		
		private ImageCodecInfo GetImageCodec(string mimetype)
		{
			ImageCodecInfo[] codecs = ImageCodecInfo.GetImageEncoders();
			foreach (ImageCodecInfo codec in codecs) 
			{
				// Case-insensitive MIME match among the installed encoders; returns null when none
				// matches.
				if (codec.MimeType.ToLower() == mimetype.ToLower()) 
				{
					return codec;
				}
			}
			return null;
		}

		private string FixPath(string path)
		{
			// Folds doubled backslashes; the sample and snippet paths below append a backslash to
			// a folder path that already ends in one.
			return path.Replace("\\\\", "\\");
		}
		
		public void ExecuteBuild(IWin32Window owner)
		{ 
			// A saved project is required because the output folder is placed beside the project
			// file.
			if (_filename == UNDEF_FN) 
			{
				MessageBox.Show("Project must be saved before it can be builded!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			FBuild fb = new FBuild();

			//for now save HTML is allways checked **
			bool savehtml = true;
			// format is the output combo index: 0 PNG, 1 JPEG, 2 GIF.
			int format = 0;
			int quality = 0;
			bool grayscale = false;
			bool xmlsnippet = false;
			bool xmlsample = false;
			bool xmlopen = false;

			if (fb.ShowDialog(owner) != DialogResult.OK) 
			{
				return;
			} 
			else 
			{
				format = fb.cboOutFormat.SelectedIndex;
				// The dialog gives a compression value, which is turned into JPEG quality below as
				// |compression - 100|, so 30 becomes 70.
				quality = fb.nudCompression.Value;
				grayscale = fb.chkGrayScale.Checked;
				xmlsnippet = fb.chkXmlImplSnippet.Checked;
				xmlsample = fb.chkXmlSample.Checked;
				xmlopen = fb.chkOpenOutput.Checked;
			}
			//reverse values
			quality = Math.Abs(quality-100);

			fb.Dispose();
			fb = null;
			
			int maxx = 0;
			int maxy = 0;

			try 
			{
				//**** BUILD ****
				ArrayList sqInfos = new ArrayList();
				// Builds one image-map rectangle per square that has a picture and group info.
				// maxx and maxy advance for every cell, filled or not, so the coordinates match
				// the exported bitmap. Example: _pixelsinline 10, spacing 1, column index 2 and
				// row index 0 give 22,0,32,10.
				int ccount = 0;
				for(int col = 0; col <= _squers.GetUpperBound(0); col++)
				{
					maxy = 0;
					for(int row = 0; row <= _squers.GetUpperBound(1); row++)
					{
						AdvSquare cell = _squers[col, row];
						if (cell.HaveImage) 
						{
							AdvInfo inf = _info[cell.GroupID];
							if (inf != null) 
							{
								ccount++;
								SqRectInfo x = new SqRectInfo();
								x.Coords = String.Format("{0},{1},{2},{3}", maxx, maxy, maxx + _pixelsinline, maxy + _pixelsinline);
								x.Href = inf.URL;
								x.Title = inf.ToolTip;
								// From the 25th such rectangle on, the link and title are replaced
								// with fixed text.
								if (ccount >= 25) 
								{
									x.Href = "http://demo-version.com";
									x.Title = "This is a DEMO version of a Pixel Ads Builder.\r\nPurchase Pixel Ads Builder to get a full version!";
								}
								sqInfos.Add(x);
							}
						}
						maxy += _pixelsinline + _spacebetweensquares;
					}
					maxx += _pixelsinline + _spacebetweensquares;
				}

				string originalname = Path.GetFileNameWithoutExtension(_filename);
				// Output goes to a _pab_output folder beside the project file, created on demand.
				// pathin ends with a separator so file names can be appended to it.
				string pathin = Path.Combine(Path.GetDirectoryName(_filename), "_pab_output") + Path.DirectorySeparatorChar;
				pathin = pathin.Replace("\\\\", "\\");
				if (!Directory.Exists(pathin)) 
					Directory.CreateDirectory(pathin);
			
				Bitmap fgen = GenerateBMP();
				string tmpfn = pathin + originalname + "_ads";
				
				string rfn = tmpfn;

				// Grayscale quantizing replaces fgen before encoding.
				if (grayscale) 
				{
					GrayscaleQuantizer quan = new GrayscaleQuantizer();
					fgen = quan.Quantize(fgen);
					quan = null;
				}

				//image format
				if (format == 0) //png
				{	
					rfn += ".png";
					fgen.Save(tmpfn + ".png", System.Drawing.Imaging.ImageFormat.Png);
				} 
				else if (format == 1) //jpg
				{
					rfn += ".jpg";
					// JPEG is written through the encoder found by MIME type, with the quality
					// parameter.
					EncoderParameters ep = new EncoderParameters(1);
					ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)quality);
					fgen.Save(tmpfn + ".jpg", GetImageCodec("image/jpeg"), ep);
				} 
				else if (format == 2) //gif
				{
					rfn += ".gif";
					// GIF output is first quantized to a palette (255 colours, 8 bits), then
					// written with the scan-method and version parameters.
					OctreeQuantizer quan = new OctreeQuantizer(255, 8);
					Bitmap newbmp = quan.Quantize(fgen);
					EncoderParameters ep = new EncoderParameters(2);
					ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.ScanMethod, 8L);
					ep.Param[1] = new EncoderParameter(System.Drawing.Imaging.Encoder.Version, 10L);
					newbmp.Save(tmpfn + ".gif", GetImageCodec("image/gif"), ep);
					newbmp.Dispose();
					newbmp = null;
					quan = null;
				}

				//dispose original bitmap
				if (fgen != null) 
				{
					fgen.Dispose();
					fgen = null;
				}

				// Exported bitmap size, using the same formula as GenerateBMP: a gap between
				// squares but none after the last. Example: 4 columns of 10 with spacing 1 give 40
				// + 4 - 1 = 43.
				int bfx = _columns*_pixelsinline + _spacebetweensquares * _columns - _spacebetweensquares;
				int bfy = _rows*_pixelsinline + _spacebetweensquares * _rows - _spacebetweensquares;
				
				FMultiPreview mpp = new FMultiPreview();
				string htmpath = pathin;
				
				//dont run post process
				if (!savehtml) 
				{
					//nothing - just image and xml is created
				} 
				else 
				{
					//build path doest exists = create it
					if(!Directory.Exists(htmpath)) Directory.CreateDirectory(htmpath);

					//create necessary output files

					//xsl stylesheet **********************
					string cxsl = (string)ResHelper.Get(GetType().Assembly, "pixelads.xsl", true, false);
					// The stylesheet text comes from an embedded resource and is written beside
					// the map, which refers to it by name.
					string tpath1 = htmpath + "pixelads.xsl";
					FileStream fsxsl = new FileStream(tpath1, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
					
					StreamWriter sw = new StreamWriter(fsxsl);
					sw.Write(cxsl);
					sw.Close();
					sw = null;
					fsxsl.Close();
					fsxsl = null;
					
					//map file ****************************
					XmlDocument doc = new XmlDocument();
					
					doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", String.Empty));
					// The processing instruction lets a browser render the map XML through
					// pixelads.xsl.
					doc.AppendChild(doc.CreateProcessingInstruction("xml-stylesheet", @"type=""text/xsl"" href=""pixelads.xsl"""));
					XmlNode btop = doc.AppendChild(doc.CreateElement("pixelads"));
			
					XmlAttribute btopver = doc.CreateAttribute("version");
					btopver.Value = "1.0.0";
					btop.Attributes.Append(btopver);
					
					XmlAttribute btopmn = doc.CreateAttribute("mapname");
					btopmn.Value = "map_" + originalname;
					btop.Attributes.Append(btopmn);
					
					XmlAttribute btopmf = doc.CreateAttribute("imagefilename");
					// imagefilename holds only the file name, so the map and the image must stay
					// in the same folder.
					btopmf.Value = Path.GetFileName(rfn);
					btop.Attributes.Append(btopmf);
					

					foreach (SqRectInfo sqi in sqInfos) 
					{
						XmlNode node = btop.AppendChild(doc.CreateElement("area"));
				
						XmlAttribute sqShape = doc.CreateAttribute("shape");
						sqShape.Value = "rect";
						XmlAttribute sqCoords = doc.CreateAttribute("coords");
						sqCoords.Value = sqi.Coords;
						XmlAttribute sqHref = doc.CreateAttribute("href");
						sqHref.Value = sqi.Href;
						XmlAttribute sqTitle = doc.CreateAttribute("title");
						sqTitle.Value = sqi.Title;
				
						node.Attributes.Append(sqShape);
						node.Attributes.Append(sqCoords);
						node.Attributes.Append(sqHref);
						node.Attributes.Append(sqTitle);
					}

					string ttxml = htmpath + originalname + "_map.xml";
					doc.Save(ttxml);
					doc = null;
				
					//postprocess + build new sample exaples
					if (xmlsample) 
					{
						// Sample page: template placeholders such as #src#, #width# and #id# are
						// replaced by the map name, the bitmap size and the project name. The
						// embedded snippet is HTML-encoded and its line breaks turned into br
						// tags, so it shows as text.
						string chtml = (string)ResHelper.Get(GetType().Assembly, "xmlsample.html", true, false);
						chtml = chtml.Replace("#projectname#", originalname + ".xpix");
						chtml = chtml.Replace("#src#", Path.GetFileName(ttxml));
						chtml = chtml.Replace("#width#", bfx.ToString());
						chtml = chtml.Replace("#height#", bfy.ToString());
						chtml = chtml.Replace("#id#", originalname);				
						//canvas
						string hpth1 = htmpath + "\\" + originalname + "_sample.html";
						
						//snipet for greacanvas
						string cmsnip = (string)ResHelper.Get(GetType().Assembly, "framelayer_forhtml.txt", true, false);
						cmsnip = cmsnip.Replace("#src#", Path.GetFileName(ttxml));
						cmsnip = cmsnip.Replace("#width#", bfx.ToString());
						cmsnip = cmsnip.Replace("#height#", bfy.ToString());
						cmsnip = cmsnip.Replace("#id#", originalname);
						cmsnip = HttpUtility.HtmlEncode(cmsnip);
						cmsnip = cmsnip.Replace("\r\n", "<br>");
						chtml = chtml.Replace("#snippet#", cmsnip);
						
						chtml = chtml.Replace("#file1#", Path.GetFileName(rfn));
						chtml = chtml.Replace("#file2#", Path.GetFileName(ttxml));
						chtml = chtml.Replace("#file3#", Path.GetFileName(tpath1));

						//full filenames
						chtml = chtml.Replace("#fullfile1#", htmpath + Path.GetFileName(rfn));
						chtml = chtml.Replace("#fullfile2#", ttxml);
						chtml = chtml.Replace("#fullfile3#", tpath1);

						chtml = chtml.Replace("#fullpathin#", htmpath);


						FileStream fs1 = new FileStream(hpth1, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
						StreamWriter sw1 = new StreamWriter(fs1);
						sw1.Write(chtml);
						sw1.Close();
						sw1 = null;
						fs1.Close();
						fs1 = null;
						
						mpp.AddPage(new FPrvWeb(FixPath(hpth1)), "Sample page");
					}

					//postprocess + build new html
					if (xmlsnippet) 
					{
						// The implementation snippet uses the same placeholders and is written as
						// plain text.
						string cxml = (string)ResHelper.Get(GetType().Assembly, "framelayer.txt", true, false);
						cxml = cxml.Replace("#src#", Path.GetFileName(ttxml));
						cxml = cxml.Replace("#width#", bfx.ToString());
						cxml = cxml.Replace("#height#", bfy.ToString());
						cxml = cxml.Replace("#id#", originalname);
						
						cxml = cxml.Replace("#file1#", Path.GetFileName(rfn));
						cxml = cxml.Replace("#file2#", Path.GetFileName(ttxml));
						cxml = cxml.Replace("#file3#", Path.GetFileName(tpath1));
						cxml = cxml.Replace("#fullpathin#", htmpath);

						string hpth = htmpath + "\\" + originalname + "_snippet.txt";
					
						FileStream fs2 = new FileStream(hpth, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
						StreamWriter sw2 = new StreamWriter(fs2);
						sw2.Write(cxml);
						sw2.Close();
						sw2 = null;
						fs2.Close();
						fs2 = null;
						mpp.AddPage(new FPrvText(FixPath(hpth)), "Implementation snippet");
					}
				}
			
				//MULTI PAGE preview is shown here
				if (xmlopen) 
				{
					// Optionally adds a preview of the output folder itself.
					mpp.AddPage(new FPrvWeb(FixPath(Path.GetDirectoryName(rfn))), "Output folder");
				}

				int pgc = mpp.PageCount;
				try 
				{
					// An error in the preview after a successful build gets its own message,
					// separate from build errors.
					if (pgc > 0)
						mpp.ShowDialog(this.ParentForm);
					
					//cleanup
					mpp.Dispose();
					mpp = null;
				} 
				catch (Exception) 
				{
					MessageBox.Show("All files are builded ok, but error occured in output preview dialog!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}

				// Without preview pages the user only gets a completion message.
				if (pgc == 0) 
				{
					//building is finished
					MessageBox.Show("Finished!", "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			} 
			catch (Exception err) 
			{
				MessageBox.Show(err.Message, "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
			} 
		}
		
		private class SqRectInfo 
		{
			/// <summary>
			/// One image-map area: coords as x1,y1,x2,y2, plus the link and the tooltip title.
			/// </summary>
			public string Coords;
			public string Href;
			public string Title;
		}

		private void CopyFileToPath(string filename, string path)
		{
			File.Copy(filename, path + Path.GetFileName(filename), true);
		}
		
		private bool SaveOutputImage()
		{
			return true;
		}

		/// <summary>
		/// Reads the background picture as a 32-bit copy: under Mono, a picture read from a 24-bit
		/// file is drawn by no PictureBox and left opaque by MakeTransparent.
		/// </summary>
		public static Bitmap LoadBackgroundImage(string filename)
		{
			Bitmap loaded = new Bitmap(filename);
			Bitmap copy = new Bitmap(loaded);
			loaded.Dispose();
			return copy;
		}

		/// <summary>
		/// Renders the grid at 1:1 for export: back colour, optional background picture, then each
		/// square's slice, with empty squares outlined. Size example: 4 columns and 3 rows of 10
		/// pixels with spacing 1 give 43 by 32.
		/// </summary>
		private Bitmap GenerateBMP()
		{
			//create bitmap
			int bmpx = _columns*_pixelsinline + _spacebetweensquares * _columns - _spacebetweensquares;
			int bmpy = _rows*_pixelsinline + _spacebetweensquares * _rows - _spacebetweensquares;
			
			//create bmp file
			Bitmap bmp = new Bitmap(bmpx, bmpy);
			
			//get graphics context
			Graphics dc = Graphics.FromImage(bmp);
			dc.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
			
			//fill with back color
			dc.Clear(BackColor);

			//background image
			try 
			{
				// Any failure here, such as an unreadable file, is swallowed and leaves only the
				// back colour.
				if (BIFileName.Length > 0) 
				{
					ColorMatrix cm = new ColorMatrix();
					// Matrix33 scales alpha, so BIOpacity 50 draws the picture at half opacity.
					cm.Matrix33 = BIOpacity / 100f;
					ImageAttributes att = new ImageAttributes();
					att.SetColorMatrix(cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
					Bitmap bi = LoadBackgroundImage(BIFileName);
					if (BITransColorSet) bi.MakeTransparent(BiTransColor);
					
					// Centre example: a 43-pixel bitmap and a 20-pixel picture give posx 21 - 10 =
					// 11.
					if (BIPosition == 0) //CENTER
					{
						//center
						int posx = (bmpx / 2) - (bi.Width / 2);
						int posy = (bmpy / 2) - (bi.Height / 2);
						dc.DrawImage(bi, new Rectangle(posx, posy, bi.Width, bi.Height), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					else if (BIPosition == 1) //TOPLEFT
					{
						dc.DrawImage(bi, new Rectangle(0, 0, bi.Width, bi.Height), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					else if (BIPosition == 2) // TOPRIGHT
					{
						int x = bmpx-bi.Width;
						dc.DrawImage(bi, new Rectangle(x, 0, bi.Width, bi.Height), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					else if (BIPosition == 3) // BOTTOMLEFT
					{
						int y = bmpy-bi.Height;
						dc.DrawImage(bi, new Rectangle(0, y, bi.Width, bi.Height), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					else if (BIPosition == 4) //BOTTOMRIGHT
					{
						int x = bmpx-bi.Width;
						int y = bmpy-bi.Height;
						dc.DrawImage(bi, new Rectangle(x, y, bi.Width, bi.Height), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					else if (BIPosition == 5) //TILE
					{
						// Position 5 draws the picture once, scaled to the whole bitmap.
						dc.DrawImage(bi, new Rectangle(0, 0, bmpx, bmpy), 0, 0, bi.Width, bi.Height, GraphicsUnit.Pixel, att);
					}
					bi.Dispose();
				}
			}
			catch 
			{
				//do nothing
			}

			//get sqare
			int cx = 0;
			int cy = 0;
			
			for(int col = 0; col <= _squers.GetUpperBound(0); col++)
			{
				cy = 0;
				for(int row = 0; row <= _squers.GetUpperBound(1); row++)
				{
					AdvSquare cell = _squers[col, row];
					if (cell.HaveImage) 
					{
						Bitmap src = _images[cell.ImageID].Image;
						if (src != null)
						{
							// Copies the _pixelsinline-square slice at ImagePoint 1:1 into the
							// cell.
							dc.DrawImage(_images[cell.ImageID].Image,
								new Rectangle(cx, cy, _pixelsinline, _pixelsinline),
								new Rectangle(cell.ImagePoint, new Size(_pixelsinline, _pixelsinline)),
								GraphicsUnit.Pixel);
						}
						else
						{
							dc.DrawImage(_bmpdontexist,
								new Rectangle(cx, cy, _pixelsinline, _pixelsinline),
								new Rectangle(cell.ImagePoint, new Size(_pixelsinline, _pixelsinline)),
								GraphicsUnit.Pixel);
						}
					}
					else
					{
						// Empty squares get the grid border outline.
						dc.DrawRectangle(_pngridborder, cx, cy, _pixelsinline-1,_pixelsinline-1);
					}
					cy += _pixelsinline + _spacebetweensquares;
				}
				cx += _pixelsinline + _spacebetweensquares;
			}
			System.Drawing.Drawing2D.Matrix rotmatrix = new System.Drawing.Drawing2D.Matrix();
			// A -90 degree rotation about the origin maps (x, y) to (y, -x). Text drawn at (-bmpy,
			// 0) therefore starts at the bottom-left corner and runs upward, and the second copy
			// runs upward 25 pixels in from the right edge, both in translucent red.
			rotmatrix.RotateAt(-90, new Point(0,0));
			
			Font cf2 = new Font("Arial Black", 12, FontStyle.Bold);
			string pu = _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size + _App._grid_size;
			dc.Transform = rotmatrix;
			dc.DrawString(pu, cf2, new SolidBrush(Color.FromArgb(130, 255, 0, 0)), -bmpy, 0);
			dc.DrawString(pu, cf2, new SolidBrush(Color.FromArgb(130, 255, 0, 0)), -bmpy, (bmpx-25));
			dc.Dispose();
			dc = null;
			return bmp;
		}

		public void ExploreOutFolder()
		{
			try 
			{
				// Uses the folder that ExecuteBuild writes to, creating it if missing before
				// handing it to _App.Open; any error is shown in full.
				string pathin = Path.Combine(Path.GetDirectoryName(_filename), "_pab_output") + Path.DirectorySeparatorChar;
				if (!Directory.Exists(pathin)) 
					Directory.CreateDirectory(pathin);
				_App.Open(pathin);
			} 
			catch (Exception err) 
			{
				MessageBox.Show(err.ToString(), "Pixel Ads Builder", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
	}
}
