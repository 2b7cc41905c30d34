using System.Windows.Forms;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// XPNumericUpDown class
////
/// <summary>
/// A NumericUpDown with whole-number Value, Minimum and Maximum, so it can be assigned to and
/// from a TrackBar's Value. Value takes the typed text first, as it does on Windows.
/// </summary>
public class XPNumericUpDown : NumericUpDown
{
	public new int Value
	{
		get { ValidateEditText(); return (int)base.Value; }
		set { base.Value = value; }
	}

	public new int Minimum
	{
		get { return (int)base.Minimum; }
		set { base.Minimum = value; }
	}

	public new int Maximum
	{
		get { return (int)base.Maximum; }
		set { base.Maximum = value; }
	}
}
/////////////////////////////////////////////////////////////////////////////
}
