using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// RubberbandRectangle class
////
/// <summary>
/// Draws the grid's wire lines, target lines and selection frames on the given Graphics. Every
/// method takes two corners, not a size.
/// </summary>
public class RubberbandRectangle
{
	private Pen _wire = new Pen(Color.Black, 1.0f);
	private Pen _target = new Pen(Color.Black, 1.0f);

	public RubberbandRectangle()
	{
		_target.DashStyle = DashStyle.Dot;
	}

	public void DrawXORLine(Graphics gr, int x1, int y1, int x2, int y2)
	{
		gr.DrawLine(_wire, x1, y1, x2, y2);
	}

	public void DrawXORLine2(Graphics gr, int x1, int y1, int x2, int y2)
	{
		gr.DrawLine(_target, x1, y1, x2, y2);
	}

	public void DrawXORRectangle(Graphics gr, int x1, int y1, int x2, int y2)
	{
		gr.DrawRectangle(_target, Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1) - 1, Math.Abs(y2 - y1) - 1);
	}
}
/////////////////////////////////////////////////////////////////////////////
}
