/*
 * User control for choosing a colour from 24 swatches or the system colour dialog; both routes go
 * through PickColor, which stores the colour with SetColor and then raises ColorChanged, while
 * code that sets Color directly goes through SetColor alone.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// MyColorPicker class
////
/// <summary>
/// A palette of colours, the chosen colour beside it and a button for any other colour.
/// ColorChanged is raised only when the user picks; SetColor changes the colour silently.
/// </summary>
public class MyColorPicker : UserControl
{
	private static readonly Color[] PALETTE = {
		Color.Black, Color.DimGray, Color.Gray, Color.DarkGray, Color.Silver, Color.LightGray, Color.Gainsboro, Color.White,
		Color.Maroon, Color.Red, Color.OrangeRed, Color.Orange, Color.Gold, Color.Yellow, Color.Olive, Color.YellowGreen,
		Color.DarkGreen, Color.Green, Color.Teal, Color.Navy, Color.Blue, Color.RoyalBlue, Color.Purple, Color.Magenta };

	private Color _color = Color.Empty;
	private System.Windows.Forms.Panel panPalette;
	private System.Windows.Forms.Label lblColor;
	private System.Windows.Forms.Button btnMore;
	private System.Windows.Forms.ColorDialog cdlg;
	private System.ComponentModel.Container components = null;

	public event EventHandler ColorChanged;

	public MyColorPicker()
	{
		InitializeComponent();
		for(int i = 0; i < PALETTE.Length; i++)
		{
			Label sw = new Label();
			sw.BorderStyle = BorderStyle.FixedSingle;
			sw.BackColor = PALETTE[i];
			// Eight swatches per row on a 19-pixel pitch with 17-pixel squares leave a 2-pixel
			// gap; for example i = 10 lands at column 2, row 1, position (38, 19), and the 8 by 3
			// grid fills the 152 by 57 panel.
			sw.Bounds = new Rectangle((i % 8) * 19, (i / 8) * 19, 17, 17);
			sw.Click += new EventHandler(this.swatch_Click);
			this.panPalette.Controls.Add(sw);
		}
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing)
			if(components != null)
			{
				components.Dispose();
			}
		base.Dispose(disposing);
	}

	private void InitializeComponent()
	{
		this.panPalette = new System.Windows.Forms.Panel();
		this.lblColor = new System.Windows.Forms.Label();
		this.btnMore = new System.Windows.Forms.Button();
		this.cdlg = new System.Windows.Forms.ColorDialog();
		this.SuspendLayout();
		// 
		// panPalette
		// 
		this.panPalette.Location = new System.Drawing.Point(8, 8);
		this.panPalette.Name = "panPalette";
		this.panPalette.Size = new System.Drawing.Size(152, 57);
		this.panPalette.TabIndex = 0;
		// 
		// lblColor
		// 
		this.lblColor.Anchor = AnchorStyles.Right | AnchorStyles.Top;
		this.lblColor.BorderStyle = BorderStyle.FixedSingle;
		this.lblColor.Location = new System.Drawing.Point(170, 8);
		this.lblColor.Name = "lblColor";
		this.lblColor.Size = new System.Drawing.Size(44, 55);
		this.lblColor.TabIndex = 1;
		// 
		// btnMore
		// 
		this.btnMore.FlatStyle = FlatStyle.System;
		this.btnMore.Location = new System.Drawing.Point(8, 72);
		this.btnMore.Name = "btnMore";
		this.btnMore.Size = new System.Drawing.Size(100, 23);
		this.btnMore.TabIndex = 2;
		this.btnMore.Text = "&More colors...";
		this.btnMore.Click += new System.EventHandler(this.btnMore_Click);
		// 
		// cdlg
		// 
		this.cdlg.FullOpen = true;
		// 
		// MyColorPicker
		// 
		this.Controls.Add(this.btnMore);
		this.Controls.Add(this.lblColor);
		this.Controls.Add(this.panPalette);
		this.Name = "MyColorPicker";
		this.Size = new System.Drawing.Size(222, 105);
		this.ResumeLayout(false);
	}

	public Color Color
	{
		get { return _color; }
		set { SetColor(value); }
	}

	/// <summary>
	/// Shows the colour without raising ColorChanged.
	/// </summary>
	public void SetColor(Color clr)
	{
		_color = clr;
		// An empty colour shows the control colour instead of a blank swatch.
		lblColor.BackColor = clr.IsEmpty ? SystemColors.Control : clr;
	}

	private void PickColor(Color clr)
	{
		SetColor(clr);
		if(ColorChanged != null) ColorChanged(this, EventArgs.Empty);
	}

	private void swatch_Click(object sender, System.EventArgs e)
	{
		// Every swatch shares this handler, so the colour is read back from the clicked label.
		PickColor(((Control)sender).BackColor);
	}

	private void btnMore_Click(object sender, System.EventArgs e)
	{
		// The dialog opens at the current colour; Cancel leaves the colour unchanged and raises
		// nothing.
		cdlg.Color = _color;
		if(cdlg.ShowDialog(this) == DialogResult.OK)
		{
			PickColor(cdlg.Color);
		}
	}
}
/////////////////////////////////////////////////////////////////////////////
}
