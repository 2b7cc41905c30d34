namespace PixelAdsBuilder.Forms
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// A page of FMultiPreview: a web browser showing a file or a folder.
	/// </summary>
	public class FPrvWeb : System.Windows.Forms.Form
	{
		public System.Windows.Forms.WebBrowser web;

		public FPrvWeb(string path)
		{
			InitializeComponent();
			this.web.Navigate(new Uri(path));
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.web = new System.Windows.Forms.WebBrowser();
			this.SuspendLayout();
			// 
			// web
			// 
			this.web.Dock = System.Windows.Forms.DockStyle.Fill;
			this.web.Name = "web";
			this.web.TabIndex = 0;
			// 
			// FPrvWeb
			// 
			this.ClientSize = new System.Drawing.Size(600, 400);
			this.Controls.Add(this.web);
			this.Name = "FPrvWeb";
			this.Text = "Web";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
