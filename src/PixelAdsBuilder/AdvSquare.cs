using System;
using System.Drawing;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// AdvSquare class
////
public class AdvSquare : ICloneable, IDisposable
{
	public bool IsSelected = false;
	public bool HaveImage = false;
	public int ImageID = 0;
	/// <summary>
	/// -1 means the square belongs to no group.
	/// </summary>
	public int GroupID = -1;
	/// <summary>
	/// Top-left pixel of the picture part that this square shows.
	/// </summary>
	public Point ImagePoint = new Point(0, 0);

	public object Clone()
	{
		return this.MemberwiseClone();
	}

	public void Dispose()
	{
	}
}

/////////////////////////////////////////////////////////////////////////////
// AdvImage class
////
public class AdvImage : IDisposable
{
	public string ImageFileName = string.Empty;
	public Bitmap Image = null;

	public void Dispose()
	{
		if(Image != null)
		{
			Image.Dispose();
			Image = null;
		}
	}
}

/////////////////////////////////////////////////////////////////////////////
// AdvInfo class
////
public class AdvInfo : ICloneable
{
	public string GroupName = string.Empty;
	public string URL = string.Empty;
	public string ToolTip = string.Empty;

	public object Clone()
	{
		return this.MemberwiseClone();
	}
}
/////////////////////////////////////////////////////////////////////////////
}
