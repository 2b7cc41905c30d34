/*
 * A user control that lays out an image preview area, a dimensions box and a checkbox, and writes
 * the checkbox state to the user configuration each time it changes. The picture box sits inside a
 * scrolling panel so that a large image can be scrolled, and the same panel holds a hidden failure
 * label. CDLGImportImage fills the picture and labels through the public fields.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;


namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// CDLGImageInfo class
////
public class CDLGImageInfo : UserControl
{
	public System.Windows.Forms.GroupBox groupBox1;
	public System.Windows.Forms.GroupBox groupBox2;
	public System.Windows.Forms.CheckBox chbDisplay;
	public System.Windows.Forms.PictureBox pic;
	public System.Windows.Forms.Panel panel1;
	public System.Windows.Forms.Label label1;
	public System.Windows.Forms.Label lblDimWidth;
	public System.Windows.Forms.Label lblDimHeight;
	public System.Windows.Forms.Label lblLoaded;

	private System.ComponentModel.Container components = null;

	public CDLGImageInfo()
	{
		InitializeComponent();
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
		this.groupBox1 = new System.Windows.Forms.GroupBox();
		this.panel1 = new System.Windows.Forms.Panel();
		this.lblLoaded = new System.Windows.Forms.Label();
		this.pic = new System.Windows.Forms.PictureBox();
		this.groupBox2 = new System.Windows.Forms.GroupBox();
		this.lblDimHeight = new System.Windows.Forms.Label();
		this.lblDimWidth = new System.Windows.Forms.Label();
		this.label1 = new System.Windows.Forms.Label();
		this.chbDisplay = new System.Windows.Forms.CheckBox();
		this.groupBox1.SuspendLayout();
		this.panel1.SuspendLayout();
		this.groupBox2.SuspendLayout();
		this.SuspendLayout();
		// 
		// groupBox1
		// 
		this.groupBox1.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.groupBox1.Controls.Add(this.panel1);
		this.groupBox1.FlatStyle = FlatStyle.System;
		this.groupBox1.Location = new System.Drawing.Point(0, 0);
		this.groupBox1.Name = "groupBox1";
		this.groupBox1.Size = new System.Drawing.Size(170, 178);
		this.groupBox1.TabIndex = 0;
		this.groupBox1.TabStop = false;
		this.groupBox1.Text = "Preview";
		// 
		// panel1
		// 
		this.panel1.AutoScroll = true;
		this.panel1.Controls.Add(this.lblLoaded);
		this.panel1.Controls.Add(this.pic);
		this.panel1.Location = new System.Drawing.Point(8, 15);
		this.panel1.Name = "panel1";
		this.panel1.Size = new System.Drawing.Size(154, 154);
		this.panel1.TabIndex = 3;
		// 
		// lblLoaded
		// 
		this.lblLoaded.Location = new System.Drawing.Point(20, 52);
		this.lblLoaded.Name = "lblLoaded";
		this.lblLoaded.Size = new System.Drawing.Size(112, 36);
		this.lblLoaded.TabIndex = 1;
		this.lblLoaded.Text = "Image cannot be loaded";
		this.lblLoaded.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
		this.lblLoaded.Visible = false;
		// 
		// pic
		// 
		this.pic.Location = new System.Drawing.Point(0, 0);
		this.pic.Name = "pic";
		this.pic.Size = new System.Drawing.Size(56, 40);
		this.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
		this.pic.TabIndex = 0;
		this.pic.TabStop = false;
		// 
		// groupBox2
		// 
		this.groupBox2.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.groupBox2.Controls.Add(this.lblDimHeight);
		this.groupBox2.Controls.Add(this.lblDimWidth);
		this.groupBox2.Controls.Add(this.label1);
		this.groupBox2.FlatStyle = FlatStyle.System;
		this.groupBox2.Location = new System.Drawing.Point(0, 180);
		this.groupBox2.Name = "groupBox2";
		this.groupBox2.Size = new System.Drawing.Size(170, 70);
		this.groupBox2.TabIndex = 1;
		this.groupBox2.TabStop = false;
		this.groupBox2.Text = "Info";
		// 
		// lblDimHeight
		// 
		this.lblDimHeight.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblDimHeight.Location = new System.Drawing.Point(20, 49);
		this.lblDimHeight.Name = "lblDimHeight";
		this.lblDimHeight.Size = new System.Drawing.Size(140, 16);
		this.lblDimHeight.TabIndex = 2;
		this.lblDimHeight.Text = "Height:";
		this.lblDimHeight.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// lblDimWidth
		// 
		this.lblDimWidth.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblDimWidth.Location = new System.Drawing.Point(20, 31);
		this.lblDimWidth.Name = "lblDimWidth";
		this.lblDimWidth.Size = new System.Drawing.Size(140, 16);
		this.lblDimWidth.TabIndex = 1;
		this.lblDimWidth.Text = "Width:";
		this.lblDimWidth.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// label1
		// 
		this.label1.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.label1.Location = new System.Drawing.Point(6, 14);
		this.label1.Name = "label1";
		this.label1.Size = new System.Drawing.Size(100, 16);
		this.label1.TabIndex = 0;
		this.label1.Text = "Dimensions";
		this.label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// chbDisplay
		// 
		this.chbDisplay.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.chbDisplay.FlatStyle = FlatStyle.System;
		this.chbDisplay.Location = new System.Drawing.Point(0, 256);
		this.chbDisplay.Name = "chbDisplay";
		this.chbDisplay.Size = new System.Drawing.Size(172, 32);
		this.chbDisplay.TabIndex = 2;
		this.chbDisplay.Text = "Display image preview and info";
		this.chbDisplay.CheckedChanged += new System.EventHandler(this.chbDisplay_CheckedChanged);
		// 
		// CDLGImageInfo
		// 
		this.Controls.Add(chbDisplay);
		this.Controls.Add(groupBox2);
		this.Controls.Add(groupBox1);
		this.Name = "CDLGImageInfo";
		this.Size = new System.Drawing.Size(170, 304);
		this.groupBox1.ResumeLayout(false);
		this.panel1.ResumeLayout(false);
		this.groupBox2.ResumeLayout(false);
		this.ResumeLayout(false);
	}

	private void chbDisplay_CheckedChanged(object sender, System.EventArgs e)
	{
		// The value is saved at once, so the choice persists even if the dialog is cancelled.
		_App.UserConfig.Set("IIDLG:display_preview_and_info", chbDisplay.Checked);
		_App.UserConfig.Save();
	}

}
/////////////////////////////////////////////////////////////////////////////
}
