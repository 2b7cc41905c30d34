/*
 * Drives FMain through its private handlers to check what a build writes, and tests the two colour
 * quantizers and the preview zoom on their own. Windows the program opens modally are answered
 * through UI.Answer, whose returned list names each one answered. File dialogs take their paths
 * from UI.Typed in the order queued.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using PixelAdsBuilder.Forms;
using Xunit;

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// Build output and previews.
	/// </summary>
	public class BuildTests
	{
		/// <summary>
		/// A saved project with two picture groups, each with its URL and tooltip.
		/// </summary>
		private static PixelGrid TwoGroups(FMain f, string name)
		{
			PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
			// Each picture covers two squares of 10 pixels: 20 x 10 for a pair side by side, 10 x
			// 20 for a pair one above the other.
			string[] pictures = { UI.Picture("red.png", 20, 10), UI.Picture("blue.png", 10, 20) };
			Point[][] places = { new[] { new Point(1, 1), new Point(2, 1) }, new[] { new Point(4, 2), new Point(4, 3) } };
			for (int i = 0; i < 2; i++)
			{
				UI.ClickSquare(grid, places[i][0].X, places[i][0].Y);
				// Shift-click selects the pair, and the picture is queued before DoPictureInsert
				// opens its file dialog.
				UI.ClickSquare(grid, places[i][1].X, places[i][1].Y, Keys.Shift);
				UI.Typed(pictures[i]);
				UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK);
				UI.Field<TextBox>(f, "txtSQUrl").Text = "http://ads.example/" + i;
				UI.Field<TextBox>(f, "txtSQToolTip").Text = "Ad " + i;
				UI.Click(f, "btnApplySquareInfo_Click");
			}
			string dir = Path.Combine(UI.Dir, name);
			Directory.CreateDirectory(dir);
			// The project gets its own folder because the build writes _pab_output beside the
			// project file.
			Assert.True(grid.Save(Path.Combine(dir, name + ".xpix")));
			return grid;
		}

		[Fact]
		public void BuildWritesPictureMapStylesheetAndSamplePage()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = TwoGroups(f, "site");
				var seen = UI.Answer(() => UI.Call(f, "DoBuild"), d =>
				{
					// Ticking both boxes in the build dialog adds the snippet and the sample page
					// to the output, and the preview that follows must show two pages.
					if (d is FBuild)
					{
						((FBuild)d).chkXmlImplSnippet.Checked = true;
						((FBuild)d).chkXmlSample.Checked = true;
					}
					else
					{
						Assert.Equal(2, ((FMultiPreview)d).PageCount);
					}
					return DialogResult.OK;
				});
				Assert.Equal(new[] { "FBuild", "FMultiPreview" }, seen);
				string outdir = Path.Combine(UI.Dir, "site", "_pab_output");
				Assert.Equal(new[] { "pixelads.xsl", "site_ads.png", "site_map.xml", "site_sample.html", "site_snippet.txt" },
					Directory.GetFiles(outdir).Select(Path.GetFileName).OrderBy(n => n).ToArray());
				using (Bitmap png = new Bitmap(Path.Combine(outdir, "site_ads.png")))
				{
					// 15 x 20 squares of 10 pixels give 150 x 200. Pixel 15,0 lies in square
					// column 2, row 1, so its colour comes from the first picture and not from the
					// background.
					Assert.Equal(new Size(150, 200), png.Size);
					Assert.Equal(Color.FromArgb(191, 0, 128).ToArgb(), png.GetPixel(15, 0).ToArgb());
				}
				XmlDocument map = new XmlDocument();
				map.Load(Path.Combine(outdir, "site_map.xml"));
				Assert.Equal("site_ads.png", map.DocumentElement.GetAttribute("imagefilename"));
				string[] areas = map.SelectNodes("/pixelads/area").Cast<XmlElement>()
					.Select(a => a.GetAttribute("coords") + " " + a.GetAttribute("href") + " " + a.GetAttribute("title")).ToArray();
				// Square column c, row r maps to x from (c - 1) * 10 and y from (r - 1) * 10, so
				// square 4,2 gives 30,10,40,20. Each square gets an area of its own, in group
				// order.
				Assert.Equal(new[] {
					"0,0,10,10 http://ads.example/0 Ad 0", "10,0,20,10 http://ads.example/0 Ad 0",
					"30,10,40,20 http://ads.example/1 Ad 1", "30,20,40,30 http://ads.example/1 Ad 1" }, areas);
				string sample = File.ReadAllText(Path.Combine(outdir, "site_sample.html"));
				Assert.Contains("src=\"site_map.xml\" width=\"150\" height=\"200\"", sample);
				Assert.DoesNotContain("#", sample.Replace("#f0f0f0", ""));
				// Explore Output hands the output folder, with a trailing separator, to the
				// desktop.
				Assert.Equal(new[] { outdir + Path.DirectorySeparatorChar }, UI.Opened(() => UI.Click(f, "mnuExploreOut_Click")));
			}
		}
	
		/// <summary>
		/// Red is x * 4 and green is y * 4 (0 to 252), and blue is x * y mod 256, so nearly every
		/// pixel differs and a quantizer must merge colours.
		/// </summary>
		private static Bitmap Colourful()
		{
			Bitmap bmp = new Bitmap(64, 64);
			for (int x = 0; x < 64; x++)
				for (int y = 0; y < 64; y++)
					bmp.SetPixel(x, y, Color.FromArgb(x * 4, y * 4, (x * y) % 256));
			return bmp;
		}

		[Fact]
		public void OctreeQuantizerKeepsAtMostMaxColorsThatLookLikeTheSource()
		{
			using (Bitmap source = Colourful())
			using (Bitmap gif = new OctreeQuantizer(255, 8).Quantize(source))
			{
				Assert.Equal(PixelFormat.Format8bppIndexed, gif.PixelFormat);
				var used = new System.Collections.Generic.HashSet<int>();
				double error = 0;
				for (int x = 0; x < 64; x++)
					for (int y = 0; y < 64; y++)
					{
						Color a = source.GetPixel(x, y), b = gif.GetPixel(x, y);
						used.Add(b.ToArgb());
						error += Math.Abs(a.R - b.R) + Math.Abs(a.G - b.G) + Math.Abs(a.B - b.B);
					}
				// At least 100 palette entries must be in use. The mean error per channel, summed
				// over 4096 pixels and 3 channels, must stay at 12 or below.
				Assert.InRange(used.Count, 100, 255);
				Assert.InRange(error / (64 * 64 * 3), 0, 12);
			}
			using (Bitmap few = new Bitmap(4, 1))
			{
				// Three distinct colours fit the palette, so each must come back exact.
				few.SetPixel(0, 0, Color.Red); few.SetPixel(1, 0, Color.Lime); few.SetPixel(2, 0, Color.Red); few.SetPixel(3, 0, Color.FromArgb(1, 2, 3));
				using (Bitmap q = new OctreeQuantizer(255, 8).Quantize(few))
					Assert.Equal(new[] { Color.Red.ToArgb(), Color.Lime.ToArgb(), Color.Red.ToArgb(), Color.FromArgb(1, 2, 3).ToArgb() },
						Enumerable.Range(0, 4).Select(x => q.GetPixel(x, 0).ToArgb()).ToArray());
			}
		}

		[Fact]
		public void GrayscaleQuantizerGivesEachPixelTheGreyOfItsLuminance()
		{
			using (Bitmap source = Colourful())
			using (Bitmap grey = new GrayscaleQuantizer().Quantize(source))
			{
				Assert.Equal(PixelFormat.Format8bppIndexed, grey.PixelFormat);
				Assert.All(grey.Palette.Entries, c => Assert.True(c.R == c.G && c.G == c.B));
				Color s = source.GetPixel(40, 20), g = grey.GetPixel(40, 20);
				// At 40,20 the source is 160, 80, 32 (800 mod 256), and 160 * 0.299 + 80 * 0.587 +
				// 32 * 0.114 = 98.448, which rounds to grey 98.
				Assert.Equal((int)Math.Round(s.R * 0.299 + s.G * 0.587 + s.B * 0.114), g.R);
			}
		}

		[Fact]
		public void PreviewZoomsWithinPictureBoxExRange()
		{
			using (FMain f = UI.Main())
			{
				var seen = UI.Answer(() => UI.Click(f, "mnuPreview_Click"), d =>
				{
					FPreview p = (FPreview)d;
					Button zin = UI.Field<Button>(p, "btnZoomIn"), zout = UI.Field<Button>(p, "btnZoomOut");
					Assert.Equal(new Size(150, 200), p.pb.Image.Size);
					Assert.False(zout.Enabled);
					Func<int> pastEdge = () =>
					{
						using (Bitmap shown = new Bitmap(p.pb.Width, p.pb.Height))
						{
							p.pb.DrawToBitmap(shown, new Rectangle(Point.Empty, shown.Size));
							// Point 170,20 is past the picture's 150-pixel width at the starting
							// zoom, so it shows BackColor; after one Zoom In it must show picture
							// pixel 113,13.
							return shown.GetPixel(170, 20).ToArgb();
						}
					};
					Assert.Equal(p.pb.BackColor.ToArgb(), pastEdge());
					UI.Click(p, "btnZoomIn_Click");
					Assert.Equal(((Bitmap)p.pb.Image).GetPixel(113, 13).ToArgb(), pastEdge());
					int clicks = 1;
					// clicks already counts the first Zoom In and rises with each further click,
					// so on exit it is the total number of clicks that disable Zoom In: 38.
					for (; zin.Enabled; clicks++) UI.Click(p, "btnZoomIn_Click");
					Assert.Equal(38, clicks);
					Assert.True(zout.Enabled);
					UI.Click(p, "btnZoomOut_Click");
					Assert.True(zin.Enabled);
					return DialogResult.Cancel;
				});
				Assert.Equal(new[] { "FPreview" }, seen);
			}
		}
	}
}
