/*
 * Zoomable preview form: each button calls PictureBoxEx's zoom method and then re-reads CanZoomIn
 * and CanZoomOut, so the buttons' Enabled state follows the picture box.
 */
namespace PixelAdsBuilder.Forms
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Shows the picture the grid builds, with zoom in and out; each button is off at its end of
	/// PictureBoxEx's range.
	/// </summary>
	public class FPreview : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel panPicture;
		public PictureBoxEx pb;
		private System.Windows.Forms.Button btnZoomIn;
		private System.Windows.Forms.Button btnZoomOut;
		private System.Windows.Forms.Button btnClose;

		public FPreview()
		{
			InitializeComponent();
			// Sets the buttons for the starting zoom before any click.
			RefreshZoomButtons();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.panPicture = new System.Windows.Forms.Panel();
			this.pb = new PictureBoxEx();
			this.btnZoomIn = new System.Windows.Forms.Button();
			this.btnZoomOut = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.panPicture.SuspendLayout();
			this.SuspendLayout();
			// 
			// panPicture
			// 
			this.panPicture.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.panPicture.BackColor = System.Drawing.Color.White;
			this.panPicture.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panPicture.Controls.Add(this.pb);
			this.panPicture.Location = new System.Drawing.Point(8, 40);
			this.panPicture.Name = "panPicture";
			this.panPicture.Size = new System.Drawing.Size(576, 392);
			this.panPicture.TabIndex = 3;
			// 
			// pb
			// 
			this.pb.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pb.Name = "pb";
			this.pb.TabIndex = 0;
			this.pb.TabStop = false;
			// 
			// btnZoomIn
			// 
			this.btnZoomIn.Location = new System.Drawing.Point(8, 8);
			this.btnZoomIn.Name = "btnZoomIn";
			this.btnZoomIn.TabIndex = 0;
			this.btnZoomIn.Text = "Zoom &In";
			this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
			// 
			// btnZoomOut
			// 
			this.btnZoomOut.Location = new System.Drawing.Point(90, 8);
			this.btnZoomOut.Name = "btnZoomOut";
			this.btnZoomOut.TabIndex = 1;
			this.btnZoomOut.Text = "Zoom &Out";
			this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(508, 8);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "&Close";
			// 
			// FPreview
			// 
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(592, 440);
			this.Controls.Add(this.panPicture);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnZoomOut);
			this.Controls.Add(this.btnZoomIn);
			this.MinimizeBox = false;
			this.Name = "FPreview";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Preview";
			this.panPicture.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void RefreshZoomButtons()
		{
			// Called after every zoom change; nothing else updates these Enabled flags.
			btnZoomIn.Enabled = pb.CanZoomIn();
			btnZoomOut.Enabled = pb.CanZoomOut();
		}

		private void btnZoomIn_Click(object sender, System.EventArgs e)
		{
			pb.ZoomIn();
			RefreshZoomButtons();
		}

		private void btnZoomOut_Click(object sender, System.EventArgs e)
		{
			pb.ZoomOut();
			RefreshZoomButtons();
		}
	}
}
