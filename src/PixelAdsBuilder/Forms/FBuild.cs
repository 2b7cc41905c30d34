/*
 * Modal build-options dialog whose controls are public, so the caller reads the choices once Build
 * has returned DialogResult.OK.
 */
namespace PixelAdsBuilder.Forms
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// The build's choices: the picture format (0 PNG, 1 JPG, 2 GIF), the JPG compression in
	/// percent, grey scale, and which extra files and previews to make.
	/// </summary>
	public class FBuild : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblOutFormat;
		public System.Windows.Forms.ComboBox cboOutFormat;
		private System.Windows.Forms.Label lblCompression;
		/// <summary>
		/// Limited to 0 to 100, starting at 10, in InitializeComponent.
		/// </summary>
		public XPNumericUpDown nudCompression;
		public System.Windows.Forms.CheckBox chkGrayScale;
		public System.Windows.Forms.CheckBox chkXmlSample;
		public System.Windows.Forms.CheckBox chkXmlImplSnippet;
		public System.Windows.Forms.CheckBox chkOpenOutput;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FBuild()
		{
			InitializeComponent();
			// Without this the drop-down list would show no format; the DropDownList style then
			// keeps the choice to one of the three listed entries.
			this.cboOutFormat.SelectedIndex = 0;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.lblOutFormat = new System.Windows.Forms.Label();
			this.cboOutFormat = new System.Windows.Forms.ComboBox();
			this.lblCompression = new System.Windows.Forms.Label();
			this.nudCompression = new XPNumericUpDown();
			this.chkGrayScale = new System.Windows.Forms.CheckBox();
			this.chkXmlSample = new System.Windows.Forms.CheckBox();
			this.chkXmlImplSnippet = new System.Windows.Forms.CheckBox();
			this.chkOpenOutput = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblOutFormat
			// 
			this.lblOutFormat.Location = new System.Drawing.Point(12, 16);
			this.lblOutFormat.Name = "lblOutFormat";
			this.lblOutFormat.Size = new System.Drawing.Size(120, 20);
			this.lblOutFormat.TabIndex = 0;
			this.lblOutFormat.Text = "Output &format:";
			// 
			// cboOutFormat
			// 
			this.cboOutFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOutFormat.Items.AddRange(new object[] {
															  "PNG",
															  "JPG",
															  "GIF"});
			this.cboOutFormat.Location = new System.Drawing.Point(140, 14);
			this.cboOutFormat.Name = "cboOutFormat";
			this.cboOutFormat.Size = new System.Drawing.Size(100, 21);
			this.cboOutFormat.TabIndex = 1;
			// 
			// lblCompression
			// 
			this.lblCompression.Location = new System.Drawing.Point(12, 44);
			this.lblCompression.Name = "lblCompression";
			this.lblCompression.Size = new System.Drawing.Size(120, 20);
			this.lblCompression.TabIndex = 2;
			this.lblCompression.Text = "JPG &compression (%):";
			// 
			// nudCompression
			// 
			this.nudCompression.Location = new System.Drawing.Point(140, 42);
			this.nudCompression.Maximum = 100;
			this.nudCompression.Minimum = 0;
			this.nudCompression.Name = "nudCompression";
			this.nudCompression.Size = new System.Drawing.Size(60, 20);
			this.nudCompression.TabIndex = 3;
			this.nudCompression.Value = 10;
			// 
			// chkGrayScale
			// 
			this.chkGrayScale.Location = new System.Drawing.Point(12, 72);
			this.chkGrayScale.Name = "chkGrayScale";
			this.chkGrayScale.Size = new System.Drawing.Size(240, 20);
			this.chkGrayScale.TabIndex = 4;
			this.chkGrayScale.Text = "&Gray scale picture";
			// 
			// chkXmlSample
			// 
			this.chkXmlSample.Checked = true;
			this.chkXmlSample.Location = new System.Drawing.Point(12, 96);
			this.chkXmlSample.Name = "chkXmlSample";
			this.chkXmlSample.Size = new System.Drawing.Size(240, 20);
			this.chkXmlSample.TabIndex = 5;
			this.chkXmlSample.Text = "Build &sample page";
			// 
			// chkXmlImplSnippet
			// 
			this.chkXmlImplSnippet.Checked = true;
			this.chkXmlImplSnippet.Location = new System.Drawing.Point(12, 120);
			this.chkXmlImplSnippet.Name = "chkXmlImplSnippet";
			this.chkXmlImplSnippet.Size = new System.Drawing.Size(240, 20);
			this.chkXmlImplSnippet.TabIndex = 6;
			this.chkXmlImplSnippet.Text = "Build &implementation snippet";
			// 
			// chkOpenOutput
			// 
			this.chkOpenOutput.Location = new System.Drawing.Point(12, 144);
			this.chkOpenOutput.Name = "chkOpenOutput";
			this.chkOpenOutput.Size = new System.Drawing.Size(240, 20);
			this.chkOpenOutput.TabIndex = 7;
			this.chkOpenOutput.Text = "Show &output folder";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(84, 180);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 8;
			this.btnOK.Text = "&Build";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(168, 180);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 9;
			this.btnCancel.Text = "Cancel";
			// 
			// FBuild
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(260, 216);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.chkOpenOutput);
			this.Controls.Add(this.chkXmlImplSnippet);
			this.Controls.Add(this.chkXmlSample);
			this.Controls.Add(this.chkGrayScale);
			this.Controls.Add(this.nudCompression);
			this.Controls.Add(this.lblCompression);
			this.Controls.Add(this.cboOutFormat);
			this.Controls.Add(this.lblOutFormat);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FBuild";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Build";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
