/*
 * Collects the size of a new grid, 4 to 100 columns and rows, 15 by 20 by default; OK closes with
 * those values for the caller to read.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Asks for the columns and rows of a new project.
	/// </summary>
	public class FNew : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblCols;
		private System.Windows.Forms.Label lblRows;
		/// <summary>
		/// Its minimum of 4 matches the floor FDeleteColumns keeps.
		/// </summary>
		public System.Windows.Forms.NumericUpDown nudCols;
		public System.Windows.Forms.NumericUpDown nudRows;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FNew()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblCols = new System.Windows.Forms.Label();
			this.lblRows = new System.Windows.Forms.Label();
			this.nudCols = new System.Windows.Forms.NumericUpDown();
			this.nudRows = new System.Windows.Forms.NumericUpDown();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.nudCols)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nudRows)).BeginInit();
			this.SuspendLayout();
			// 
			// lblCols
			// 
			this.lblCols.Location = new System.Drawing.Point(12, 16);
			this.lblCols.Name = "lblCols";
			this.lblCols.Size = new System.Drawing.Size(100, 20);
			this.lblCols.TabIndex = 0;
			this.lblCols.Text = "&Columns:";
			// 
			// nudCols
			// 
			this.nudCols.Location = new System.Drawing.Point(120, 14);
			this.nudCols.Maximum = 100;
			this.nudCols.Minimum = 4;
			this.nudCols.Name = "nudCols";
			this.nudCols.Size = new System.Drawing.Size(60, 20);
			this.nudCols.TabIndex = 1;
			this.nudCols.Value = 15;
			// 
			// lblRows
			// 
			this.lblRows.Location = new System.Drawing.Point(12, 44);
			this.lblRows.Name = "lblRows";
			this.lblRows.Size = new System.Drawing.Size(100, 20);
			this.lblRows.TabIndex = 2;
			this.lblRows.Text = "&Rows:";
			// 
			// nudRows
			// 
			this.nudRows.Location = new System.Drawing.Point(120, 42);
			this.nudRows.Maximum = 100;
			this.nudRows.Minimum = 4;
			this.nudRows.Name = "nudRows";
			this.nudRows.Size = new System.Drawing.Size(60, 20);
			this.nudRows.TabIndex = 3;
			this.nudRows.Value = 20;
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(24, 80);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(108, 80);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Cancel";
			// 
			// FNew
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(200, 116);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.nudRows);
			this.Controls.Add(this.lblRows);
			this.Controls.Add(this.nudCols);
			this.Controls.Add(this.lblCols);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FNew";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "New Project";
			((System.ComponentModel.ISupportInitialize)(this.nudCols)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nudRows)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}
}
