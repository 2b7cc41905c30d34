namespace PixelAdsBuilder
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// The insert dialog for rows: the count is nudRows and rbTop puts them above the grid.
	/// </summary>
	public class FInsertRows : FInsertColumns
	{
		public FInsertRows()
		{
			this.Text = "Insert Rows";
			this.lblCount.Text = "&Number of rows:";
			this.rbLeft.Text = "&Top";
			this.rbRight.Text = "&Bottom";
		}

		public NumericUpDown nudRows
		{
			get { return this.nudCols; }
		}

		public RadioButton rbTop
		{
			get { return this.rbLeft; }
		}
	}
}
