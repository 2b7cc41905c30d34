/*
 * Lets the user click a pixel of a bitmap to take its colour; the picture box sizes itself to the
 * bitmap inside a scrolling panel, so mouse coordinates are pixel coordinates.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Shows the background picture; a click on it puts that pixel's colour into pbSel, the
	/// transparent colour that OK hands back.
	/// </summary>
	public class FTransChose : System.Windows.Forms.Form
	{
		private Bitmap _bmp;
		private System.Windows.Forms.Panel panPicture;
		public System.Windows.Forms.PictureBox pb;
		private System.Windows.Forms.Label lblSel;
		public System.Windows.Forms.PictureBox pbSel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FTransChose(Bitmap bmp)
		{
			_bmp = bmp;
			InitializeComponent();
			this.pb.Image = _bmp;
		}

		/// <summary>
		/// The form owns the bitmap it was given and disposes it here, so the caller must not use
		/// that bitmap after the form is disposed.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && _bmp != null)
			{
				_bmp.Dispose();
				_bmp = null;
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.panPicture = new System.Windows.Forms.Panel();
			this.pb = new System.Windows.Forms.PictureBox();
			this.lblSel = new System.Windows.Forms.Label();
			this.pbSel = new System.Windows.Forms.PictureBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.panPicture.SuspendLayout();
			this.SuspendLayout();
			// 
			// panPicture
			// 
			this.panPicture.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.panPicture.AutoScroll = true;
			this.panPicture.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.panPicture.Controls.Add(this.pb);
			this.panPicture.Location = new System.Drawing.Point(8, 8);
			this.panPicture.Name = "panPicture";
			this.panPicture.Size = new System.Drawing.Size(400, 300);
			this.panPicture.TabIndex = 0;
			// 
			// pb
			// 
			this.pb.Cursor = System.Windows.Forms.Cursors.Cross;
			this.pb.Location = new System.Drawing.Point(0, 0);
			this.pb.Name = "pb";
			this.pb.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pb.TabIndex = 0;
			this.pb.TabStop = false;
			this.pb.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pb_MouseDown);
			// 
			// lblSel
			// 
			this.lblSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblSel.Location = new System.Drawing.Point(8, 320);
			this.lblSel.Name = "lblSel";
			this.lblSel.Size = new System.Drawing.Size(110, 20);
			this.lblSel.TabIndex = 1;
			this.lblSel.Text = "Transparent color:";
			// 
			// pbSel
			// 
			this.pbSel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.pbSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pbSel.Location = new System.Drawing.Point(120, 316);
			this.pbSel.Name = "pbSel";
			this.pbSel.Size = new System.Drawing.Size(40, 24);
			this.pbSel.TabIndex = 2;
			this.pbSel.TabStop = false;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(252, 316);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(334, 316);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "Cancel";
			// 
			// FTransChose
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(416, 350);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.pbSel);
			this.Controls.Add(this.lblSel);
			this.Controls.Add(this.panPicture);
			this.MinimizeBox = false;
			this.Name = "FTransChose";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Choose Transparent Color";
			this.panPicture.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void pb_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.X < _bmp.Width && e.Y < _bmp.Height)
			{
				pbSel.BackColor = _bmp.GetPixel(e.X, e.Y);
			}
		}
	}
}
