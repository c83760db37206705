using System.Windows.Forms;

namespace PocketSudoku
{
	/// <summary>
	/// The board's picture box: frmMain paints all of it from a back buffer, so the background is
	/// not painted first (that would flicker).
	/// </summary>
	public class SudokuPictureBox : PictureBox
	{
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}
	}
}
