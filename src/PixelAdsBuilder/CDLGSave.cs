/*
 * A save dialog for project files, limited to the .xpix filter and resizable. Unlike the open
 * dialogs, it reserves no side space and adds no panel; its init handler only relabels the buttons
 * and labels, with "&" marking each access key.
 */
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using OBTARIX.CommonDialogs;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// CDLGSave class
////
public class CDLGSave : SaveFileDialogEx
{
	public CDLGSave()
	{
		this.Title = "Save Project As...";
		this.EnableSizing = true;
		this.Filter = "Pixel Ads Project (*.xpix)|*.xpix";

		this.InitFileDialog += new InitFileDialogEventHandler(this.CDLGSave_InitFileDialog);
	}

	private void CDLGSave_InitFileDialog(object sender, InitFileDialogEventArgs e)
	{
		e.SetControlText(FileDialogControl.BtnOk, "&Save");
		e.SetControlText(FileDialogControl.BtnCancel, "&Cancel");
		// "Save in" replaces the "Look in" text used by the open dialogs.
		e.SetControlText(FileDialogControl.LblDrivesAndFolders, "Save &in:");
		e.SetControlText(FileDialogControl.LblFile, "File &name:");
		e.SetControlText(FileDialogControl.LblFilter, "Files of &type:");
	}
}
/////////////////////////////////////////////////////////////////////////////
}
