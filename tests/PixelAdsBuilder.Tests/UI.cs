using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// Starts the main window as _App does, reaches the program's private parts and answers its
	/// modal windows, as a user would.
	/// </summary>
	public static class UI
	{
		private const BindingFlags ALL = BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public;

		public static readonly string Dir = Path.Combine(Path.GetTempPath(), "pab-tests-" + Guid.NewGuid().ToString("N"));

		/// <summary>
		/// A shown main window on a config of its own; the FTP list is made as at start.
		/// </summary>
		public static FMain Main()
		{
			if (_App.Config == null)
			{
				Directory.CreateDirectory(Dir);
				typeof(_App).GetField("_config", ALL).SetValue(null, new Config(Path.Combine(Dir, "tests.xcfg")));
				typeof(_App).GetField("_username", ALL).SetValue(null, "tester");
				typeof(_App).GetMethod("GenerateNewFtpList", ALL).Invoke(null, null);
			}
			FMain f = new FMain();
			f.Show();
			Application.DoEvents();
			return f;
		}

		public static Form[] OpenForms()
		{
			return Application.OpenForms.Cast<Form>().ToArray();
		}

		public static T Field<T>(object o, string name)
		{
			return (T)o.GetType().GetField(name, ALL).GetValue(o);
		}

		public static object Call(object o, string name, params object[] args)
		{
			return o.GetType().GetMethod(name, ALL).Invoke(o, args);
		}

		/// <summary>
		/// Calls a handler of the form with (sender, EventArgs.Empty).
		/// </summary>
		public static void Click(object o, string handler)
		{
			Call(o, handler, o, EventArgs.Empty);
		}

		/// <summary>
		/// Runs action; each modal window it opens goes to respond, which fills it in and says how
		/// it closes. Returns the texts of the message boxes and the names of the other windows.
		/// </summary>
		public static List<string> Answer(Action action, Func<Form, DialogResult> respond)
		{
			List<string> seen = new List<string>();
			HashSet<Form> known = new HashSet<Form>(OpenForms());
			using (Timer timer = new Timer())
			{
				timer.Interval = 20;
				timer.Tick += (s, e) =>
				{
					foreach (Form f in OpenForms())
					{
						if (!f.Visible || !f.Modal || !known.Add(f)) continue;
						FieldInfo text = f.GetType().GetField("msgbox_text", ALL);
						seen.Add(text != null ? (string)text.GetValue(f) : f.Name);
						f.DialogResult = respond(f);
					}
				};
				timer.Start();
				action();
			}
			return seen;
		}

		/// <summary>
		/// Answers every window with the same result.
		/// </summary>
		public static List<string> Answer(Action action, DialogResult result)
		{
			return Answer(action, f => result);
		}

		/// <summary>
		/// Runs action with Shift and/or Control held down, as Control.ModifierKeys reads them.
		/// </summary>
		public static void WithKeys(Keys keys, Action action)
		{
			Type x11 = typeof(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11");
			object keyboard = x11.GetField("Keyboard", ALL).GetValue(null);
			byte[] state = (byte[])keyboard.GetType().GetField("key_state_table", ALL).GetValue(keyboard);
			int vk = keys == Keys.Shift ? 0x10 : 0x11;
			state[vk] = 0x80;
			try { action(); }
			finally { state[vk] = 0; }
		}

		/// <summary>
		/// Moves the mouse onto a square of the grid and clicks it, with keys held.
		/// </summary>
		public static void ClickSquare(PixelGrid grid, int col, int row, Keys keys = Keys.None)
		{
			MoveTo(grid, col, row);
			Action click = () => Call(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, grid.GetSquareXPos(col) + 2, grid.GetSquareYPos(row) + 2, 0));
			if (keys == Keys.None) click(); else WithKeys(keys, click);
		}

		public static void MoveTo(PixelGrid grid, int col, int row)
		{
			grid.Refresh();
			Call(grid, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, grid.GetSquareXPos(col) + 2, grid.GetSquareYPos(row) + 2, 0));
		}

		/// <summary>
		/// A picture file of the given size, in colour bands; 32-bit ARGB unless another format is asked.
		/// </summary>
		public static string Picture(string name, int width, int height, PixelFormat format = PixelFormat.Format32bppArgb)
		{
			string path = Path.Combine(Dir, name);
			using (Bitmap bmp = new Bitmap(width, height, format))
			{
				for (int x = 0; x < width; x++)
					for (int y = 0; y < height; y++)
						bmp.SetPixel(x, y, Color.FromArgb(x * 255 / width, y * 255 / height, 128));
				bmp.Save(path, System.Drawing.Imaging.ImageFormat.Png);
			}
			return path;
		}

		/// <summary>
		/// Runs action with a desktop opener (xdg-open) that notes what it is asked to open.
		/// </summary>
		public static string[] Opened(Action action)
		{
			string bin = Path.Combine(Dir, "bin");
			string log = Path.Combine(Dir, "opened.txt");
			Directory.CreateDirectory(bin);
			File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh\necho \"$1\" >> '" + log + "'\n");
			System.Diagnostics.Process.Start("chmod", "+x " + Path.Combine(bin, "xdg-open")).WaitForExit();
			File.Delete(log);
			string path = Environment.GetEnvironmentVariable("PATH");
			Environment.SetEnvironmentVariable("PATH", bin + ":" + path);
			try { action(); }
			finally { Environment.SetEnvironmentVariable("PATH", path); }
			for (int i = 0; i < 100 && !File.Exists(log); i++) System.Threading.Thread.Sleep(50);
			System.Threading.Thread.Sleep(100);
			return File.Exists(log) ? File.ReadAllLines(log) : new string[0];
		}

		/// <summary>
		/// What the user types into the next file dialogs, a line each.
		/// </summary>
		public static void Typed(params string[] lines)
		{
			string file = Path.Combine(Dir, "answers-" + Guid.NewGuid().ToString("N") + ".txt");
			File.WriteAllLines(file, lines);
			Environment.SetEnvironmentVariable("COMDLG_ANSWERS", file);
		}
	}
}
