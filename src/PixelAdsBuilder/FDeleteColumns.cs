/*
 * Checks a delete range against the grid size before the caller reads nudFrom and nudTo.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Asks which columns to delete, from and to, both 1-based and inclusive. OK is refused for a
	/// range whose start is past its end, or one that would leave fewer than 4 columns.
	/// FDeleteRows reuses it for rows.
	/// </summary>
	public class FDeleteColumns : System.Windows.Forms.Form
	{
		private const int MINIMUM = 4;
		private int _count;
		/// <summary>
		/// Used only in the refusal message, so FDeleteRows can say "rows".
		/// </summary>
		protected string _what = "columns";

		protected System.Windows.Forms.Label lblFrom;
		private System.Windows.Forms.Label lblTo;
		public System.Windows.Forms.NumericUpDown nudFrom;
		public System.Windows.Forms.NumericUpDown nudTo;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FDeleteColumns(int columns)
		{
			_count = columns;
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblFrom = new System.Windows.Forms.Label();
			this.lblTo = new System.Windows.Forms.Label();
			this.nudFrom = new System.Windows.Forms.NumericUpDown();
			this.nudTo = new System.Windows.Forms.NumericUpDown();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.nudFrom)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nudTo)).BeginInit();
			this.SuspendLayout();
			// 
			// lblFrom
			// 
			this.lblFrom.Location = new System.Drawing.Point(12, 16);
			this.lblFrom.Name = "lblFrom";
			this.lblFrom.Size = new System.Drawing.Size(100, 20);
			this.lblFrom.TabIndex = 0;
			this.lblFrom.Text = "Delete column &from:";
			// 
			// nudFrom
			// 
			this.nudFrom.Location = new System.Drawing.Point(120, 14);
			this.nudFrom.Minimum = 1;
			this.nudFrom.Name = "nudFrom";
			this.nudFrom.Size = new System.Drawing.Size(60, 20);
			this.nudFrom.TabIndex = 1;
			this.nudFrom.Value = 1;
			// 
			// lblTo
			// 
			this.lblTo.Location = new System.Drawing.Point(12, 44);
			this.lblTo.Name = "lblTo";
			this.lblTo.Size = new System.Drawing.Size(100, 20);
			this.lblTo.TabIndex = 2;
			this.lblTo.Text = "&to:";
			// 
			// nudTo
			// 
			this.nudTo.Location = new System.Drawing.Point(120, 42);
			this.nudTo.Minimum = 1;
			this.nudTo.Name = "nudTo";
			this.nudTo.Size = new System.Drawing.Size(60, 20);
			this.nudTo.TabIndex = 3;
			this.nudTo.Value = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(24, 80);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(108, 80);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Cancel";
			// 
			// FDeleteColumns
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(200, 116);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.nudTo);
			this.Controls.Add(this.lblTo);
			this.Controls.Add(this.nudFrom);
			this.Controls.Add(this.lblFrom);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FDeleteColumns";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Delete Columns";
			((System.ComponentModel.ISupportInitialize)(this.nudFrom)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nudTo)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			int from = (int)nudFrom.Value;
			int to = (int)nudTo.Value;
			if (from > to)
			{
				MessageBox.Show(this, "'From' cannot be greater than 'to'!", "Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// The range is inclusive, so it removes to - from + 1. Example: with 10 columns, 3 to
			// 8 removes 6 and leaves 4, which is allowed; 3 to 9 leaves 3 and is refused.
			if (_count - (to - from + 1) < MINIMUM)
			{
				MessageBox.Show(this, "At least " + MINIMUM.ToString() + " " + _what + " must remain!", "Pixel Ads Builder",
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// btnOK has no DialogResult of its own, so a refused range returns early and keeps the
			// dialog open; only this line closes it with OK.
			this.DialogResult = DialogResult.OK;
		}
	}
}
