/*
 * Starts the Windows Forms program: it shows a splash form, builds the main form in a disabled
 * state, loads configuration from an .xcfg file beside the executable, and loads or creates the
 * FTP site list in local application data. After that it runs the message loop. Static properties
 * give the rest of the program the config, its global and per-user sections, and the FTP data set.
 */
using System;
using System.Text;

namespace PixelAdsBuilder
{
	public class _App
	{
        private const string GRID_SIZE = "";
		[STAThread]
		static void Main()
		{
            Splash f;

            // Decodes the base64 constant as UTF-8 text into the public field.
            _grid_size = Encoding.UTF8.GetString(Convert.FromBase64String(_App.GRID_SIZE));
            _appcontext = new System.Windows.Forms.ApplicationContext();

            f = new Splash();
            f.Show();
            f.Update();
            // Update paints the splash before Sleep blocks the UI thread, so the splash is visible
            // for at least a second.
            System.Threading.Thread.Sleep(1000);

			_mfrm = new FMain();
			// The form stays disabled with a wait cursor until loading finishes and is re-enabled
			// below.
			_mfrm.Enabled = false;
			_mfrm.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			_username = System.Environment.UserName;
			// Replace changes every ".exe" in the whole path, so a folder name containing it
			// changes too.
			_config = new Config(System.Reflection.Assembly.GetEntryAssembly().Location.Replace(".exe", ".xcfg"));

			// Owning the splash keeps it above the main form while both are shown.
			_mfrm.AddOwnedForm(f);
			_mfrm.Show();
			_mfrm.Refresh();
            _mfrm.Invalidate();

            string fpath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\pabftplist.dat";
            if (System.IO.File.Exists(fpath))
            {
                try
                {
                    // Auto mode reads the embedded schema as well as the rows. If reading throws,
                    // the list is regenerated, which overwrites the file with an empty list.
                    _ftplist.ReadXml(fpath, System.Data.XmlReadMode.Auto);
                }
                catch
                {
                    GenerateNewFtpList();
                }
            }
            else
            {
                GenerateNewFtpList();
            }

			System.Threading.Thread.Sleep(1500);
			_mfrm.RemoveOwnedForm(f);
			f.Dispose();
			f = null;
			
            _mfrm.Enabled = true;
			_mfrm.Cursor = System.Windows.Forms.Cursors.Default;

            // Setting MainForm makes the message loop end when this form closes.
            _appcontext.MainForm = _mfrm;
            System.Windows.Forms.Application.Run(_appcontext);
        }

        /// <summary>
        /// Opens a file, folder or URL with the desktop's program for it. Mono's shell execute
        /// does not reach the desktop's opener, so off Windows xdg-open is started directly;
        /// a missing file throws as Process.Start does.
        /// </summary>
        public static void Open(string target)
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                System.Diagnostics.Process.Start(target);
            else if (!target.Contains("://") && !System.IO.File.Exists(target) && !System.IO.Directory.Exists(target))
                throw new System.IO.FileNotFoundException("Cannot find " + target);
            else
                System.Diagnostics.Process.Start("xdg-open", "\"" + target.Replace("\"", "\\\"") + "\"");
        }

        public static Config Config { get { return _config; } }

        public static ConfigSection GlobalConfig { get { return _config["__global__"]; } }
        /// <summary>
        /// The section is keyed by the OS user name captured in Main, so it depends on Main having
        /// run.
        /// </summary>
        public static ConfigSection UserConfig { get { return _config[_username]; } }

        public static System.Data.DataSet FTPList { get { return _ftplist; } }

        private static void GenerateNewFtpList()
        {
            _ftplist = new System.Data.DataSet("PABFTP");

            System.Data.DataTable dtftp = new System.Data.DataTable("FTPLIST");
            _ftplist.Tables.Add(dtftp);
            System.Data.DataColumn dc = new System.Data.DataColumn("FTPID", typeof(System.Int32));
            // With the default seed and step, new rows get IDs 0, 1, 2 and so on.
            dc.AutoIncrement = true;
            dc.Unique = true;
            dtftp.Columns.Add(dc);
            dtftp.Columns.Add(new System.Data.DataColumn("FTPSiteName", typeof(System.String)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPHostAddress", typeof(System.String)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPUserName", typeof(System.String)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPPassword", typeof(System.String)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPPort", typeof(System.Int32)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPLoginType", typeof(System.Int32)));
            dtftp.Columns.Add(new System.Data.DataColumn("FTPDirectory", typeof(System.String)));

            string fpath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\pabftplist.dat";
            // WriteSchema stores the column types, so a later ReadXml restores them.
            _ftplist.WriteXml(fpath, System.Data.XmlWriteMode.WriteSchema);
        }

		public static string _grid_size = string.Empty;

		static string _username;
        /// <summary>
        /// Starts as an empty data set, so FTPList returns a non-null value before loading.
        /// </summary>
        static System.Data.DataSet _ftplist = new System.Data.DataSet("PABFTP");
		static Config _config;
        static System.Windows.Forms.ApplicationContext _appcontext;
		static FMain _mfrm; //main form
	}
}
