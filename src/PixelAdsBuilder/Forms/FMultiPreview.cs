/*
 * Hosts several forms as pages of one tab control; each page is turned into a borderless child
 * control and shown inside its own tab.
 */
namespace PixelAdsBuilder.Forms
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// The build's previews, a tab for each page added.
	/// </summary>
	public class FMultiPreview : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TabControl tabPages;
		private System.Windows.Forms.Button btnClose;

		public FMultiPreview()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.tabPages = new System.Windows.Forms.TabControl();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// tabPages
			// 
			this.tabPages.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.tabPages.Location = new System.Drawing.Point(8, 8);
			this.tabPages.Name = "tabPages";
			this.tabPages.SelectedIndex = 0;
			this.tabPages.Size = new System.Drawing.Size(704, 484);
			this.tabPages.TabIndex = 0;
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Location = new System.Drawing.Point(636, 500);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 1;
			this.btnClose.Text = "&Close";
			// 
			// FMultiPreview
			// 
			this.AcceptButton = this.btnClose;
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(720, 532);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.tabPages);
			this.MinimizeBox = false;
			this.Name = "FMultiPreview";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Build Output";
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The page form is shown inside a new tab, filling it.
		/// </summary>
		public void AddPage(Form page, string title)
		{
			TabPage tp = new TabPage(title);
			// A form must stop being top level before it can be added to another control's
			// Controls.
			page.TopLevel = false;
			page.FormBorderStyle = FormBorderStyle.None;
			page.Dock = DockStyle.Fill;
			tp.Controls.Add(page);
			// A child form stays hidden until it is shown.
			page.Show();
			this.tabPages.TabPages.Add(tp);
		}

		public int PageCount
		{
			get { return this.tabPages.TabPages.Count; }
		}
	}
}
