/*
 * Tests drive the sudoku main form through reflection, calling its private handlers and reading
 * its private fields instead of clicking real controls. Each test gets a fresh form from the
 * constructor, which deletes the resumable game file, writes a settings file, waits for a board
 * and starts a new game; Dispose closes the form. Helpers turn cell coordinates into mouse events,
 * tap or hold cells, open boards through temporary files and read the board's numbers. Parallel
 * runs are disabled for the assembly, so no two tests share these files in the base directory at
 * once. A second class checks that settings survive a save and reload.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using PocketSudoku;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class FormTests : IDisposable
{
	/// <summary>
	/// Reaches the private instance members of frmMain; a wrong name makes GetField or GetMethod
	/// return null and the helper throws.
	/// </summary>
	private const BindingFlags Flags = BindingFlags.Instance | BindingFlags.NonPublic;
	private readonly frmMain form;

	public FormTests()
	{
		string dir = AppDomain.CurrentDomain.BaseDirectory;
		// Removing current.sud keeps the form from resuming the game left by an earlier test, as
		// the quit test shows the constructor reads it.
		File.Delete(Path.Combine(dir, "current.sud"));
		File.WriteAllText(Path.Combine(dir, "pocketsudoku.xml"), "<Settings><ClearType>LeaveDisabled</ClearType></Settings>");
		form = new frmMain();
		form.Show();
		// Pumps messages for up to 600 × 50 ms, about 30 seconds, until NewBoardReady turns true,
		// then starts a game through the menu handler.
		for (int i = 0; i < 600 && !(bool)Field("NewBoardReady"); ++i)
		{
			Application.DoEvents();
			System.Threading.Thread.Sleep(50);
		}
		Call("gameNew_Click", null, EventArgs.Empty);
	}

	public void Dispose()
	{
		form.Dispose();
	}

	private object Field(string name)
	{
		return typeof(frmMain).GetField(name, Flags).GetValue(form);
	}

	private object Call(string name, params object[] args)
	{
		return typeof(frmMain).GetMethod(name, Flags).Invoke(form, args);
	}

	private Board Board
	{
		get { return (Board)Field("Board"); }
	}

	/// <summary>
	/// Maps cell (x, y) to the centre of that cell in pictureBox1's client area, e.g. width 180 and
	/// x = 3 gives 3.5 × 180 / 9 = 70; column 8 instead uses a point 4 pixels inside the right
	/// edge.
	/// </summary>
	private MouseEventArgs At(int x, int y)
	{
		Control box = (Control)Field("pictureBox1");
		return new MouseEventArgs(MouseButtons.Left, 1,
			x == 8 ? box.ClientSize.Width - 4 : (int)((x + 0.5) * box.ClientSize.Width / 9),
			(int)((y + 0.5) * box.ClientSize.Height / 9), 0);
	}

	private void Tap(int x, int y)
	{
		Call("MousePressed", null, At(x, y));
		Call("MouseReleased", null, At(x, y));
	}

	// held until the clear delay has passed
	private void Hold(int x, int y)
	{
		// The clear timer's tick is invoked directly between press and release rather than waited
		// for.
		Call("MousePressed", null, At(x, y));
		Call("clearTimer_Tick", null, EventArgs.Empty);
		Call("MouseReleased", null, At(x, y));
	}

	private void Open(Board board)
	{
		// Saves the board to a temporary file and loads it with DoOpenFile, which must report
		// success.
		string file = Path.GetTempFileName();
		board.SaveToFile(file);
		Assert.True((bool)Call("DoOpenFile", file));
	}

	/// <summary>
	/// Row by row, comma separated, with 0 for empty cells, so two strings compare equal only when
	/// every number matches.
	/// </summary>
	private static string Numbers(Board board)
	{
		string s = "";
		for (int y = 0; y < board.Dimension; ++y)
			for (int x = 0; x < board.Dimension; ++x)
				s += board[x, y].Number + ",";
		return s;
	}

	private int EmptyCells()
	{
		int n = 0;
		for (int x = 0; x < Board.Dimension; ++x)
			for (int y = 0; y < Board.Dimension; ++y)
				if (Board[x, y].Number == 0) n++;
		return n;
	}

	/// <summary>
	/// Assumes a 9 × 9 board and returns the topmost row whose last-column cell is empty.
	/// </summary>
	private int EmptyRowInLastColumn()
	{
		for (int y = 0; y < 9; ++y)
			if (Board[8, y].Number == 0) return y;
		throw new Exception("no empty cell");
	}

	[Fact]
	public void TapInLastColumnEntersTheNumberAndUndoTakesItBack()
	{
		int y = EmptyRowInLastColumn();
		// A brute-force solve of a copy gives the correct number, so the tap is not refused as a
		// mistake.
		Board solved = Board.Clone();
		solved.SolveBruteForce(true);
		byte n = solved[8, y].Number;
		Call("SetCurrentNumber", (int)n);
		Tap(8, y);
		Assert.Equal(n, Board[8, y].Number);
		Call("gameUndo_Click", null, EventArgs.Empty);
		Assert.Equal(0, Board[8, y].Number);
		Call("gameRedo_Click", null, EventArgs.Empty);
		Assert.Equal(n, Board[8, y].Number);
	}

	[Fact]
	public void FirstGameKeepsTheAutomaticPencilMarksTheMenuShows()
	{
		int y = EmptyRowInLastColumn();
		// The first pencil mark is used as the number; after it is entered no cell in that column
		// may still show it.
		byte n = Board[8, y].PencilMarks.GetList()[0];
		Call("SetCurrentNumber", (int)n);
		Tap(8, y);
		Assert.Equal(PencilMarkMode.Automatic, Board.PencilMarkMode);
		for (int k = 0; k < 9; ++k)
			Assert.False(Board[8, k].PencilMarks[n]);
	}

	[Fact]
	public void WrongNumberIsRefusedWhileMistakesAreNotAllowed()
	{
		int y = EmptyRowInLastColumn();
		byte given = 0;
		// The first given in the same row conflicts with the empty cell, so entering it must leave
		// the cell empty.
		for (int x = 0; x < 9 && given == 0; ++x) given = Board[x, y].Number;
		Call("SetCurrentNumber", (int)given);
		Tap(8, y);
		Assert.Equal(0, Board[8, y].Number);
	}

	[Fact]
	public void HintSelectsItsNumbersAndNamesTheStep()
	{
		Call("gameHint_Click", null, EventArgs.Empty);
		Hint hint = (Hint)Field("CurrentHint");
		Assert.Equal(hint.Numbers, ((List<byte>)Field("SelectedNumbers")).ToArray());
		Assert.Equal(hint.Text, ((Control)Field("lblStatus")).Text);
		Assert.DoesNotContain("?", hint.Text);
		Assert.True(Board.Game.UsedHints);
	}

	[Fact]
	public void OpeningAnotherSizeDropsThePencilPicturesAndSelectsOne()
	{
		// Painting builds the form's state before each open; afterwards the pencil picture cache
		// must be null and the current number back to 1, both on the 4 × 4 board where 7 does not
		// exist and on the 16 × 16 one.
		Call("SetCurrentNumber", 7);
		((Control)Field("pictureBox1")).Refresh();
		foreach (byte size in new byte[] { 2, 4 })
		{
			Board other = new Board();
			other.SectorWidth = size;
			other.SectorHeight = size;
			other.SetUp();
			Open(other);
			Assert.Null(Field("pencilImageCache"));
			Assert.Equal(1, (int)Call("GetCurrentNumber"));
			((Control)Field("pictureBox1")).Refresh();
			Assert.Equal(size * size, Board.Dimension);
		}
	}

	[Theory]
	[InlineData("gamePencilMarksAutomatic")]
	[InlineData("gamePencilMarksManual")]
	public void FollowingEveryHintSolvesAHardGame(string mode)
	{
		Board hard = new Board();
		hard.Difficulty = Difficulty.Hard;
		hard.Generate();
		Open(hard);
		// The menu item passed as sender picks the pencil mark mode.
		Call("gamePencilMarks_Click", Field(mode), EventArgs.Empty);
		// the last number would end the game with the statistics dialog
		for (int i = 0; i < 200 && EmptyCells() > 1; ++i)
		{
			Call("gameHint_Click", null, EventArgs.Empty);
			// Number actions are tapped; any other action holds the cell only while that mark is
			// still set.
			foreach (HintAction a in ((Hint)Field("CurrentHint")).Actions)
			{
				Call("SetCurrentNumber", (int)a.Number);
				if (a.Type == HintActionType.SetNumber)
					Tap(a.CellPosition.X, a.CellPosition.Y);
				else if (Board[a.CellPosition.X, a.CellPosition.Y].PencilMarks[a.Number])
					Hold(a.CellPosition.X, a.CellPosition.Y);
			}
		}
		// After at most 200 hints exactly one cell stays empty and the board must still obey the
		// rules.
		Assert.Equal(1, EmptyCells());
		Assert.True(Board.RuleCheck());
	}

	[Fact]
	public void AutomaticMarksAreTheCandidatesAfterClearAndAfterAHoldClearsANumber()
	{
		Call("gameClear_Click", null, EventArgs.Empty);
		for (int x = 0; x < 9; ++x)
			for (int y = 0; y < 9; ++y)
				Assert.Equal(9, Board[x, y].PencilMarks.GetList().Length);
		Call("SetCurrentNumber", 5);
		Tap(0, 0);
		// Entering 5 at (0, 0) removes 5 from the marks of (8, 0) in the same row; setting 6
		// directly gives 5 back and removes 6.
		Assert.False(Board[8, 0].PencilMarks[5]);
		Board[0, 0].Number = 6;
		Assert.True(Board[8, 0].PencilMarks[5]);
		Assert.False(Board[8, 0].PencilMarks[6]);
		// Holding clears the number and restores all nine marks there and the 5 at (8, 0).
		Hold(0, 0);
		Assert.Equal(0, Board[0, 0].Number);
		Assert.Equal(9, Board[0, 0].PencilMarks.GetList().Length);
		Assert.True(Board[8, 0].PencilMarks[5]);
	}

	[Fact]
	public void UpAndDownSelectTheNextAndPreviousNumberWhileTheToolBarHasTheFocus()
	{
		Control bar = (Control)Field("toolBar1");
		Call("SetCurrentNumber", 3);
		foreach (Keys key in new[] { Keys.Up, Keys.Up, Keys.Down })
		{
			// Sends 0x100 key-down messages through PreProcessMessage; starting at 3, Up, Up, Down
			// steps 3 → 4 → 5 → 4.
			Message m = Message.Create(bar.Handle, 0x100, (IntPtr)key, IntPtr.Zero);
			bar.PreProcessMessage(ref m);
		}
		Assert.Equal(4, (int)Call("GetCurrentNumber"));
	}

	[Fact]
	public void SavingToAGridSlotAndOpeningItBringsTheBoardBack()
	{
		int y = EmptyRowInLastColumn();
		Call("SetCurrentNumber", (int)Board[8, y].PencilMarks.GetList()[0]);
		Tap(8, y);
		string saved = Numbers(Board);
		// The menu item fileSave3 passed as sender chooses the slot that fileOpen3 later reads
		// back.
		Call("fileSaveGridN_Click", Field("fileSave3"), EventArgs.Empty);
		Call("gameClear_Click", null, EventArgs.Empty);
		Call("fileOpenGridN_Click", Field("fileOpen3"), EventArgs.Empty);
		Assert.Equal(saved, Numbers(Board));
	}

	[Fact]
	public void QuitWritesTheGameThatTheNextStartResumes()
	{
		int y = EmptyRowInLastColumn();
		Call("SetCurrentNumber", (int)Board[8, y].PencilMarks.GetList()[0]);
		Tap(8, y);
		string saved = Numbers(Board);
		Call("fileQuit_Click", null, EventArgs.Empty);
		Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "current.sud")));
		// A second form, never shown, must load the same numbers from current.sud.
		using (frmMain again = new frmMain())
		{
			Assert.Equal(saved, Numbers((Board)typeof(frmMain).GetField("Board", Flags).GetValue(again)));
		}
	}

	[Fact]
	public void PauseStopsTheClockAndATapResumes()
	{
		Timer clock = (Timer)Field("timerTime");
		Call("gamePause_Click", null, EventArgs.Empty);
		Assert.False(clock.Enabled);
		string numbers = Numbers(Board);
		// A tap while paused must restart the clock without changing any number.
		Tap(0, 0);
		Assert.True(clock.Enabled);
		Assert.Equal(numbers, Numbers(Board));
	}

	[Fact]
	public void ColourModeColoursTappedCells()
	{
		ToolBar bar = (ToolBar)Field("toolBar1");
		// tbColours switches the toolbar to colours, tbColour3 picks colour 3, and the bar is then
		// expected docked at the bottom.
		Call("toolBar1_ButtonClick", bar, new ToolBarButtonClickEventArgs((ToolBarButton)Field("tbColours")));
		Call("toolBar1_ButtonClick", bar, new ToolBarButtonClickEventArgs((ToolBarButton)Field("tbColour3")));
		Tap(0, 0);
		Assert.Equal(3, Board[0, 0].Colour);
		Assert.Equal(DockStyle.Bottom, bar.Dock);
	}

	[Fact]
	public void LongStatusTextScrolls()
	{
		Control status = (Control)Field("lblStatus");
		// 200 characters are wider than the label, so painting it must start the ScrollingLabel's
		// private timer.
		status.Text = new string('x', 200);
		status.Refresh();
		Timer timer = (Timer)typeof(ScrollingLabel).GetField("m_Timer", Flags).GetValue(status);
		Assert.True(timer.Enabled);
	}
}

public class SettingsTests
{
	[Fact]
	public void SettingsAreSavedAndReadAgain()
	{
		// Deleting the temporary file makes the constructor see no file, so the defaults apply:
		// ClearType Null, ClearDelay 400 and AutoPause on.
		string file = Path.GetTempFileName();
		File.Delete(file);
		Settings s = new Settings(file);
		Assert.Equal(ClearTypeAction.Null, s.ClearType);
		Assert.Equal(400, s.ClearDelay);
		Assert.True(s.AutoPause);
		s.ClearType = ClearTypeAction.EnableSystemWide;
		s.UndoDepth = 5;
		s.SkipNumbers = true;
		s.Language = "Other";
		s.Save();
		Settings again = new Settings(file);
		Assert.Equal(ClearTypeAction.EnableSystemWide, again.ClearType);
		Assert.Equal(5, again.UndoDepth);
		Assert.True(again.SkipNumbers);
		Assert.Equal("Other", again.Language);
	}
}
