/*
 * Lets the user pick or enter an FTP site and upload the checked files of the build folder to it.
 * Picking a combo entry copies its row into the fields; Upload writes the fields back through
 * StoreSite, then sends each file in its own request. Combo index i stands for table row i - 1,
 * and every handler relies on that offset.
 */
namespace PixelAdsBuilder
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.IO;
	using System.Net;
	using System.Windows.Forms;

	/// <summary>
	/// Uploads the checked build files of outdir to an FTP site. The site is chosen from
	/// _App.FTPList or typed in; Upload keeps it in the list and in pabftplist.dat, then sends each
	/// file and lists each result. A failed login or an unreachable host is listed, not thrown.
	/// </summary>
	public class FFtpUpload : System.Windows.Forms.Form
	{
		/// <summary>
		/// Joined to each file name with no separator added, so it must end with one.
		/// </summary>
		private string _outdir;
		public System.Windows.Forms.CheckedListBox clbFiles;
		private System.Windows.Forms.Label lblSite;
		public System.Windows.Forms.ComboBox cboSites;
		private System.Windows.Forms.Label lblSiteName;
		public System.Windows.Forms.TextBox txtSiteName;
		private System.Windows.Forms.Label lblHost;
		public System.Windows.Forms.TextBox txtHost;
		private System.Windows.Forms.Label lblPort;
		public System.Windows.Forms.NumericUpDown nudPort;
		public System.Windows.Forms.CheckBox chkAnonymous;
		private System.Windows.Forms.Label lblUser;
		public System.Windows.Forms.TextBox txtUser;
		private System.Windows.Forms.Label lblPassword;
		public System.Windows.Forms.TextBox txtPassword;
		private System.Windows.Forms.Label lblDirectory;
		public System.Windows.Forms.TextBox txtDirectory;
		public System.Windows.Forms.ListBox lstResult;
		private System.Windows.Forms.Button btnUpload;
		private System.Windows.Forms.Button btnClose;

		public FFtpUpload(string outdir)
		{
			_outdir = outdir;
			InitializeComponent();
			// Added before the rows, which gives the i - 1 mapping from combo index to row.
			this.cboSites.Items.Add("<new site>");
			foreach (DataRow row in _App.FTPList.Tables["FTPLIST"].Rows)
			{
				this.cboSites.Items.Add(row["FTPSiteName"].ToString());
			}
			// Moving from no selection to index 0 raises SelectedIndexChanged, which fills the
			// fields with the new-site defaults.
			this.cboSites.SelectedIndex = 0;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.clbFiles = new System.Windows.Forms.CheckedListBox();
			this.lblSite = new System.Windows.Forms.Label();
			this.cboSites = new System.Windows.Forms.ComboBox();
			this.lblSiteName = new System.Windows.Forms.Label();
			this.txtSiteName = new System.Windows.Forms.TextBox();
			this.lblHost = new System.Windows.Forms.Label();
			this.txtHost = new System.Windows.Forms.TextBox();
			this.lblPort = new System.Windows.Forms.Label();
			this.nudPort = new System.Windows.Forms.NumericUpDown();
			this.chkAnonymous = new System.Windows.Forms.CheckBox();
			this.lblUser = new System.Windows.Forms.Label();
			this.txtUser = new System.Windows.Forms.TextBox();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtPassword = new System.Windows.Forms.TextBox();
			this.lblDirectory = new System.Windows.Forms.Label();
			this.txtDirectory = new System.Windows.Forms.TextBox();
			this.lstResult = new System.Windows.Forms.ListBox();
			this.btnUpload = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.nudPort)).BeginInit();
			this.SuspendLayout();
			// 
			// clbFiles
			// 
			this.clbFiles.CheckOnClick = true;
			this.clbFiles.Location = new System.Drawing.Point(8, 8);
			this.clbFiles.Name = "clbFiles";
			this.clbFiles.Size = new System.Drawing.Size(220, 214);
			this.clbFiles.TabIndex = 0;
			// 
			// lblSite
			// 
			this.lblSite.Location = new System.Drawing.Point(240, 12);
			this.lblSite.Name = "lblSite";
			this.lblSite.Size = new System.Drawing.Size(90, 20);
			this.lblSite.TabIndex = 1;
			this.lblSite.Text = "&Site:";
			// 
			// cboSites
			// 
			this.cboSites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSites.Location = new System.Drawing.Point(336, 8);
			this.cboSites.Name = "cboSites";
			this.cboSites.Size = new System.Drawing.Size(180, 21);
			this.cboSites.TabIndex = 2;
			this.cboSites.SelectedIndexChanged += new System.EventHandler(this.cboSites_SelectedIndexChanged);
			// 
			// lblSiteName
			// 
			this.lblSiteName.Location = new System.Drawing.Point(240, 40);
			this.lblSiteName.Name = "lblSiteName";
			this.lblSiteName.Size = new System.Drawing.Size(90, 20);
			this.lblSiteName.TabIndex = 3;
			this.lblSiteName.Text = "Site &name:";
			// 
			// txtSiteName
			// 
			this.txtSiteName.Location = new System.Drawing.Point(336, 38);
			this.txtSiteName.Name = "txtSiteName";
			this.txtSiteName.Size = new System.Drawing.Size(180, 20);
			this.txtSiteName.TabIndex = 4;
			// 
			// lblHost
			// 
			this.lblHost.Location = new System.Drawing.Point(240, 68);
			this.lblHost.Name = "lblHost";
			this.lblHost.Size = new System.Drawing.Size(90, 20);
			this.lblHost.TabIndex = 5;
			this.lblHost.Text = "&Host:";
			// 
			// txtHost
			// 
			this.txtHost.Location = new System.Drawing.Point(336, 66);
			this.txtHost.Name = "txtHost";
			this.txtHost.Size = new System.Drawing.Size(180, 20);
			this.txtHost.TabIndex = 6;
			// 
			// lblPort
			// 
			this.lblPort.Location = new System.Drawing.Point(240, 96);
			this.lblPort.Name = "lblPort";
			this.lblPort.Size = new System.Drawing.Size(90, 20);
			this.lblPort.TabIndex = 7;
			this.lblPort.Text = "&Port:";
			// 
			// nudPort
			// 
			this.nudPort.Location = new System.Drawing.Point(336, 94);
			this.nudPort.Maximum = 65535;
			this.nudPort.Minimum = 1;
			this.nudPort.Name = "nudPort";
			this.nudPort.Size = new System.Drawing.Size(70, 20);
			this.nudPort.TabIndex = 8;
			this.nudPort.Value = 21;
			// 
			// chkAnonymous
			// 
			this.chkAnonymous.Location = new System.Drawing.Point(336, 120);
			this.chkAnonymous.Name = "chkAnonymous";
			this.chkAnonymous.Size = new System.Drawing.Size(180, 20);
			this.chkAnonymous.TabIndex = 9;
			this.chkAnonymous.Text = "&Anonymous login";
			this.chkAnonymous.CheckedChanged += new System.EventHandler(this.chkAnonymous_CheckedChanged);
			// 
			// lblUser
			// 
			this.lblUser.Location = new System.Drawing.Point(240, 148);
			this.lblUser.Name = "lblUser";
			this.lblUser.Size = new System.Drawing.Size(90, 20);
			this.lblUser.TabIndex = 10;
			this.lblUser.Text = "&User name:";
			// 
			// txtUser
			// 
			this.txtUser.Location = new System.Drawing.Point(336, 146);
			this.txtUser.Name = "txtUser";
			this.txtUser.Size = new System.Drawing.Size(180, 20);
			this.txtUser.TabIndex = 11;
			// 
			// lblPassword
			// 
			this.lblPassword.Location = new System.Drawing.Point(240, 176);
			this.lblPassword.Name = "lblPassword";
			this.lblPassword.Size = new System.Drawing.Size(90, 20);
			this.lblPassword.TabIndex = 12;
			this.lblPassword.Text = "Pass&word:";
			// 
			// txtPassword
			// 
			this.txtPassword.Location = new System.Drawing.Point(336, 174);
			this.txtPassword.Name = "txtPassword";
			this.txtPassword.PasswordChar = '*';
			this.txtPassword.Size = new System.Drawing.Size(180, 20);
			this.txtPassword.TabIndex = 13;
			// 
			// lblDirectory
			// 
			this.lblDirectory.Location = new System.Drawing.Point(240, 204);
			this.lblDirectory.Name = "lblDirectory";
			this.lblDirectory.Size = new System.Drawing.Size(90, 20);
			this.lblDirectory.TabIndex = 14;
			this.lblDirectory.Text = "&Directory:";
			// 
			// txtDirectory
			// 
			this.txtDirectory.Location = new System.Drawing.Point(336, 202);
			this.txtDirectory.Name = "txtDirectory";
			this.txtDirectory.Size = new System.Drawing.Size(180, 20);
			this.txtDirectory.TabIndex = 15;
			this.txtDirectory.Text = "/";
			// 
			// lstResult
			// 
			this.lstResult.HorizontalScrollbar = true;
			this.lstResult.Location = new System.Drawing.Point(8, 232);
			this.lstResult.Name = "lstResult";
			this.lstResult.Size = new System.Drawing.Size(508, 95);
			this.lstResult.TabIndex = 16;
			// 
			// btnUpload
			// 
			this.btnUpload.Location = new System.Drawing.Point(356, 336);
			this.btnUpload.Name = "btnUpload";
			this.btnUpload.TabIndex = 17;
			this.btnUpload.Text = "U&pload";
			this.btnUpload.Click += new System.EventHandler(this.btnUpload_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(440, 336);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 18;
			this.btnClose.Text = "&Close";
			// 
			// FFtpUpload
			// 
			this.AcceptButton = this.btnUpload;
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(524, 368);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnUpload);
			this.Controls.Add(this.lstResult);
			this.Controls.Add(this.txtDirectory);
			this.Controls.Add(this.lblDirectory);
			this.Controls.Add(this.txtPassword);
			this.Controls.Add(this.lblPassword);
			this.Controls.Add(this.txtUser);
			this.Controls.Add(this.lblUser);
			this.Controls.Add(this.chkAnonymous);
			this.Controls.Add(this.nudPort);
			this.Controls.Add(this.lblPort);
			this.Controls.Add(this.txtHost);
			this.Controls.Add(this.lblHost);
			this.Controls.Add(this.txtSiteName);
			this.Controls.Add(this.lblSiteName);
			this.Controls.Add(this.cboSites);
			this.Controls.Add(this.lblSite);
			this.Controls.Add(this.clbFiles);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FFtpUpload";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "FTP - Upload Files";
			((System.ComponentModel.ISupportInitialize)(this.nudPort)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		private DataTable Sites
		{
			get { return _App.FTPList.Tables["FTPLIST"]; }
		}

		/// <summary>
		/// Index 0 is a new site with empty fields; any other fills the fields from its row.
		/// </summary>
		private void cboSites_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataRow row = cboSites.SelectedIndex > 0 ? Sites.Rows[cboSites.SelectedIndex - 1] : null;
			txtSiteName.Text = row == null ? "" : row["FTPSiteName"].ToString();
			txtHost.Text = row == null ? "" : row["FTPHostAddress"].ToString();
			nudPort.Value = row == null ? 21 : (int)row["FTPPort"];
			txtUser.Text = row == null ? "" : row["FTPUserName"].ToString();
			txtPassword.Text = row == null ? "" : row["FTPPassword"].ToString();
			// FTPLoginType 1 means anonymous; a new site starts with it off.
			chkAnonymous.Checked = row != null && (int)row["FTPLoginType"] == 1;
			txtDirectory.Text = row == null ? "/" : row["FTPDirectory"].ToString();
		}

		private void chkAnonymous_CheckedChanged(object sender, System.EventArgs e)
		{
			txtUser.Enabled = !chkAnonymous.Checked;
			txtPassword.Enabled = !chkAnonymous.Checked;
		}

		/// <summary>
		/// Keeps the site in the list, as a new row or over the chosen one, and writes the list to
		/// the same file _App reads at start.
		/// </summary>
		private void StoreSite()
		{
			DataRow row = cboSites.SelectedIndex > 0 ? Sites.Rows[cboSites.SelectedIndex - 1] : Sites.NewRow();
			// A blank site name is replaced by the host, so every stored site has text to show in
			// the combo.
			if (txtSiteName.Text.Trim().Length == 0) txtSiteName.Text = txtHost.Text;
			row["FTPSiteName"] = txtSiteName.Text;
			row["FTPHostAddress"] = txtHost.Text;
			row["FTPPort"] = (int)nudPort.Value;
			row["FTPUserName"] = txtUser.Text;
			row["FTPPassword"] = txtPassword.Text;
			row["FTPLoginType"] = chkAnonymous.Checked ? 1 : 0;
			row["FTPDirectory"] = txtDirectory.Text;
			if (cboSites.SelectedIndex > 0)
			{
				cboSites.Items[cboSites.SelectedIndex] = txtSiteName.Text;
			}
			else
			{
				Sites.Rows.Add(row);
				// Selecting the new entry makes a later Upload update this row instead of adding
				// another.
				cboSites.SelectedIndex = cboSites.Items.Add(txtSiteName.Text);
			}
			string fpath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\pabftplist.dat";
			// The whole DataSet is written with its schema, replacing the file on each store.
			_App.FTPList.WriteXml(fpath, XmlWriteMode.WriteSchema);
		}

		private void btnUpload_Click(object sender, System.EventArgs e)
		{
			// Stored before any file is sent, so the site is kept even when every upload fails.
			StoreSite();
			lstResult.Items.Clear();
			// Slashes are trimmed from both ends and one is put back at the end. Example: "/ads/"
			// gives "ads/", so "a.htm" goes to path /ads/a.htm; "/" gives "" and the file goes to
			// the root.
			string dir = txtDirectory.Text.Trim().Trim('/');
			if (dir.Length > 0) dir += "/";
			foreach (string file in clbFiles.CheckedItems)
			{
				try
				{
					FtpWebRequest req = (FtpWebRequest)WebRequest.Create(
						"ftp://" + txtHost.Text.Trim() + ":" + nudPort.Value.ToString() + "/" + dir + file);
					req.Method = WebRequestMethods.Ftp.UploadFile;
					req.UseBinary = true;
					// Each file gets its own connection, closed when its transfer ends.
					req.KeepAlive = false;
					req.Credentials = chkAnonymous.Checked
						? new NetworkCredential("anonymous", "anonymous@")
						: new NetworkCredential(txtUser.Text, txtPassword.Text);
					// The whole file is read first so its length can be set before the request
					// stream opens.
					byte[] data = File.ReadAllBytes(_outdir + file);
					req.ContentLength = data.Length;
					using (Stream s = req.GetRequestStream())
					{
						s.Write(data, 0, data.Length);
					}
					using (FtpWebResponse resp = (FtpWebResponse)req.GetResponse())
					{
						lstResult.Items.Add(file + ": uploaded (" + resp.StatusDescription.Trim() + ")");
					}
				}
				catch (Exception ex)
				{
					// A failure of one file, including a bad host or login, is listed and the loop
					// goes on.
					lstResult.Items.Add(file + ": failed (" + ex.Message + ")");
				}
				// Lets the list repaint between files, since the uploads run on the UI thread.
				Application.DoEvents();
			}
		}
	}
}
