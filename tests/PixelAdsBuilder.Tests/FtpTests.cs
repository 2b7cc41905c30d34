/*
 * Starts pyftpdlib as a child process on a free loopback port for each test, with a root folder of
 * its own, and uploads a built project through FFtpUpload. The constructor waits until the server
 * accepts connections, and Dispose kills it. Upload runs everything from save to report; the tests
 * check the files that arrive and a refused login.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// FTP upload of the built files to a real FTP server on this machine (pyftpdlib).
	/// </summary>
	public class FtpTests : IDisposable
	{
		private readonly string _root = Path.Combine(UI.Dir, "ftproot-" + Guid.NewGuid().ToString("N"));
		private readonly int _port;
		private readonly Process _server;

		public FtpTests()
		{
			Directory.CreateDirectory(_root);
			// Listening on port 0 lets the system pick a free port, which is read and then
			// released for the server to bind.
			TcpListener free = new TcpListener(IPAddress.Loopback, 0);
			free.Start();
			_port = ((IPEndPoint)free.LocalEndpoint).Port;
			free.Stop();
			_server = Process.Start(new ProcessStartInfo("/usr/bin/python3",
				"-m pyftpdlib -i 127.0.0.1 -p " + _port + " -w -u pab -P secret -d " + _root) { UseShellExecute = false });
			// Up to 100 tries 100 ms apart, about ten seconds, until the server accepts a
			// connection.
			for (int i = 0; i < 100; i++)
			{
				try { using (new TcpClient("127.0.0.1", _port)) break; }
				catch (SocketException) { System.Threading.Thread.Sleep(100); }
			}
		}

		public void Dispose()
		{
			_server.Kill();
			_server.WaitForExit();
		}

		/// <summary>
		/// Saves and builds a project, opens FTP - Upload Files, types the site in and uploads;
		/// returns the dialog's report.
		/// </summary>
		private string[] Upload(FMain f, string project, string password)
		{
			PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
			Directory.CreateDirectory(Path.Combine(UI.Dir, project));
			grid.Save(Path.Combine(UI.Dir, project, project + ".xpix"));
			// The build dialog is accepted unchanged, which yields the three files that the
			// reports list.
			UI.Answer(() => UI.Call(f, "DoBuild"), DialogResult.OK);
			string[] report = null;
			UI.Answer(() => UI.Click(f, "mnuFtpUpload_Click"), d =>
			{
				FFtpUpload up = (FFtpUpload)d;
				up.txtSiteName.Text = "local " + project;
				up.txtHost.Text = "127.0.0.1";
				up.nudPort.Value = _port;
				up.txtUser.Text = "pab";
				up.txtPassword.Text = password;
				UI.Click(up, "btnUpload_Click");
				// The report lines are read straight after the click, before the dialog is
				// cancelled.
				report = up.lstResult.Items.Cast<string>().ToArray();
				return DialogResult.Cancel;
			});
			return report;
		}

		[Fact]
		public void BuiltFilesArriveByteForByteAndTheSiteIsKept()
		{
			using (FMain f = UI.Main())
			{
				string[] report = Upload(f, "upload", "secret");
				string outdir = Path.Combine(UI.Dir, "upload", "_pab_output");
				string[] built = { "pixelads.xsl", "upload_ads.png", "upload_map.xml" };
				// Each built file gives one line carrying the server's 226 reply; the lines are
				// compared sorted.
				Assert.Equal(built.Select(n => n + ": uploaded (226 Transfer complete.)").ToArray(), report.OrderBy(r => r).ToArray());
				foreach (string name in built)
					Assert.Equal(File.ReadAllBytes(Path.Combine(outdir, name)), File.ReadAllBytes(Path.Combine(_root, name)));
				// The site typed in, with its port, is kept in pabftplist.dat under the local
				// application data folder.
				string list = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "pabftplist.dat"));
				Assert.Contains("<FTPSiteName>local upload</FTPSiteName>", list);
				Assert.Contains("<FTPPort>" + _port + "</FTPPort>", list);
			}
		}

		[Fact]
		public void ARefusedLoginIsReportedNotThrown()
		{
			using (FMain f = UI.Main())
			{
				string[] report = Upload(f, "refused", "wrong");
				// A wrong password gives one failure line per file and leaves the root empty.
				Assert.Equal(3, report.Length);
				Assert.All(report, r => Assert.Contains(": failed (", r));
				Assert.Empty(Directory.GetFiles(_root));
			}
		}
	}
}
