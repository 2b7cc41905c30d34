/*
 * A user control for the open dialog's side strip: an "Info" group holding a data panel of
 * grid-count labels, split by two 2-pixel-high group boxes used as separator lines, a hidden
 * failure label in the same group, and a checkbox. Checkbox changes are written to the user
 * configuration and saved at once. CDLGOpen fills in the labels.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// CDLGProjectInfo class
////
public class CDLGProjectInfo : UserControl
{
	public System.Windows.Forms.GroupBox groupBox1;
	public System.Windows.Forms.CheckBox chbDisplay;
	public System.Windows.Forms.Label lblRows;
	public System.Windows.Forms.Label lblCols;
	public System.Windows.Forms.Label lblLoaded;
	/// <summary>
	/// Holds every count label, so hiding it hides all values while the failure label stays
	/// visible.
	/// </summary>
	public System.Windows.Forms.Panel panData;
	public System.Windows.Forms.GroupBox groupBox2;
	public System.Windows.Forms.Label lblTotalSq;
	public System.Windows.Forms.Label lblTotalPix;
	public System.Windows.Forms.GroupBox groupBox3;
	public System.Windows.Forms.Label lblTaken;
	public System.Windows.Forms.Label lblFree;
	private System.ComponentModel.Container components = null;

	public CDLGProjectInfo()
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
		this.lblLoaded = new System.Windows.Forms.Label();
		this.panData = new System.Windows.Forms.Panel();
		this.lblFree = new System.Windows.Forms.Label();
		this.lblTaken = new System.Windows.Forms.Label();
		this.groupBox3 = new System.Windows.Forms.GroupBox();
		this.lblTotalPix = new System.Windows.Forms.Label();
		this.lblTotalSq = new System.Windows.Forms.Label();
		this.lblCols = new System.Windows.Forms.Label();
		this.lblRows = new System.Windows.Forms.Label();
		this.groupBox2 = new System.Windows.Forms.GroupBox();
		this.chbDisplay = new System.Windows.Forms.CheckBox();
		this.groupBox1.SuspendLayout();
		this.panData.SuspendLayout();
		this.SuspendLayout();
		// 
		// groupBox1
		// 
		this.groupBox1.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.groupBox1.Controls.Add(this.lblLoaded);
		this.groupBox1.Controls.Add(this.panData);
		this.groupBox1.FlatStyle = FlatStyle.System;
		this.groupBox1.Location = new System.Drawing.Point(0, 0);
		this.groupBox1.Name = "groupBox1";
		this.groupBox1.Size = new System.Drawing.Size(170, 176);
		this.groupBox1.TabIndex = 0;
		this.groupBox1.TabStop = false;
		this.groupBox1.Text = "Info";
		// 
		// lblLoaded
		// 
		this.lblLoaded.Location = new System.Drawing.Point(24, 20);
		this.lblLoaded.Name = "lblLoaded";
		this.lblLoaded.Size = new System.Drawing.Size(112, 36);
		this.lblLoaded.TabIndex = 3;
		this.lblLoaded.Text = "Project information cannot be loaded";
		this.lblLoaded.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
		this.lblLoaded.Visible = false;
		// 
		// panData
		// 
		this.panData.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.panData.Controls.Add(this.lblFree);
		this.panData.Controls.Add(this.lblTaken);
		this.panData.Controls.Add(this.groupBox3);
		this.panData.Controls.Add(this.lblTotalPix);
		this.panData.Controls.Add(this.lblTotalSq);
		this.panData.Controls.Add(this.lblCols);
		this.panData.Controls.Add(this.lblRows);
		this.panData.Controls.Add(this.groupBox2);
		this.panData.Location = new System.Drawing.Point(4, 12);
		this.panData.Name = "panData";
		this.panData.Size = new System.Drawing.Size(164, 156);
		this.panData.TabIndex = 3;
		// 
		// lblFree
		// 
		this.lblFree.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblFree.Location = new System.Drawing.Point(8, 132);
		this.lblFree.Name = "lblFree";
		this.lblFree.Size = new System.Drawing.Size(150, 16);
		this.lblFree.TabIndex = 8;
		this.lblFree.Text = "Free squares:";
		this.lblFree.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// lblTaken
		// 
		this.lblTaken.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblTaken.Location = new System.Drawing.Point(8, 112);
		this.lblTaken.Name = "lblTaken";
		this.lblTaken.Size = new System.Drawing.Size(150, 16);
		this.lblTaken.TabIndex = 7;
		this.lblTaken.Text = "Taken squares:";
		this.lblTaken.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// groupBox3
		// 
		this.groupBox3.Location = new System.Drawing.Point(8, 103);
		this.groupBox3.Name = "groupBox3";
		this.groupBox3.Size = new System.Drawing.Size(148, 2);
		this.groupBox3.TabIndex = 6;
		this.groupBox3.TabStop = false;
		// 
		// lblTotalPix
		// 
		this.lblTotalPix.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblTotalPix.Location = new System.Drawing.Point(8, 80);
		this.lblTotalPix.Name = "lblTotalPix";
		this.lblTotalPix.Size = new System.Drawing.Size(150, 16);
		this.lblTotalPix.TabIndex = 5;
		this.lblTotalPix.Text = "Total pixels:";
		this.lblTotalPix.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// lblTotalSq
		// 
		this.lblTotalSq.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblTotalSq.Location = new System.Drawing.Point(8, 60);
		this.lblTotalSq.Name = "lblTotalSq";
		this.lblTotalSq.Size = new System.Drawing.Size(150, 16);
		this.lblTotalSq.TabIndex = 4;
		this.lblTotalSq.Text = "Total squares:";
		this.lblTotalSq.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// lblCols
		// 
		this.lblCols.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblCols.Location = new System.Drawing.Point(8, 8);
		this.lblCols.Name = "lblCols";
		this.lblCols.Size = new System.Drawing.Size(150, 16);
		this.lblCols.TabIndex = 1;
		this.lblCols.Text = "Columns:";
		this.lblCols.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// lblRows
		// 
		this.lblRows.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.lblRows.Location = new System.Drawing.Point(8, 28);
		this.lblRows.Name = "lblRows";
		this.lblRows.Size = new System.Drawing.Size(150, 16);
		this.lblRows.TabIndex = 2;
		this.lblRows.Text = "Rows:";
		this.lblRows.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
		// 
		// groupBox2
		// 
		this.groupBox2.Location = new System.Drawing.Point(8, 52);
		this.groupBox2.Name = "groupBox2";
		this.groupBox2.Size = new System.Drawing.Size(148, 2);
		this.groupBox2.TabIndex = 3;
		this.groupBox2.TabStop = false;
		// 
		// chbDisplay
		// 
		this.chbDisplay.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top;
		this.chbDisplay.FlatStyle = FlatStyle.System;
		this.chbDisplay.Location = new System.Drawing.Point(0, 180);
		this.chbDisplay.Name = "chbDisplay";
		this.chbDisplay.Size = new System.Drawing.Size(172, 32);
		this.chbDisplay.TabIndex = 2;
		this.chbDisplay.Text = "Display info";
		this.chbDisplay.CheckedChanged += new System.EventHandler(this.chbDisplay_CheckedChanged);
		// 
		// CDLGProjectInfo
		// 
		this.Controls.Add(chbDisplay);
		this.Controls.Add(groupBox1);
		this.Name = "CDLGProjectInfo";
		this.Size = new System.Drawing.Size(170, 304);
		this.groupBox1.ResumeLayout(false);
		this.panData.ResumeLayout(false);
		this.ResumeLayout(false);
	}

	private void chbDisplay_CheckedChanged(object sender, System.EventArgs e)
	{
		// Saving here means the choice persists even if the dialog is cancelled.
		_App.UserConfig.Set("OPDLG:display_info", chbDisplay.Checked);
		_App.UserConfig.Save();
	}

}
/////////////////////////////////////////////////////////////////////////////
}
