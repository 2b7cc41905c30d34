/*
 * Read-only monospace view of one text file, loaded whole when the form is built.
 */
namespace PixelAdsBuilder.Forms
{
	using System;
	using System.IO;
	using System.Windows.Forms;

	/// <summary>
	/// A page of FMultiPreview: the text of a file, read-only.
	/// </summary>
	public class FPrvText : System.Windows.Forms.Form
	{
		public System.Windows.Forms.TextBox txt;

		public FPrvText(string path)
		{
			InitializeComponent();
			// File.ReadAllText throws if the path cannot be read, so construction fails then.
			this.txt.Text = File.ReadAllText(path);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.txt = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// txt
			// 
			this.txt.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txt.Font = new System.Drawing.Font("Courier New", 9F);
			this.txt.Multiline = true;
			this.txt.Name = "txt";
			this.txt.ReadOnly = true;
			this.txt.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txt.TabIndex = 0;
			this.txt.WordWrap = false;
			// 
			// FPrvText
			// 
			this.ClientSize = new System.Drawing.Size(600, 400);
			this.Controls.Add(this.txt);
			this.Name = "FPrvText";
			this.Text = "Text";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
