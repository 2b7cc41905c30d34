using System;

namespace PixelAdsBuilder
{
	public delegate void MouseOverSquareEventHandler(int col, int row);
	public delegate void SquaresSelectedEventHandler(int count);
	public delegate void RestorePropertiesEventHandler(OBDef objdef);
	public delegate void GetBUPropertiesEventHandler(ref OBDef objdef);
	public delegate void SaveToRecentProjectsEventHandler(string filename);

	/// <summary>
	/// What an undo or redo step holds: the squares, the grid properties or the square infos.
	/// </summary>
	public enum BUType
	{
		Squares,
		Properties,
		InfoText
	}

	/// <summary>
	/// Rows use the column names: InsertEmptyRow tests Left for "top", so Top equals Left and
	/// Bottom equals Right.
	/// </summary>
	public enum PixelGridPosition
	{
		Left = 0,
		Right = 1,
		Top = Left,
		Bottom = Right
	}
}
