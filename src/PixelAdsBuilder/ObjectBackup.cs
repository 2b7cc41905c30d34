using System;
using System.Collections;
using System.Drawing;

namespace PixelAdsBuilder
{
/////////////////////////////////////////////////////////////////////////////
// OBDef class
////
/// <summary>
/// One undo or redo step. BackupType says which of the field groups below it holds.
/// </summary>
public class OBDef
{
	public BUType BackupType = BUType.Squares;
	public string ActionText = string.Empty;

	// Squares
	public AdvSquare[,] Squares;
	public int Columns;
	public int Rows;
	public int LastSelCol;
	public int LastSelRow;

	// InfoText
	public AdvInfo[] Info;

	// Properties
	public Color BackgroundColor;
	public Color GridColor;
	public int Spaceing;
	public string BIFileName = string.Empty;
	public int BIOpacity;
	public int BIPosition;
	public Color BiTransColor;
	public bool BITransColorSet;
}

/////////////////////////////////////////////////////////////////////////////
// ObjectBackup class
////
/// <summary>
/// A stack of steps: GetLast takes the newest one off.
/// </summary>
public class ObjectBackup
{
	private Stack _stack = new Stack();

	public void AddToBackup(OBDef objdef)
	{
		_stack.Push(objdef);
	}

	/// <summary>
	/// Removes and returns the newest step, or null when there is none.
	/// </summary>
	public OBDef GetLast()
	{
		if(_stack.Count == 0) return null;
		return (OBDef)_stack.Pop();
	}

	public void Clear()
	{
		_stack.Clear();
	}

	public bool IsBackupEmpty()
	{
		return _stack.Count == 0;
	}

	/// <summary>
	/// The reason of the newest step, or "" when there is none.
	/// </summary>
	public string ActionText()
	{
		if(_stack.Count == 0) return string.Empty;
		return ((OBDef)_stack.Peek()).ActionText;
	}

	public int Count
	{
		get { return _stack.Count; }
	}
}
/////////////////////////////////////////////////////////////////////////////
}
