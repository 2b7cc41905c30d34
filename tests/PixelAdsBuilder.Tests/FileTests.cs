/*
 * Exercises New, Open, Save As, the recent-files menu, Insert Image and background Browse on
 * FMain, and uses the open and import dialogs on their own. UI.Answer returns the names of the
 * forms and the texts of the message boxes it answered.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// Open, Save, Insert image and Background image through the file dialogs; what the user
	/// types into them comes from COMDLG_ANSWERS.
	/// </summary>
	public class FileTests
	{
		[Fact]
		public void SaveAsEnforcesXpixAndOpenAndRecentReopenTheProject()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				// A group of empty squares first, so group and image ids differ.
				UI.ClickSquare(grid, 5, 5);
				UI.ClickSquare(grid, 6, 5, Keys.Control);
				// The two Ctrl-clicked squares become a group that holds no picture.
				grid.GroupAllSelected();
				UI.ClickSquare(grid, 1, 1);
				UI.ClickSquare(grid, 2, 2, Keys.Shift);
				string saved = Path.Combine(UI.Dir, "shop.xpix");
				// Four answers are queued for this test's file dialogs and taken in order; the
				// Open further down queues nothing of its own.
				UI.Typed(UI.Picture("shop.png", 20, 20), Path.Combine(UI.Dir, "shop.txt"), saved, saved);
				UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK);
				UI.Call(f, "DoSaveAs");
				Assert.True(File.Exists(saved));
				Assert.Equal("Pixel Ads Builder (DEMO) - [shop.xpix]", f.Text);
				MenuItem recent = UI.Field<MenuItem>(f, "mnuRecent");
				// The first recent entry is the full path after "&1  ", which makes 1 its access
				// key.
				Assert.Equal("&1  " + saved, recent.MenuItems[0].Text);

				UI.Answer(() => UI.Call(f, "DoNew"), DialogResult.OK);
				// A group ID of -1 marks a square outside any group, so New kept nothing of the
				// project.
				Assert.Equal(-1, grid.GetSquare(1, 1).GroupID);
				Assert.Empty(UI.Answer(() => UI.Call(f, "DoOpen"), DialogResult.OK));
				Assert.True(grid.GetSquare(2, 2).HaveImage);
				Assert.Equal(saved, grid.FullFileName);

				UI.Answer(() => UI.Call(f, "DoNew"), DialogResult.OK);
				// Calling the recent item's handler reopens the file; square 1,2 lies in the 1,1
				// to 2,2 picture.
				UI.Call(f, "MRUClick", recent.MenuItems[0], EventArgs.Empty);
				Assert.True(grid.GetSquare(1, 2).HaveImage);
				// 15 x 20 gives 300 squares; only the four picture squares count as taken, not the
				// empty group.
				Assert.Equal("Squares total: 300  free: 296  taken: 4", UI.Field<StatusBarPanel>(f, "stbpanFree").Text);
			}
		}

		[Fact]
		public void UnsavedChangesAreAskedAboutBeforeNewAndOpen()
		{
			using (FMain f = UI.Main())
			{
				UI.Field<PixelGrid>(f, "pixgrid").IsDirty = true;
				UI.Typed(Path.Combine(UI.Dir, "never-opened.xpix"));
				// Cancel on the unsaved-changes question ends Open, and the list holds that
				// question alone.
				var seen = UI.Answer(() => UI.Call(f, "DoOpen"), DialogResult.Cancel);
				Assert.Equal(new[] { "'untitled' is changed but not saved. Do you want to save it?" }, seen);
				// No discards the changes, so New goes on to FNew, which is cancelled.
				seen = UI.Answer(() => UI.Call(f, "DoNew"), d => d is FNew ? DialogResult.Cancel : DialogResult.No);
				Assert.Equal(new[] { "'untitled' is changed but not saved. Do you want to save it?", "FNew" }, seen);
			}
		}

		[Fact]
		public void OpenDialogShowsTheProjectInfo()
		{
			string good = Path.Combine(UI.Dir, "info.xpix");
			string old = Path.Combine(UI.Dir, "old.xpix");
			string broken = Path.Combine(UI.Dir, "broken.xpix");
			Directory.CreateDirectory(UI.Dir);
			File.WriteAllText(good, "<pixeladsgrid><info columns=\"20\" rows=\"10\" freesquares=\"150\"/></pixeladsgrid>");
			File.WriteAllText(old, "<pixeladsgrid><info columns=\"8\" rows=\"5\"/></pixeladsgrid>");
			File.WriteAllText(broken, "<pixeladsgrid>");
			UI.Main().Dispose();
			// Each ShowDialog takes the next queued path, and the info panel is filled from that
			// file's info element.
			UI.Typed(good, old, broken);
			using (CDLGOpen dlg = new CDLGOpen())
			{
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				CDLGProjectInfo info = UI.Field<CDLGProjectInfo>(dlg, "_opninfo");
				// 20 x 10 gives 200 squares and 20000 pixels, 100 per square; 200 less 150 free
				// leaves 50 taken.
				Assert.Equal(new[] { "Columns: 20", "Rows: 10", "Total squares: 200", "Total pixels: 20000", "Free squares: 150", "Taken squares: 50" },
					new[] { info.lblCols.Text, info.lblRows.Text, info.lblTotalSq.Text, info.lblTotalPix.Text, info.lblFree.Text, info.lblTaken.Text });
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				info = UI.Field<CDLGProjectInfo>(dlg, "_opninfo");
				// The file without freesquares still loads; only the free count is reported as
				// missing.
				Assert.Equal(new[] { "Columns: 8", "Free squares: not avaiable" }, new[] { info.lblCols.Text, info.lblFree.Text });
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				info = UI.Field<CDLGProjectInfo>(dlg, "_opninfo");
				// A file that does not parse shows lblLoaded, yet the dialog still returns OK with
				// that name.
				Assert.True(info.lblLoaded.Visible);
				Assert.Equal(broken, dlg.FileName);
			}
		}

		[Fact]
		public void InsertImageNeedsFreeSelectedSquaresAndShowsAPreview()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				var seen = UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK);
				Assert.Equal(new[] { "You must select squares where you want to import picture!" }, seen);

				string picture = UI.Picture("preview.png", 30, 20);
				UI.ClickSquare(grid, 2, 2);
				UI.Typed(picture);
				// Used alone, the import dialog previews the picture and shows its size.
				CDLGImportImage dlg = new CDLGImportImage("Insert Image", "&Insert");
				Assert.Equal(DialogResult.OK, dlg.ShowDialog(f));
				CDLGImageInfo info = UI.Field<CDLGImageInfo>(dlg, "_imginfo");
				Assert.Equal(new[] { "Width: 30 pixels", "Height: 20 pixels" }, new[] { info.lblDimWidth.Text, info.lblDimHeight.Text });
				Assert.Equal(new System.Drawing.Size(30, 20), info.pic.Image.Size);
				dlg.Dispose();

				UI.Typed(picture);
				UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK);
				Assert.True(grid.GetSquare(2, 2).HaveImage);
				UI.ClickSquare(grid, 3, 3, Keys.Shift);
				UI.Typed(picture);
				// Shift-click from 2,2 takes in the square that already holds a picture, so the
				// insert is refused and 3,3 stays empty.
				seen = UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK);
				Assert.Equal(new[] { "Col:2 Row:2 is alredy taken!" }, seen);
				Assert.False(grid.GetSquare(3, 3).HaveImage);
			}
		}

		[Fact]
		public void BackgroundImageIsChosenWithBrowse()
		{
			using (FMain f = UI.Main())
			{
				string picture = UI.Picture("background.png", 40, 40);
				UI.Typed(picture);
				UI.Click(f, "btnBIBrowse_Click");
				// Browse puts the answered path in the file name box and enables Apply.
				Assert.Equal(picture, UI.Field<TextBox>(f, "txtBIFileName").Text);
				Assert.True(UI.Field<Button>(f, "btnApplyBackImage").Enabled);
			}
		}
	}
}
