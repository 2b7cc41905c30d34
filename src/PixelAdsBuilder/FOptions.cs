/*
 * Edits how the selection and target lines are drawn. The constructor loads the OPTDLG_SG section
 * into the controls and btnOK writes them back and saves, turning colours into strings with
 * ColorToString and back with StringToColor.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Colours and opacities (0 to 100) of the selection and the target lines, and whether the
	/// target lines follow the mouse. Reads and, on OK, writes and saves the user config section
	/// OPTDLG_SG, with colours in FMain's ColorToString form.
	/// </summary>
	public class FOptions : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox grSelection;
		private System.Windows.Forms.GroupBox grTarget;
		private MyColorPicker selcolpick;
		private MyColorPicker targetcolpick;
		private System.Windows.Forms.Label lblSelOpacity;
		private System.Windows.Forms.Label lblTargetOpacity;
		private XPNumericUpDown nudSelOpacity;
		private XPNumericUpDown nudTargetOpacity;
		private System.Windows.Forms.CheckBox chbTargetLines;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public FOptions()
		{
			InitializeComponent();
			// Each Get names a fallback value: Blue and Red, both at 20 percent, and target lines
			// on.
			ConfigSection sec = _App.UserConfig["OPTDLG_SG"];
			selcolpick.SetColor(StringToColor(sec.Get("selection_color", "n:Blue")));
			nudSelOpacity.Value = sec.Get("selection_color_opacity", 20);
			targetcolpick.SetColor(StringToColor(sec.Get("target_lines_color", "n:Red")));
			nudTargetOpacity.Value = sec.Get("target_lines_color_opacity", 20);
			chbTargetLines.Checked = sec.Get("mouse_over_square_target_lines", true);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.grSelection = new System.Windows.Forms.GroupBox();
			this.grTarget = new System.Windows.Forms.GroupBox();
			this.selcolpick = new MyColorPicker();
			this.targetcolpick = new MyColorPicker();
			this.lblSelOpacity = new System.Windows.Forms.Label();
			this.lblTargetOpacity = new System.Windows.Forms.Label();
			this.nudSelOpacity = new XPNumericUpDown();
			this.nudTargetOpacity = new XPNumericUpDown();
			this.chbTargetLines = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grSelection.SuspendLayout();
			this.grTarget.SuspendLayout();
			this.SuspendLayout();
			// 
			// grSelection
			// 
			this.grSelection.Controls.Add(this.nudSelOpacity);
			this.grSelection.Controls.Add(this.lblSelOpacity);
			this.grSelection.Controls.Add(this.selcolpick);
			this.grSelection.Location = new System.Drawing.Point(8, 8);
			this.grSelection.Name = "grSelection";
			this.grSelection.Size = new System.Drawing.Size(236, 156);
			this.grSelection.TabIndex = 0;
			this.grSelection.TabStop = false;
			this.grSelection.Text = "Selection color";
			// 
			// selcolpick
			// 
			this.selcolpick.Location = new System.Drawing.Point(6, 16);
			this.selcolpick.Name = "selcolpick";
			this.selcolpick.TabIndex = 0;
			// 
			// lblSelOpacity
			// 
			this.lblSelOpacity.Location = new System.Drawing.Point(12, 126);
			this.lblSelOpacity.Name = "lblSelOpacity";
			this.lblSelOpacity.Size = new System.Drawing.Size(100, 20);
			this.lblSelOpacity.TabIndex = 1;
			this.lblSelOpacity.Text = "Opacity (%):";
			// 
			// nudSelOpacity
			// 
			this.nudSelOpacity.Location = new System.Drawing.Point(120, 124);
			this.nudSelOpacity.Maximum = 100;
			this.nudSelOpacity.Minimum = 0;
			this.nudSelOpacity.Name = "nudSelOpacity";
			this.nudSelOpacity.Size = new System.Drawing.Size(60, 20);
			this.nudSelOpacity.TabIndex = 2;
			// 
			// grTarget
			// 
			this.grTarget.Controls.Add(this.chbTargetLines);
			this.grTarget.Controls.Add(this.nudTargetOpacity);
			this.grTarget.Controls.Add(this.lblTargetOpacity);
			this.grTarget.Controls.Add(this.targetcolpick);
			this.grTarget.Location = new System.Drawing.Point(252, 8);
			this.grTarget.Name = "grTarget";
			this.grTarget.Size = new System.Drawing.Size(236, 180);
			this.grTarget.TabIndex = 1;
			this.grTarget.TabStop = false;
			this.grTarget.Text = "Target lines color";
			// 
			// targetcolpick
			// 
			this.targetcolpick.Location = new System.Drawing.Point(6, 16);
			this.targetcolpick.Name = "targetcolpick";
			this.targetcolpick.TabIndex = 0;
			// 
			// lblTargetOpacity
			// 
			this.lblTargetOpacity.Location = new System.Drawing.Point(12, 126);
			this.lblTargetOpacity.Name = "lblTargetOpacity";
			this.lblTargetOpacity.Size = new System.Drawing.Size(100, 20);
			this.lblTargetOpacity.TabIndex = 1;
			this.lblTargetOpacity.Text = "Opacity (%):";
			// 
			// nudTargetOpacity
			// 
			this.nudTargetOpacity.Location = new System.Drawing.Point(120, 124);
			this.nudTargetOpacity.Maximum = 100;
			this.nudTargetOpacity.Minimum = 0;
			this.nudTargetOpacity.Name = "nudTargetOpacity";
			this.nudTargetOpacity.Size = new System.Drawing.Size(60, 20);
			this.nudTargetOpacity.TabIndex = 2;
			// 
			// chbTargetLines
			// 
			this.chbTargetLines.Location = new System.Drawing.Point(12, 152);
			this.chbTargetLines.Name = "chbTargetLines";
			this.chbTargetLines.Size = new System.Drawing.Size(216, 20);
			this.chbTargetLines.TabIndex = 3;
			this.chbTargetLines.Text = "Show &target lines on mouse over";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(324, 196);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(408, 196);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			// 
			// FOptions
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(496, 230);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.grTarget);
			this.Controls.Add(this.grSelection);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FOptions";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Options";
			this.grSelection.ResumeLayout(false);
			this.grTarget.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private static string ColorToString(Color clr)
		{
			// Named colours keep their name, others the signed ARGB integer. Example: Color.Blue
			// gives "n:Blue"; Color.FromArgb(255, 0, 0, 255) is not named and gives "i:-16776961".
			return clr.IsNamedColor ? "n:" + clr.Name : "i:" + clr.ToArgb().ToString();
		}

		private static Color StringToColor(string clr)
		{
			// Only the "n:" prefix is tested; any other two-character prefix is skipped and the
			// rest parsed as an int, which throws on text that is not a number.
			return clr.StartsWith("n:") ? Color.FromName(clr.Substring(2)) : Color.FromArgb(int.Parse(clr.Substring(2)));
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			ConfigSection sec = _App.UserConfig["OPTDLG_SG"];
			sec.Set("selection_color", ColorToString(selcolpick.Color));
			sec.Set("selection_color_opacity", nudSelOpacity.Value);
			sec.Set("target_lines_color", ColorToString(targetcolpick.Color));
			sec.Set("target_lines_color_opacity", nudTargetOpacity.Value);
			sec.Set("mouse_over_square_target_lines", chbTargetLines.Checked);
			sec.Save();
			// Set only after Save returns, since btnOK has no DialogResult of its own; if Save
			// throws, the dialog stays open.
			this.DialogResult = DialogResult.OK;
		}
	}
}
