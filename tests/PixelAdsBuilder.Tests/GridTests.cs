/*
 * Covers FMain's grid editing: selection, square and group properties, undo, background and grid
 * settings, zoom, row and column changes, options and exit. Tests reach private fields and
 * handlers through UI.Field, UI.Call and UI.Click, and read results from the grid and from the
 * status bar panels. WithPicture prepares a 2 x 2 picture group that several tests start from.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace PixelAdsBuilder.Tests
{
	/// <summary>
	/// The grid-editing jobs, through FMain and PixelGrid as the program joins them.
	/// </summary>
	public class GridTests
	{
		private static string Status(FMain f, string panel)
		{
			return UI.Field<StatusBarPanel>(f, panel).Text;
		}

		[Fact]
		public void NewProjectMakesAFreshGridOfTheChosenSize()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				var seen = UI.Answer(() => UI.Call(f, "DoNew"), d =>
				{
					((FNew)d).nudCols.Value = 10;
					((FNew)d).nudRows.Value = 6;
					return DialogResult.OK;
				});
				Assert.Equal(new[] { "FNew" }, seen);
				Assert.Equal(10, grid.Columns);
				Assert.Equal(6, grid.Rows);
				// New resets spacing to 0 and leaves the grid clean.
				Assert.Equal("Square grid: 10 x 6 / spacing: 0 pixels", Status(f, "stbpanGridInfo"));
				Assert.Equal("Squares total: 60  free: 60  taken: 0", Status(f, "stbpanFree"));
				Assert.False(grid.IsDirty);
			}
		}

		[Fact]
		public void SquaresAreSelectedByClickCtrlClickAndShiftClickInEveryDirection()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				// Click selects 3,2 alone; Ctrl-click adds 5,4 and a second Ctrl-click removes it
				// again, and the status uses "square" for one.
				UI.ClickSquare(grid, 3, 2);
				UI.ClickSquare(grid, 5, 4, Keys.Control);
				Assert.Equal("Selected: 2 squares", Status(f, "stbpanSelected"));
				UI.ClickSquare(grid, 5, 4, Keys.Control);
				Assert.Equal("Selected: 1 square", Status(f, "stbpanSelected"));

				// Shift-click from 5,5 to a corner two squares off in each direction selects the 3
				// x 3 block between them; for corner 3,7 the middle checked is ((3 + 5) / 2, (7 +
				// 5) / 2) = 4,6.
				foreach (Point corner in new[] { new Point(7, 7), new Point(3, 3), new Point(3, 7), new Point(7, 3) })
				{
					UI.ClickSquare(grid, 5, 5);
					UI.ClickSquare(grid, corner.X, corner.Y, Keys.Shift);
					Assert.Equal("Selected: 9 squares", Status(f, "stbpanSelected"));
					Assert.True(grid.GetSquare(corner.X, corner.Y).IsSelected);
					Assert.True(grid.GetSquare((corner.X + 5) / 2, (corner.Y + 5) / 2).IsSelected);
				}

				UI.MoveTo(grid, 4, 6);
				Assert.Equal("Mouse over col: 4  row: 6", Status(f, "stbpanMouseOver"));
				// Leaving the grid empties the mouse-over panel.
				UI.Call(grid, "OnMouseLeave", EventArgs.Empty);
				Assert.Equal("", Status(f, "stbpanMouseOver"));
			}
		}
	
		/// <summary>
		/// Selects columns 2..3 of rows 2..3 and inserts a 20 x 20 picture there.
		/// </summary>
		private static PixelGrid WithPicture(FMain f)
		{
			PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
			UI.ClickSquare(grid, 2, 2);
			UI.ClickSquare(grid, 3, 3, Keys.Shift);
			UI.Typed(UI.Picture("logo.png", 20, 20));
			// An empty list means the insert raised no message, because the four squares were
			// free.
			Assert.Empty(UI.Answer(() => UI.Call(f, "DoPictureInsert"), DialogResult.OK));
			return grid;
		}

		[Fact]
		public void SquarePropertiesApplyToTheGroupWhichCanBeSelectedAndCleared()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = WithPicture(f);
				Assert.Equal("Squares total: 300  free: 296  taken: 4", Status(f, "stbpanFree"));
				UI.ClickSquare(grid, 3, 2);
				Assert.Equal("http://", UI.Field<TextBox>(f, "txtSQUrl").Text);
				// Clicking 3,2 shows the group's default URL, and the group list holds its other
				// squares as column, tab, row, without 3,2 itself.
				Assert.Equal(new object[] { "  2\t2", "  2\t3", "  3\t3" }, new System.Collections.ArrayList(UI.Field<ListBoxEx>(f, "lbgroup").Items).ToArray());

				UI.Field<TextBox>(f, "txtSQUrl").Text = "http://example.com/";
				UI.Field<TextBox>(f, "txtSQToolTip").Text = "Example";
				UI.Field<TextBox>(f, "txtGroupName").Text = "Logo";
				// Editing the boxes enables Apply; the info is stored once for the group and read
				// back through any member, here 2,3.
				Assert.True(UI.Field<Button>(f, "btnApplySquareInfo").Enabled);
				UI.Click(f, "btnApplySquareInfo_Click");
				AdvInfo info = grid.GetInfoByGroup(grid.GetSquare(2, 3).GroupID);
				Assert.Equal(new[] { "http://example.com/", "Example", "Logo" }, new[] { info.URL, info.ToolTip, info.GroupName });

				UI.Click(f, "btnSelectAllInGroup_Click");
				// Select All In Group picks all four squares, and Clear then frees them, removing
				// the picture and the group.
				Assert.Equal(4, grid.SelectedCount());
				UI.Call(f, "DoClear");
				Assert.Equal("Squares total: 300  free: 300  taken: 0", Status(f, "stbpanFree"));
				Assert.False(grid.GetSquare(2, 2).HaveImage);
				Assert.Equal(-1, grid.GetSquare(3, 3).GroupID);
			}
		}

		[Fact]
		public void UndoAndRedoNameAndRevertSquarePropertyAndInfoChanges()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = WithPicture(f);
				MenuItem undo = UI.Field<MenuItem>(f, "mnuUndo");
				MenuItem redo = UI.Field<MenuItem>(f, "mnuRedo");
				// The undo item names the last action; after undoing the only action, Undo is
				// disabled and Redo offers the same name.
				Assert.Equal("Undo Insert Image", undo.Text);
				UI.Call(f, "DoUndo");
				Assert.False(grid.GetSquare(2, 2).HaveImage);
				Assert.Equal("Redo Insert Image", redo.Text);
				Assert.False(undo.Enabled);
				Assert.True(redo.Enabled);
				Assert.Equal(new[] { false, true }, new[] { grid.CanUndo(), grid.CanRedo() });
				UI.Call(f, "DoRedo");
				Assert.True(grid.GetSquare(3, 3).HaveImage);

				Color before = grid.BackColor;
				// PickColor sets the picker as a user's choice would; the colour reaches the grid
				// only on Apply.
				UI.Call(UI.Field<MyColorPicker>(f, "backcolorpick"), "PickColor", Color.Orange);
				UI.Click(f, "btnApplyBackColor_Click");
				Assert.Equal(Color.Orange, grid.BackColor);
				Assert.Equal("Undo Background color properties changes", undo.Text);
				UI.Call(f, "DoUndo");
				Assert.Equal(before, grid.BackColor);
				// Undo restores the picker too, so the panel agrees with the grid.
				Assert.Equal(before, UI.Field<MyColorPicker>(f, "backcolorpick").Color);

				UI.ClickSquare(grid, 2, 2);
				UI.Field<TextBox>(f, "txtSQUrl").Text = "http://changed/";
				UI.Click(f, "btnApplySquareInfo_Click");
				Assert.Equal("Undo Square Info Values Change", undo.Text);
				UI.Call(f, "DoUndo");
				// Undoing a square info change also puts the old URL back in the box; Redo writes
				// the new URL to the group again.
				Assert.Equal("http://", UI.Field<TextBox>(f, "txtSQUrl").Text);
				UI.Call(f, "DoRedo");
				Assert.Equal("http://changed/", grid.GetInfoByGroup(grid.GetSquare(2, 2).GroupID).URL);
			}
		}
	
		[Fact]
		public void BackgroundAndGridPropertiesApplyOrCancel()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				Button apply = UI.Field<Button>(f, "btnApplyBackColor");
				Color before = grid.BackColor;
				UI.Call(UI.Field<MyColorPicker>(f, "backcolorpick"), "PickColor", Color.Teal);
				Assert.True(apply.Enabled);
				// Cancel drops the picked colour, resets the picker and disables Apply again.
				UI.Click(f, "btnCancelApplyBackColor_Click");
				Assert.False(apply.Enabled);
				Assert.Equal(before, UI.Field<MyColorPicker>(f, "backcolorpick").Color);
				Assert.Equal(before, grid.BackColor);

				string picture = UI.Picture("back.png", 30, 30);
				UI.Field<TextBox>(f, "txtBIFileName").Text = picture;
				UI.Field<CheckBox>(f, "chbBITransColor").Checked = true;
				UI.Field<ComboBox>(f, "cboBIPosition").SelectedIndex = 5;
				// A 0 typed into the opacity box reads as its minimum, 1, on the slider too.
				UI.Field<XPNumericUpDown>(f, "nudBIOpacity").Controls.OfType<TextBox>().Single().Text = "0";
				Assert.Equal(1, UI.Field<TrackBar>(f, "tbBIOpacity").Value);
				UI.Field<XPNumericUpDown>(f, "nudBIOpacity").Value = 70;
				var seen = UI.Answer(() => UI.Click(f, "btnBISetTransColor_Click"), d =>
				{
					// In the colour chooser, a left press at 15,0 on its picture picks the colour
					// there, which then shows in the swatch and is stored on Apply.
					UI.Call(d, "pb_MouseDown", d, new MouseEventArgs(MouseButtons.Left, 1, 15, 0, 0));
					return DialogResult.OK;
				});
				Assert.Equal(new[] { "FTransChose" }, seen);
				Assert.Equal(Color.FromArgb(127, 0, 128).ToArgb(), UI.Field<PictureBox>(f, "pbBITransColor").BackColor.ToArgb());
				UI.Click(f, "btnApplyBackImage_Click");
				Assert.Equal(picture, grid.BIFileName);
				// Opacity is applied as 70 from the box, not as the 1 that the typed 0 had become.
				Assert.Equal(new[] { 70, 5 }, new[] { grid.BIOpacity, grid.BIPosition });
				Assert.True(grid.BITransColorSet);
				Assert.Equal(Color.FromArgb(127, 0, 128).ToArgb(), grid.BiTransColor.ToArgb());

				// A 24-bit picture, as every JPEG is: the chosen colour lets the background colour through.
				string flat = UI.Picture("back24.png", 40, 40, PixelFormat.Format24bppRgb);
				using (Image read = Image.FromFile(flat))
					Assert.Equal(PixelFormat.Format24bppRgb, read.PixelFormat);
				UI.Field<TextBox>(f, "txtBIFileName").Text = flat;
				UI.Field<ComboBox>(f, "cboBIPosition").SelectedIndex = 1;
				UI.Answer(() => UI.Click(f, "btnBISetTransColor_Click"), d =>
				{
					UI.Call(d, "pb_MouseDown", d, new MouseEventArgs(MouseButtons.Left, 1, 35, 5, 0));
					return DialogResult.OK;
				});
				UI.Click(f, "btnApplyBackImage_Click");
				// With position 1, the picked picture pixel 35,5 lands on pixel 35,5 of the
				// generated bitmap and shows the grid's back colour; its neighbour 34,5 must
				// differ.
				using (Bitmap built = (Bitmap)UI.Call(grid, "GenerateBMP"))
				{
					Assert.Equal(grid.BackColor.ToArgb(), built.GetPixel(35, 5).ToArgb());
					Assert.NotEqual(grid.BackColor.ToArgb(), built.GetPixel(34, 5).ToArgb());
				}

				// A spacing typed into the box, as a user selects the 0 and types 2.
				UI.Field<XPNumericUpDown>(f, "nudSpacesBetweenSquares").Controls.OfType<TextBox>().Single().Text = "2";
				UI.Call(UI.Field<MyColorPicker>(f, "bordercolpick"), "PickColor", Color.Navy);
				// Apply picks up the typed 2 though it was never committed, since
				// XPNumericUpDown.Value validates the edit text first.
				UI.Click(f, "btnApplyGrid_Click");
				Assert.Equal(2, grid.SpaceBetweenSquares);
				Assert.Equal(Color.Navy, grid.GridBorderColor);
				Assert.Equal("Square grid: 15 x 20 / spacing: 2 pixels", Status(f, "stbpanGridInfo"));
				UI.Field<XPNumericUpDown>(f, "nudSpacesBetweenSquares").Value = 5;
				UI.Call(UI.Field<MyColorPicker>(f, "bordercolpick"), "PickColor", Color.Red);
				// Cancel returns the track bar to the applied 2 and keeps the applied border
				// colour.
				UI.Click(f, "btnCancelApplyGrid_Click");
				Assert.Equal(2, UI.Field<TrackBar>(f, "trackSpacesBetweenSquares").Value);
				Assert.Equal(Color.Navy, grid.GridBorderColor);
			}
		}

		[Fact]
		public void ZoomWireModeAndInsertingColumnsAndRows()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = WithPicture(f);
				UI.Field<ComboBox>(f, "cboZoom").SelectedIndex = 3;
				// Zoom list index 3 gives zoom 4.
				Assert.Equal(4, grid._zoom);
				UI.Click(f, "mnuWireMode_Click");
				Assert.True(grid.ShowWire);
				Assert.True(UI.Field<ToolBarButton>(f, "tbbWire").Pushed);

				UI.Answer(() => UI.Click(f, "mnuInsertColumns_Click"), d =>
				{
					// The dialog allows 85 more columns on the 15-column grid. Inserting 3 gives
					// 18 and moves the picture from column 2 to 5.
					Assert.Equal(85m, ((FInsertColumns)d).nudCols.Maximum);
					((FInsertColumns)d).nudCols.Value = 3;
					return DialogResult.OK;
				});
				Assert.Equal(18, grid.Columns);
				Assert.True(grid.GetSquare(5, 2).HaveImage);
				UI.Answer(() => UI.Click(f, "mnuInsertRows_Click"), d =>
				{
					((FInsertRows)d).nudRows.Value = 80;
					((FInsertRows)d).rbTop.Checked = false;
					return DialogResult.OK;
				});
				Assert.Equal(100, grid.Rows);
				Assert.True(grid.GetSquare(5, 2).HaveImage);
				Assert.Equal("Undo Insert Rows", UI.Field<MenuItem>(f, "mnuUndo").Text);
				// At 100 rows Insert Rows stops at a message.
				var seen = UI.Answer(() => UI.Click(f, "mnuInsertRows_Click"), DialogResult.OK);
				Assert.Equal(new[] { "You cannot insert rows anymore. Maximum number of 100 rows is alredy reached!" }, seen);

				UI.Answer(() => UI.Click(f, "mnuDeleteRows_Click"), d =>
				{
					((FDeleteRows)d).nudFrom.Value = 1;
					((FDeleteRows)d).nudTo.Value = 96;
					return DialogResult.OK;
				});
				Assert.Equal(4, grid.Rows);
				Assert.Equal("Square grid: 18 x 4 / spacing: 0 pixels", Status(f, "stbpanGridInfo"));
				seen = UI.Answer(() => UI.Click(f, "mnuDeleteRows_Click"), DialogResult.OK);
				Assert.Equal(new[] { "You cannot delete rows anymore. Minimum number of 4 rows is alredy reached!" }, seen);
			}
		}

		[Theory]
		[InlineData(5, 4, "'From' cannot be greater than 'to'!")]
		[InlineData(2, 13, "At least 4 columns must remain!")]
		[InlineData(1, 11, null)]
		public void DeleteDialogRefusesARangeThatBreaksTheLimits(int from, int to, string message)
		{
			// With 15 columns and at least 4 to stay: 5 to 4 is reversed, 2 to 13 removes 12 and
			// leaves 3, and 1 to 11 removes 11 and leaves 4, so only that range closes the dialog
			// with OK.
			using (FDeleteColumns d = new FDeleteColumns(15))
			{
				d.nudFrom.Maximum = d.nudTo.Maximum = 15;
				d.nudFrom.Value = from;
				d.nudTo.Value = to;
				var seen = UI.Answer(() => UI.Click(d, "btnOK_Click"), DialogResult.OK);
				Assert.Equal(message == null ? new string[0] : new[] { message }, seen);
				Assert.Equal(message == null, d.DialogResult == DialogResult.OK);
			}
		}

		[Fact]
		public void OptionsAreSavedInTheConfigAndAppliedToTheGrid()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = UI.Field<PixelGrid>(f, "pixgrid");
				UI.Answer(() => UI.Call(f, "DoOptions"), d =>
				{
					UI.Call(UI.Field<MyColorPicker>(d, "selcolpick"), "PickColor", Color.Green);
					UI.Field<XPNumericUpDown>(d, "nudSelOpacity").Value = 40;
					UI.Call(UI.Field<MyColorPicker>(d, "targetcolpick"), "PickColor", Color.FromArgb(1, 2, 3));
					UI.Field<CheckBox>(d, "chbTargetLines").Checked = false;
					UI.Click(d, "btnOK_Click");
					return DialogResult.OK;
				});
				// Named colours are saved as "n:" plus the name, and others as "i:" plus their
				// ARGB integer.
				ConfigSection sec = _App.UserConfig["OPTDLG_SG"];
				Assert.Equal("n:Green", sec.Get("selection_color", ""));
				Assert.Equal(40, sec.Get("selection_color_opacity", 0));
				Assert.Equal("i:" + Color.FromArgb(1, 2, 3).ToArgb(), sec.Get("target_lines_color", ""));
				Assert.False(sec.Get("mouse_over_square_target_lines", true));
				Assert.Equal(Color.Green, grid._selcolor);
				// A selection opacity of 40 percent becomes alpha 102, which is 40 * 255 / 100.
				Assert.Equal(102, grid._selcoloralpha);
				Assert.False(grid._showtargetlines);
			}
		}
	
		[Fact]
		public void AboutAndExitThroughTheUnsavedChangesQuestion()
		{
			// No using here, because the test closes the form itself through Exit.
			FMain f = UI.Main();
			Assert.Equal(new[] { "About" }, UI.Answer(() => UI.Click(f, "mnuAbout_Click"), DialogResult.OK));

			UI.Field<PixelGrid>(f, "pixgrid").IsDirty = true;
			f.Size = new Size(900, 700);
			// Cancel on the unsaved-changes question keeps the window open; No closes and disposes
			// it and saves its width of 900 in PABDLG.
			var seen = UI.Answer(() => UI.Click(f, "menuItem13_Click"), DialogResult.Cancel);
			Assert.Equal(new[] { "'untitled' is changed but not saved. Do you want to save it?" }, seen);
			Assert.True(f.Visible);
			UI.Answer(() => UI.Click(f, "menuItem13_Click"), DialogResult.No);
			Assert.True(f.IsDisposed);
			Assert.Equal(900, _App.UserConfig["PABDLG"].Get("width", 0));
		}

		[Fact]
		public void CheckUrlAndThePicturesButtonOpenThroughTheDesktop()
		{
			using (FMain f = UI.Main())
			{
				PixelGrid grid = WithPicture(f);
				UI.ClickSquare(grid, 2, 2);
				UI.Field<TextBox>(f, "txtSQUrl").Text = "http://example.com/?a=1&b=2";
				// UI.Opened collects what the program hands to the desktop: the URL exactly as
				// typed, & included, and then the group's picture file.
				string[] opened = UI.Opened(() =>
				{
					UI.Click(f, "btnCheckURL_Click");
					UI.Click(f, "btnSQFileBrowse_Click");
				});
				Assert.Equal(new[] { "http://example.com/?a=1&b=2", System.IO.Path.Combine(UI.Dir, "logo.png") }, opened);
			}
		}
	}
}
