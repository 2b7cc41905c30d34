/*
 * Starts the program's executable in an application domain of its own, over a config holding only
 * an XML declaration, and checks what its main window showed and what it passed to the desktop
 * opener. WatchMainWindow runs inside that domain before the program starts. It records the grid
 * size, status text and title under the domain data key "grid" and triggers the help handler. The
 * test then reads that record back across the domain boundary.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace PixelAdsBuilder.Tests
{
	public class StartTests
	{
		// Runs in the program's own domain: once the main window idles, note what it shows, ask
		// for help and close it.
		internal static void WatchMainWindow()
		{
			Application.Idle += (s, e) =>
			{
				foreach (Form f in UI.OpenForms())
				{
					// Idle fires repeatedly, so the "grid" entry doubles as a done flag and only
					// the first enabled main window is recorded.
					if (!(f is FMain) || !f.Enabled || AppDomain.CurrentDomain.GetData("grid") != null) continue;
					PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
					AppDomain.CurrentDomain.SetData("grid", grid.Columns + "x" + grid.Rows + "|" + UI.Field<StatusBarPanel>(f, "stbpanGridInfo").Text + "|" + f.Text);
					UI.Click(f, "menuItem19_Click");
					f.Close();
				}
			};
		}

		[Fact]
		public void ProgramStartsWithA15By20GridAndOpensItsHelp()
		{
			string exe = typeof(FMain).Assembly.Location;
			string cfg = Path.ChangeExtension(exe, ".xcfg");
			// A config cut off after its declaration starts afresh.
			File.WriteAllText(cfg, "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			AppDomain domain = AppDomain.CreateDomain("program", null, AppDomain.CurrentDomain.BaseDirectory, null, false);
			try
			{
				// This must come before ExecuteAssembly so that the Idle hook is already set when
				// the program's message loop starts.
				domain.DoCallBack(WatchMainWindow);
				string[] opened = UI.Opened(() => domain.ExecuteAssembly(exe));
				Assert.Equal(new[] { Path.Combine(Path.GetDirectoryName(exe), "help.chm") }, opened);
				Assert.True(File.Exists(opened[0]));
				// The record is split on '|' into columns x rows, status panel text and window
				// title, as joined when the window idled.
				string[] seen = ((string)domain.GetData("grid")).Split('|');
				Assert.Equal("15x20", seen[0]);
				Assert.Equal("Square grid: 15 x 20 / spacing: 0 pixels", seen[1]);
				Assert.Equal("Pixel Ads Builder (DEMO) - [untitled]", seen[2]);
				Assert.Contains("PABDLG", File.ReadAllText(cfg));
				Assert.True(File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "pabftplist.dat")));
			}
			finally
			{
				AppDomain.Unload(domain);
			}
		}
	}
}
