namespace PocketSudoku
{
	public struct CellPosition
	{
		public int X, Y;    // X is the column, Y the row

		public CellPosition(int x, int y)
		{
			X = x;
			Y = y;
		}
	}
}
