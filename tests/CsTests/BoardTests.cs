/*
 * xUnit tests of Board: generating to a rating and a symmetry, squiggly layouts, brute-force
 * counting and its budget, rating by technique, hints, starting numbers, restart and clear, binary
 * and text files, and pencil marks. FromText goes through LoadFromFile's text path, so its puzzle
 * arrives as starting numbers already rated by MakeStarting. Regular builds an empty board with
 * regular sectors of the sizes given.
 */
using System.Collections.Generic;
using System.IO;
using PocketSudoku;
using Xunit;

public class BoardTests
{
	// A classic puzzle that singles alone solve.
	private const string Easy =
		"53..7....6..195....98....6.8...6...34..8.3..17...2...6.6....28....419..5....8..79";

	private static Board FromText(string cells, int size)
	{
		// GetTempFileName creates a file; adding .txt gives a new name, and that ending makes
		// LoadFromFile read it as text.
		string file = Path.GetTempFileName() + ".txt";
		string[] lines = new string[size];
		// Row y is the size-character slice of cells that starts at y * size.
		for (int y = 0; y < size; ++y) lines[y] = cells.Substring(y * size, size);
		File.WriteAllLines(file, lines);
		Board b = new Board();
		Assert.True(b.LoadFromFile(file));
		return b;
	}

	private static Board Regular(byte w, byte h)
	{
		Board b = new Board();
		b.SectorWidth = w;
		b.SectorHeight = h;
		// SetUp must follow the new sector sizes, since the constructor built a 9x9 board.
		b.SetUp();
		return b;
	}

	[Fact]
	public void GeneratedPuzzleHasOneSolutionAndItsRating()
	{
		Board b = Regular(3, 3);
		b.Difficulty = Difficulty.Easy;
		b.Generate();
		// Besides a unique solution, the rating Generate stores must match what solving a fresh
		// copy gives.
		Assert.Equal(1, b.SolveBruteForce(false));
		Assert.Equal(Difficulty.Easy, b.Difficulty);
		Assert.Equal(Difficulty.Easy, new Board(b).Solve());
	}

	[Fact]
	public void SymmetricGivensAndImpossibleLevelsEndAtTheNearest()
	{
		Board b = Regular(2, 2);
		b.VerticalNumberSymmetry = true;
		b.Difficulty = Difficulty.Expert;
		b.Generate();
		// A 4x4 board does not reach Expert here, so Generate keeps the puzzle whose rating is
		// nearest below it.
		Assert.True(b.Difficulty < Difficulty.Expert);
		Assert.Equal(1, b.SolveBruteForce(false));
		// VerticalNumberSymmetry groups cell (x, y) with (Dimension - 1 - x, y), so givens mirror
		// about the vertical axis.
		for (int x = 0; x < 4; ++x)
			for (int y = 0; y < 4; ++y)
				Assert.Equal(b[x, y].Starting, b[3 - x, y].Starting);
	}

	[Fact]
	public void SquigglySectorsAreIrregularConnectedAndSolvableOnEverySize()
	{
		foreach (byte size in new byte[] { 2, 3, 4 })
		{
			Board b = Regular(size, size);
			string regular = b.Shape;
			b.Squiggly = true;
			// Diagonals are added on 9x9 only, so the solution MakeSquiggly keeps must satisfy
			// both diagonals as well.
			b.HasDiagonals = size == 3;
			b.SetUp();
			Dictionary<Region, int> sizes = new Dictionary<Region, int>();
			for (int x = 0; x < b.Dimension; ++x)
				for (int y = 0; y < b.Dimension; ++y)
				{
					Assert.True(b[x, y].Sector.CheckConnected());
					sizes[b[x, y].Sector] = b[x, y].Sector.Cells.Count;
				}
			// Each swap trades one cell for one, so every sector still holds Dimension cells.
			Assert.All(sizes.Values, n => Assert.Equal(b.Dimension, n));
			// MakeSquiggly retries, up to 20 times, while the shape still equals the regular one.
			Assert.NotEqual(regular, b.Shape);
			b.Difficulty = Difficulty.VeryEasy;
			b.Generate();
			Assert.Equal(1, b.SolveBruteForce(false));
		}
	}

	[Fact]
	public void GenerateTriesNewGridsUntilItReachesTheLevelAskedFor()
	{
		// Two runs make it less likely that one lucky grid hides a failure to reach Medium on the
		// 6x6 board.
		for (int i = 0; i < 2; ++i)
		{
			Board b = Regular(2, 3);
			b.Difficulty = Difficulty.Medium;
			b.Generate();
			Assert.Equal(Difficulty.Medium, b.Difficulty);
		}
	}

	[Fact]
	public void BruteForceEndsWhereItsSearchRunsOut()
	{
		// 1 has no place in the first sector, which a search by cells finds only after trying the
		// other numbers there in every order
		Board b = Regular(4, 4);
		// The ones in rows 0 to 2 and columns 0 to 2 leave only (3,3) in the first sector for 1,
		// and that cell holds 2.
		int[][] ones = { new[] { 4, 0 }, new[] { 8, 1 }, new[] { 12, 2 }, new[] { 0, 4 }, new[] { 1, 8 }, new[] { 2, 12 } };
		foreach (int[] p in ones) b[p[0], p[1]].Number = 1;
		b[3, 3].Number = 2;
		// The task and its 60-second wait make a search that never stops fail the test instead of
		// hanging it.
		System.Threading.Tasks.Task<int> search = System.Threading.Tasks.Task.Run(() => b.SolveBruteForce(false));
		Assert.True(search.Wait(60000));
		Assert.Equal(-1, search.Result);
	}

	[Fact]
	public void SolveRatesByHardestTechniqueAndFirstHintIsFirstStep()
	{
		Board b = FromText(Easy, 9);
		Assert.Equal(Difficulty.VeryEasy, b.Difficulty);
		// The copy shares the original's Game, so only cells and marks are separate.
		Board test = new Board(b);
		test.HintsEnabled = true;
		test.Language = new XmlFile();
		Assert.Equal(Difficulty.VeryEasy, test.Solve());
		Assert.True(test.Solved());
		// The first hint records the first step, a single placement.
		Assert.Equal(HintActionType.SetNumber, test.Hints[0].Actions[0].Type);
		Assert.Equal(0, b[2, 0].Number);    // the copy was solved, not the original
	}

	[Fact]
	public void BruteForceCountsNoneOneOrSeveral()
	{
		Board b = FromText(Easy, 9);
		Assert.Equal(1, b.SolveBruteForce(false));
		b[2, 0].Number = 2;     // rule-abiding, but the solution has 4 here
		// With no solution, fill changes nothing, so cell (3,0) stays empty.
		Assert.Equal(0, b.SolveBruteForce(true));
		Assert.Equal(0, b[3, 0].Number);
		// An empty board has many solutions; the count stops at 2.
		Assert.Equal(2, new Board().SolveBruteForce(false));
	}

	[Fact]
	public void MakeStartingRatesWhatWasEntered()
	{
		Board b = new Board();
		b[0, 0].Number = 1;
		b.MakeStarting();
		// One given leaves many solutions; a second 1 in the same row breaks the rules, and Search
		// returns 0.
		Assert.Equal(Difficulty.Unknown, b.Difficulty);
		Assert.True(b[0, 0].Starting);
		b[1, 0].Number = 1;
		b.MakeStarting();
		Assert.Equal(Difficulty.Invalid, b.Difficulty);
		Assert.False(b.RuleCheck());
	}

	[Fact]
	public void RestartKeepsGivensAndClearClearsAll()
	{
		Board b = FromText(Easy, 9);
		b[2, 0].Number = 4;
		b[2, 1].PencilMarks[3] = true;
		b.Restart();
		// Cell (2,0) was blank in the puzzle, so it is not starting and is cleared; the given 5 at
		// (0,0) stays.
		Assert.Equal(0, b[2, 0].Number);
		Assert.Equal(5, b[0, 0].Number);
		b.Clear();
		Assert.Equal(0, b[0, 0].Number);
		Assert.False(b[0, 0].Starting);
	}

	[Fact]
	public void BinaryFileKeepsTheWholeGame()
	{
		Board b = Regular(3, 3);
		b.Squiggly = true;
		b.SetUp();
		b[0, 0].Number = 5;
		b[0, 0].Starting = true;
		b[1, 0].PencilMarks[7] = true;
		b[2, 0].Colour = 3;
		b.Game.Seconds = 42;
		string file = Path.GetTempFileName();
		Assert.True(b.SaveToFile(file));
		Board loaded = new Board();
		Assert.True(loaded.LoadFromFile(file));
		// The layout is saved as bytes and rebuilt through BuildRegions, so the squiggly shape
		// survives.
		Assert.Equal(b.Shape, loaded.Shape);
		Assert.True(loaded.Squiggly);
		Assert.True(loaded[0, 0].Starting);
		Assert.Equal(5, loaded[0, 0].Number);
		Assert.True(loaded[1, 0].PencilMarks[7]);
		Assert.Equal(3, loaded[2, 0].Colour);
		Assert.Equal(42u, loaded.Game.Seconds);
	}

	[Fact]
	public void TextFilesRoundTripAndOtherFilesAreRefused()
	{
		Board b = Regular(4, 4);
		b[0, 0].Number = 16;
		b[1, 0].Number = 10;
		string file = Path.GetTempFileName() + ".txt";
		b.SaveToFile(file);
		// 16 is written as 'A' + 16 - 10 = 'G', and 10 as 'A'.
		Assert.StartsWith("GA..", File.ReadAllLines(file)[0]);
		Board loaded = new Board();
		Assert.True(loaded.LoadFromFile(file));
		Assert.Equal(16, loaded.Dimension);
		Assert.True(loaded[0, 0].Starting);

		File.WriteAllText(file, "12\n34\n");
		// Two rows give height (int)√2 = 1, below 2, so ReadText refuses them.
		Assert.False(loaded.LoadFromFile(file));
		Assert.False(loaded.LoadFromFile(file + ".missing"));
		// Failed loads leave the board as it was, still 16x16.
		Assert.Equal(16, loaded.Dimension);
	}

	[Fact]
	public void AutomaticPencilMarksFollowTheNumbers()
	{
		Board b = new Board();
		b.PencilMarkMode = PencilMarkMode.Automatic;
		Assert.True(b[8, 0].PencilMarks[5]);
		b[0, 0].Number = 5;
		Assert.False(b[8, 0].PencilMarks[5]);
		// (8,0) shares row 0 with (0,0), while (8,8) shares no region with it.
		Assert.True(b[8, 8].PencilMarks[5]);
		b[0, 0].Number = 0;
		Assert.True(b[8, 0].PencilMarks[5]);
		b[1, 1].Number = 4;
		b.ClearPencilMarks();
		// (1,1) sits in (0,0)'s sector, so 4 is missing from (0,0)'s candidates.
		Assert.Equal(new byte[] { 1, 2, 3, 5, 6, 7, 8, 9 }, b[0, 0].PencilMarks.GetList());
	}

	[Fact]
	public void HiddenPairNamesOnlyItsTwoNumbers()
	{
		Board b = new Board();
		b.PencilMarkMode = PencilMarkMode.Manual;
		// In Manual mode, clearing leaves no marks, so only the marks set by hand count.
		b.ClearPencilMarks();
		b.HintsEnabled = true;
		b.Language = new XmlFile();
		byte[] placed = { 1, 2, 6, 8, 9 };
		for (int x = 0; x < 5; ++x) b[x, 0].Number = placed[x];
		// cells 5 and 6 hold the only places of 3 and 7, among other marks
		foreach (int n in new[] { 3, 7, 4, 5 }) { b[5, 0].PencilMarks[n] = true; b[6, 0].PencilMarks[n] = true; }
		foreach (int n in new[] { 4, 5 }) { b[7, 0].PencilMarks[n] = true; b[8, 0].PencilMarks[n] = true; }
		// The row still needs 3, 4, 5 and 7. 3 and 7 fit only cells 5 and 6, so SolveHidden
		// removes 4 and 5 there.
		Assert.True(b[0, 0].Row.SolveHidden());
		Assert.Equal(new byte[] { 3, 7 }, b.Hints[0].Numbers);
		Assert.Equal(new byte[] { 3, 7 }, b[5, 0].PencilMarks.GetList());
	}
}
