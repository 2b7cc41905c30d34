/*
 * Collects a count of at least 1 and a side, Left by default; OK closes with no checks and the
 * caller reads nudCols and rbLeft.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Asks how many empty columns to insert and on which side. FInsertRows reuses it for rows.
	/// </summary>
	public class FInsertColumns : System.Windows.Forms.Form
	{
		protected System.Windows.Forms.Label lblCount;
		public System.Windows.Forms.NumericUpDown nudCols;
		/// <summary>
		/// Callers read only this button: unchecked means Right, since the two share a container
		/// and one starts checked.
		/// </summary>
		public System.Windows.Forms.RadioButton rbLeft;
		protected System.Windows.Forms.RadioButton rbRight;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FInsertColumns()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblCount = new System.Windows.Forms.Label();
			this.nudCols = new System.Windows.Forms.NumericUpDown();
			this.rbLeft = new System.Windows.Forms.RadioButton();
			this.rbRight = new System.Windows.Forms.RadioButton();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.nudCols)).BeginInit();
			this.SuspendLayout();
			// 
			// lblCount
			// 
			this.lblCount.Location = new System.Drawing.Point(12, 16);
			this.lblCount.Name = "lblCount";
			this.lblCount.Size = new System.Drawing.Size(120, 20);
			this.lblCount.TabIndex = 0;
			this.lblCount.Text = "&Number of columns:";
			// 
			// nudCols
			// 
			this.nudCols.Location = new System.Drawing.Point(140, 14);
			this.nudCols.Minimum = 1;
			this.nudCols.Name = "nudCols";
			this.nudCols.Size = new System.Drawing.Size(60, 20);
			this.nudCols.TabIndex = 1;
			this.nudCols.Value = 1;
			// 
			// rbLeft
			// 
			this.rbLeft.Checked = true;
			this.rbLeft.Location = new System.Drawing.Point(16, 44);
			this.rbLeft.Name = "rbLeft";
			this.rbLeft.Size = new System.Drawing.Size(90, 20);
			this.rbLeft.TabIndex = 2;
			this.rbLeft.TabStop = true;
			this.rbLeft.Text = "&Left";
			// 
			// rbRight
			// 
			this.rbRight.Location = new System.Drawing.Point(112, 44);
			this.rbRight.Name = "rbRight";
			this.rbRight.Size = new System.Drawing.Size(90, 20);
			this.rbRight.TabIndex = 3;
			this.rbRight.Text = "&Right";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(44, 80);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(128, 80);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Cancel";
			// 
			// FInsertColumns
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(220, 116);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.rbRight);
			this.Controls.Add(this.rbLeft);
			this.Controls.Add(this.nudCols);
			this.Controls.Add(this.lblCount);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FInsertColumns";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Insert Columns";
			((System.ComponentModel.ISupportInitialize)(this.nudCols)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}
}
