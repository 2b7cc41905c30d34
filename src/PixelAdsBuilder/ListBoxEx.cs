using System.Windows.Forms;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// ListBoxEx class
////
/// <summary>
/// The list of the other squares in the selected square's group, one "  col\trow" line each.
/// </summary>
public class ListBoxEx : ListBox
{
	public ListBoxEx()
	{
		this.UseTabStops = true;
	}
}
/////////////////////////////////////////////////////////////////////////////
}
