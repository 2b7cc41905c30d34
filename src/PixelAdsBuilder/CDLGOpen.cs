/*
 * An open dialog for project files that adds a CDLGProjectInfo panel in a 180-pixel strip on its
 * right. When a file is selected, the panel labels are reset and, if the display checkbox is on,
 * the file is read as XML to show grid counts from its "pixeladsgrid/info" element. Any read or
 * parse failure hides the data panel and shows a failure label instead. The init handler must run
 * before selection handling, because the selection handler uses the panel it creates.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml;
using OBTARIX.CommonDialogs;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// CDLGOpen class
////
public class CDLGOpen : OpenFileDialogEx
{
	private CDLGProjectInfo _opninfo;

	public CDLGOpen()
	{
		this.Title = "Open Project";
		this.AllowMultiSelect = false;
		this.EnableSizing = true;
		this.Filter = "Pixel Ads Project (*.xpix)|*.xpix";

		this.InitFileDialog += new InitFileDialogEventHandler(this.CDLGOpen_InitFileDialog);
		this.FilesSelected += new FilesSelectedEventHandler(this.CDLGOpen_FilesSelected);
	}

	private void CDLGOpen_InitFileDialog(object sender, InitFileDialogEventArgs e)
	{
		// Get possition
		Rectangle rctToolbar = e.GetControlRect(FileDialogControl.Toolbar);

		// Init space for controls
		e.SetDialogSpace(DialogSpace.Right, 180);
		
		_opninfo = new CDLGProjectInfo();
		_opninfo.Visible = true;
		e.AddControl(_opninfo, rctToolbar.X + rctToolbar.Width + 8, rctToolbar.Y - 5);
		// Uses a config key separate from the import dialog's, so each dialog keeps its own
		// setting.
		_opninfo.chbDisplay.Checked = _App.UserConfig.Get("OPDLG:display_info", true);
		e.SetControlText(FileDialogControl.BtnOk, "&Open");
		e.SetControlText(FileDialogControl.BtnCancel, "&Cancel");
		e.SetControlText(FileDialogControl.LblDrivesAndFolders, "&Look in:");
		e.SetControlText(FileDialogControl.LblFile, "File &name:");
		e.SetControlText(FileDialogControl.LblFilter, "Files of &type:");
	}

	private string GetAttribute(XmlNode node, string attrname)
	{
		// A missing attribute leaves attr null, so reading Value throws; the caller's catch turns
		// that into the failure label.
		XmlAttribute attr = node.Attributes[attrname];
		return attr.Value;
	}

	private void CDLGOpen_FilesSelected(object sender, SelectedFilesEventArgs e)
	{
		// Reset controls
		_opninfo.lblCols.Text = "Columns: ";
		_opninfo.lblRows.Text = "Rows: ";
		_opninfo.lblTotalSq.Text = "Total squares: ";
		_opninfo.lblTotalPix.Text = "Total pixels: ";
		_opninfo.lblFree.Text = "Free squares: ";
		_opninfo.lblTaken.Text = "Taken squares: ";
		_opninfo.panData.Visible = false;
		_opninfo.lblLoaded.Visible = false;
	
		// Sho project info
		if(_opninfo.chbDisplay.Checked)
		{
			try
			{
				int cols = 0;
				int rows = 0;

				// Read xml file and get info node
				XmlDocument xmldoc = new XmlDocument();
				// With no resolver, external resources such as a DTD are not fetched while
				// loading.
				xmldoc.XmlResolver = null;
				xmldoc.Load(e.FileName);
				// If the element is absent, infonode is null and the next GetAttribute throws into
				// the catch.
				XmlNode infonode = xmldoc.SelectSingleNode("pixeladsgrid/info");

				// Read attributes
				cols = int.Parse(this.GetAttribute(infonode, "columns"));
				rows = int.Parse(this.GetAttribute(infonode, "rows"));
				xmldoc = null;

				// Calcualte
				int totalsq = cols*rows;
				// Each square counts as 100 pixels: 10 columns by 20 rows gives 200 squares and
				// 20000 pixels.
				int totalpix = totalsq*100;
				int free = 0;

				// No attribute for older files
				if(infonode.Attributes["freesquares"] != null)
				{
					free = int.Parse(infonode.Attributes["freesquares"].Value);
					_opninfo.lblFree.Text = "Free squares: " + free.ToString();
					// Taken is total minus free: 200 squares with 150 free shows 50 taken.
					_opninfo.lblTaken.Text = "Taken squares: " + (totalsq-free).ToString();
				}
				else
				{
					_opninfo.lblFree.Text = "Free squares: not avaiable";
					_opninfo.lblTaken.Text = "Taken squares: not avaiable";
				}

				// Display
				_opninfo.lblCols.Text = "Columns: " + cols.ToString();
				_opninfo.lblRows.Text = "Rows: " + rows.ToString();
				_opninfo.lblTotalSq.Text = "Total squares: " + totalsq.ToString();
				_opninfo.lblTotalPix.Text = "Total pixels: " + totalpix.ToString();
				// The data panel is shown only after every label is set, so a failure partway
				// leaves it hidden.
				_opninfo.panData.Visible = true;
			}
			catch
			{
				_opninfo.lblLoaded.Visible = true;
			}
		}
		else
		{
			// With the checkbox off, the panel is shown holding only the reset labels with no
			// values.
			_opninfo.panData.Visible= true;
		}
	}

	public override void Dispose()
	{
		if(_opninfo != null)
		{
			_opninfo.Dispose();
			_opninfo = null;
		}

		base.Dispose();
	}
}
/////////////////////////////////////////////////////////////////////////////
}
