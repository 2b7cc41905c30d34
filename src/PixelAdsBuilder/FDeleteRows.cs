namespace PixelAdsBuilder
{
	/// <summary>
	/// The delete dialog for rows, with the same limits as for columns.
	/// </summary>
	public class FDeleteRows : FDeleteColumns
	{
		public FDeleteRows(int rows) : base(rows)
		{
			_what = "rows";
			this.Text = "Delete Rows";
			this.lblFrom.Text = "Delete row &from:";
		}
	}
}
