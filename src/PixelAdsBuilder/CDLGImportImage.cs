/*
 * An open-file dialog for a single picture file that reserves a 180-pixel strip on its right and
 * places a CDLGImageInfo panel there. InitFileDialog builds the panel, so FilesSelected relies on
 * it having run first. Each time a file is selected, the panel is reset, the previously loaded
 * image is released and, if the checkbox is on, the new file is loaded to show its preview and
 * pixel size. The dialog owns both the panel and the loaded image, and disposes them before the
 * base dialog.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using OBTARIX.CommonDialogs;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// CDLGImportImage class
////
public class CDLGImportImage : OpenFileDialogEx
{
	/// <summary>
	/// Created in the init handler and null before it runs.
	/// </summary>
	private CDLGImageInfo _imginfo;
	/// <summary>
	/// The image now on display, kept so it can be disposed on the next selection or on Dispose.
	/// </summary>
	private System.Drawing.Image _image;
	private string _oktext;

	public CDLGImportImage(string title, string okbtntext)
	{
		_oktext = okbtntext;

		this.Title = title;
		this.AllowMultiSelect = false;
		this.EnableSizing = true;
		this.Filter = "All Picture Files|*.bmp;*.jpg;*.jpeg;*.gif;*.tif;*.tiff;*.png|" +
			"Bitmap files (*.bmp)|*.bmp|" +
			"JPEG (*.jpg;*.jpeg)|*.jpg;*.jpeg|" +
			"GIF (*.gif)|*.gif|" +
			"TIFF (*.tif;*.tiff)|*.tif;*.tiff|" +
			"PNG (*.png)|*.png";

		this.InitFileDialog += new InitFileDialogEventHandler(this.CDLGImportImage_InitFileDialog);
		this.FilesSelected += new FilesSelectedEventHandler(this.CDLGImportImage_FilesSelected);
	}

	private void CDLGImportImage_InitFileDialog(object sender, InitFileDialogEventArgs e)
	{
		// Get possition
		Rectangle rctToolbar = e.GetControlRect(FileDialogControl.Toolbar);

		// Init space for controls
		e.SetDialogSpace(DialogSpace.Right, 180);
		
		// The panel is placed just right of the top-right toolbar, inside the 180 pixel strip
		// reserved on the right.
		_imginfo = new CDLGImageInfo();
		_imginfo.Visible = true;
		e.AddControl(_imginfo, rctToolbar.X + rctToolbar.Width + 8, rctToolbar.Y - 5);
		// Setting Checked raises CheckedChanged when the value differs from the unchecked default,
		// which writes the same value back and saves the config.
		_imginfo.chbDisplay.Checked = _App.UserConfig.Get("IIDLG:display_preview_and_info", true);
		e.SetControlText(FileDialogControl.BtnOk, _oktext);
		e.SetControlText(FileDialogControl.BtnCancel, "&Cancel");
		e.SetControlText(FileDialogControl.LblDrivesAndFolders, "&Look in:");
		e.SetControlText(FileDialogControl.LblFile, "File &name:");
		e.SetControlText(FileDialogControl.LblFilter, "Files of &type:");
	}

	private void CDLGImportImage_FilesSelected(object sender, SelectedFilesEventArgs e)
	{
		// Reset controls
		_imginfo.pic.Image = null;
		// The picture box auto-sizes, so it is shrunk here to keep the scrolling panel from
		// keeping the previous image's extent.
		_imginfo.pic.Size = new System.Drawing.Size(10, 10);
		_imginfo.lblDimWidth.Text = "Width: ";
		_imginfo.lblDimHeight.Text = "Height: ";
		_imginfo.lblLoaded.Visible = false;

		// Dispose old image
		if(_image != null)
		{
			// Image.FromFile keeps the file open until the image is disposed, so the previous file
			// is released before another is read.
			_image.Dispose();
			_image = null;
		}

		// With the checkbox off, nothing is read and the labels stay in their reset state.
		if(_imginfo.chbDisplay.Checked)
		{
			try
			{
				_image = System.Drawing.Image.FromFile(e.FileName);
				_imginfo.pic.Image = _image;
				_imginfo.lblDimWidth.Text = "Width: " + _image.Width.ToString() + " pixels";
				_imginfo.lblDimHeight.Text = "Height: " + _image.Height.ToString() + " pixels";
			}
			catch
			{
				// Any failure, such as a file that is not an image, shows the failure label and
				// leaves the dimension labels empty.
				_imginfo.lblLoaded.Visible = true;
			}
		}
	}

	public override void Dispose()
	{
		if(_image != null)
		{
			_image.Dispose();
			_image = null;
		}
		if(_imginfo != null)
		{
			_imginfo.Dispose();
			_imginfo = null;
		}

		base.Dispose();
	}
}
/////////////////////////////////////////////////////////////////////////////
}
