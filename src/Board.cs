using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace PocketSudoku
{
	public class Board
	{
		public byte Width = 9;
		public byte Height = 9;
		public byte Dimension = 9;
		public byte SectorWidth = 3;
		public byte SectorHeight = 3;

		public bool HasDiagonals;
		public bool Squiggly;
		public bool HorizontalNumberSymmetry;
		public bool VerticalNumberSymmetry;
		public Difficulty Difficulty = Difficulty.Medium;
		public Game Game = new Game();

		public bool HintsEnabled;
		public List<Hint> Hints = new List<Hint>();

		private Cell[,] m_Cells;
		private byte[] m_Layout;        // the sector of each cell, index y * Dimension + x
		private List<Region> m_Rows = new List<Region>();
		private List<Region> m_Columns = new List<Region>();
		private List<Region> m_Sectors = new List<Region>();
		private List<Region> m_Diagonals = new List<Region>();
		private List<Region> m_Regions = new List<Region>();
		private Random m_Random = new Random();
		private int m_Nodes;            // what is left of a search's budget
		private int[] m_Solution;       // a solution that MakeSquiggly kept the layout to

		private PencilMarkMode m_PencilMarkMode = PencilMarkMode.Automatic;   // as the menu shows at the start
		public PencilMarkMode PencilMarkMode
		{
			get
			{
				return m_PencilMarkMode;
			}
			set
			{
				m_PencilMarkMode = value;
				if (value == PencilMarkMode.Automatic)
				{
					SetCandidateMarks();
				}
			}
		}

		private XmlFile m_Language;
		public XmlFile Language
		{
			get
			{
				return m_Language;
			}
			set
			{
				m_Language = value;
				foreach (Cell c in m_Cells)
				{
					c.Language = value;
				}
				foreach (Region r in m_Regions)
				{
					r.Language = value;
				}
			}
		}

		/// <summary>
		/// the sector layout
		/// </summary>
		public string Shape
		{
			get
			{
				StringBuilder sb = new StringBuilder();
				foreach (byte b in m_Layout)
				{
					sb.Append((char)('A' + b));
				}
				return sb.ToString();
			}
		}

		public Cell this[int x, int y]
		{
			get
			{
				return m_Cells[x, y];
			}
		}

		public Board()
		{
			SetUp();
		}

		/// <summary>
		/// a copy of the cells and settings; the copy shares the original's Game
		/// </summary>
		public Board(Board board)
		{
			CopyFrom(board);
		}

		public Board Clone()
		{
			return new Board(this);
		}

		private void CopyFrom(Board board)
		{
			Width = board.Width;
			Height = board.Height;
			Dimension = board.Dimension;
			SectorWidth = board.SectorWidth;
			SectorHeight = board.SectorHeight;
			HasDiagonals = board.HasDiagonals;
			Squiggly = board.Squiggly;
			HorizontalNumberSymmetry = board.HorizontalNumberSymmetry;
			VerticalNumberSymmetry = board.VerticalNumberSymmetry;
			Difficulty = board.Difficulty;
			Game = board.Game;
			HintsEnabled = board.HintsEnabled;
			m_PencilMarkMode = PencilMarkMode.Manual;
			BuildRegions((byte[])board.m_Layout.Clone());
			for (int x = 0; x < Width; ++x)
			{
				for (int y = 0; y < Height; ++y)
				{
					Cell c = m_Cells[x, y], o = board.m_Cells[x, y];
					c.Number = o.Number;
					c.Starting = o.Starting;
					c.Colour = o.Colour;
					for (int n = 1; n <= Dimension; ++n)
					{
						c.PencilMarks[n] = o.PencilMarks[n];
					}
				}
			}
			m_PencilMarkMode = board.m_PencilMarkMode;
			Language = board.Language;
		}

		#region Set up

		/// <summary>
		/// builds the cells and their regions for the size and variants set
		/// </summary>
		public void SetUp()
		{
			Width = Height = Dimension = (byte)(SectorWidth * SectorHeight);
			byte[] layout = new byte[Dimension * Dimension];
			for (int y = 0; y < Dimension; ++y)
			{
				for (int x = 0; x < Dimension; ++x)
				{
					layout[y * Dimension + x] = (byte)((y / SectorHeight) * SectorHeight + x / SectorWidth);
				}
			}
			BuildRegions(layout);
			if (Squiggly)
			{
				MakeSquiggly();
			}
		}

		private void BuildRegions(byte[] layout)
		{
			m_Layout = layout;
			m_Solution = null;
			m_Cells = new Cell[Dimension, Dimension];
			m_Rows.Clear();
			m_Columns.Clear();
			m_Sectors.Clear();
			m_Diagonals.Clear();
			for (int i = 0; i < Dimension; ++i)
			{
				m_Rows.Add(new Region(this, (sbyte)i));
				m_Columns.Add(new Region(this, (sbyte)i));
				m_Sectors.Add(new Region(this, (sbyte)i));
			}
			if (HasDiagonals)
			{
				m_Diagonals.Add(new Region(this, 0));
				m_Diagonals.Add(new Region(this, 1));
			}
			for (int y = 0; y < Dimension; ++y)
			{
				for (int x = 0; x < Dimension; ++x)
				{
					Cell c = new Cell(this, x, y);
					m_Cells[x, y] = c;
					c.Row = m_Rows[y];
					c.Column = m_Columns[x];
					c.Sector = m_Sectors[layout[y * Dimension + x]];
					if (HasDiagonals && x == y) c.Diagonal1 = m_Diagonals[0];
					if (HasDiagonals && x == Dimension - 1 - y) c.Diagonal2 = m_Diagonals[1];
				}
			}
			for (int y = 0; y < Dimension; ++y)
			{
				for (int x = 0; x < Dimension; ++x)
				{
					Cell c = m_Cells[x, y];
					if (x > 0) c.Left = m_Cells[x - 1, y];
					if (x < Dimension - 1) c.Right = m_Cells[x + 1, y];
					if (y > 0) c.Top = m_Cells[x, y - 1];
					if (y < Dimension - 1) c.Bottom = m_Cells[x, y + 1];
				}
			}
			m_Regions.Clear();
			m_Regions.AddRange(m_Rows);
			m_Regions.AddRange(m_Columns);
			m_Regions.AddRange(m_Sectors);
			m_Regions.AddRange(m_Diagonals);
			Language = m_Language;
			PencilMarkMode = m_PencilMarkMode;     // new cells get their candidates in Automatic mode
		}

		/// <summary>
		/// fills the board with a random solution, then moves a cell into the neighbouring sector
		/// and that sector's cell holding the same number back, while both sectors stay connected,
		/// so every layout keeps that solution
		/// </summary>
		private void MakeSquiggly()
		{
			string regular = Shape;
			for (int attempt = 0; attempt < 20 && Shape == regular; ++attempt)
			{
				int[] solution = null;
				if (Search(GetValues(), 1, true, ref solution, 100000) != 1) continue;
				m_Solution = solution;
				for (int swaps = 0; swaps < Dimension * Dimension * 40; ++swaps)
				{
					Cell a = m_Cells[m_Random.Next(Dimension), m_Random.Next(Dimension)];
					Cell b = m_Random.Next(2) == 0 ? a.Right : a.Bottom;
					if (b == null || a.Sector == b.Sector) continue;
					Region ra = a.Sector, rb = b.Sector;
					int n = solution[a.Position.Y * Dimension + a.Position.X];
					Cell d = rb.Cells.Find(c => solution[c.Position.Y * Dimension + c.Position.X] == n);
					a.Sector = rb;
					d.Sector = ra;
					if (!ra.CheckConnected() || !rb.CheckConnected())
					{
						d.Sector = rb;
						a.Sector = ra;
					}
				}
				foreach (Cell c in m_Cells)
				{
					m_Layout[c.Position.Y * Dimension + c.Position.X] = (byte)c.Sector.Id;
				}
			}
		}

		#endregion

		#region Rules

		/// <summary>
		/// no number twice in any region
		/// </summary>
		public bool RuleCheck()
		{
			foreach (Region r in m_Regions)
			{
				bool[] seen = new bool[Dimension + 1];
				foreach (Cell c in r.Cells)
				{
					if (c.Number == 0) continue;
					if (seen[c.Number]) return false;
					seen[c.Number] = true;
				}
			}
			return true;
		}

		public bool Solved()
		{
			foreach (Cell c in m_Cells)
			{
				if (c.Number == 0) return false;
			}
			return RuleCheck();
		}

		public bool NumberCompleted(byte n)
		{
			int count = 0;
			foreach (Cell c in m_Cells)
			{
				if (c.Number == n) count++;
			}
			return count == Dimension;
		}

		#endregion

		#region Pencil marks and game

		/// <summary>
		/// every empty cell's marks become its candidates: the numbers no cell it sees holds
		/// </summary>
		private void SetCandidateMarks()
		{
			foreach (Cell c in m_Cells)
			{
				c.PencilMarks.Clear();
				if (c.Number != 0) continue;
				for (int n = 1; n <= Dimension; ++n)
				{
					c.PencilMarks[n] = true;
				}
				foreach (Region r in c.Regions)
				{
					foreach (Cell o in r.Cells)
					{
						if (o.Number != 0) c.PencilMarks.UnSet(o.Number);
					}
				}
			}
		}

		public void ClearPencilMarks()
		{
			foreach (Cell c in m_Cells)
			{
				c.PencilMarks.Clear();
			}
			if (PencilMarkMode == PencilMarkMode.Automatic)
			{
				SetCandidateMarks();
			}
		}

		/// <summary>
		/// the numbers on the board become its starting numbers, and Difficulty their rating
		/// </summary>
		public void MakeStarting()
		{
			foreach (Cell c in m_Cells)
			{
				c.Starting = c.Number != 0;
			}
			Game = new Game();
			int solutions = SolveBruteForce(false);
			if (solutions == 0)
				Difficulty = Difficulty.Invalid;
			else if (solutions != 1)
				Difficulty = Difficulty.Unknown;
			else
				Difficulty = new Board(this).Solve();
		}

		/// <summary>
		/// clears what the player entered
		/// </summary>
		public void Restart()
		{
			foreach (Cell c in m_Cells)
			{
				if (!c.Starting) c.Clear();
				c.Colour = 0;
			}
		}

		public void Clear()
		{
			foreach (Cell c in m_Cells)
			{
				c.Clear();
				c.Colour = 0;
			}
		}

		public string GetDescriptiveString(XmlFile language)
		{
			string s = Dimension + "x" + Dimension + ", " + EnumUtils.ToString(Difficulty, language);
			if (Squiggly) s += ", " + language["GameSquiggly"];
			if (HasDiagonals) s += ", " + language["GameDiagonals"];
			if (VerticalNumberSymmetry) s += ", " + language["GameVerticalSymmetry"];
			if (HorizontalNumberSymmetry) s += ", " + language["GameHorizontalSymmetry"];
			return s;
		}

		#endregion

		#region Solving

		/// <summary>
		/// Solves the board with the techniques of Cell and Region, easiest first and back to the
		/// easiest after each step, and rates it by the hardest step needed. The ladder:
		/// VeryEasy: single possibility (a cell with one candidate);
		/// Easy: single position (a number with one place in a region);
		/// Medium: all of a number in a sector on one line, or all on a line in one sector;
		/// Hard: naked pairs, triples, ...; VeryHard: hidden pairs, triples, ...;
		/// Expert: brute force was needed; Invalid: no solution; Unknown: several solutions, or more
		/// than the brute force search's budget.
		/// </summary>
		public Difficulty Solve()
		{
			Hints.Clear();
			if (!RuleCheck()) return Difficulty.Invalid;
			if (PencilMarkMode != PencilMarkMode.Automatic)
			{
				SetCandidateMarks();    // in Automatic mode the marks are the candidates less what the player cleared
			}
			Difficulty hardest = Difficulty.VeryEasy;
			Difficulty step;
			while ((step = SolveStep()) != Difficulty.Unknown)
			{
				if (step > hardest) hardest = step;
			}
			foreach (Cell c in m_Cells)
			{
				if (c.Number == 0)
				{
					int solutions = SolveBruteForce(true);
					if (solutions == 0) return Difficulty.Invalid;
					if (solutions != 1) return Difficulty.Unknown;
					return Difficulty.Expert;
				}
			}
			return RuleCheck() ? hardest : Difficulty.Invalid;
		}

		/// <summary>
		/// one step of the easiest technique that applies; Unknown when none does
		/// </summary>
		private Difficulty SolveStep()
		{
			foreach (Cell c in m_Cells)
			{
				if (c.SolveSinglePossibility())
				{
					foreach (Region r in c.Regions)
					{
						foreach (Cell o in r.Cells)
						{
							o.PencilMarks.UnSet(c.Number);
						}
					}
					return Difficulty.VeryEasy;
				}
			}
			foreach (Region r in m_Regions)
			{
				if (r.SolveSinglePosition()) return Difficulty.Easy;
			}
			foreach (Region r in m_Sectors)
			{
				if (r.SolveAllInSameSector()) return Difficulty.Medium;
			}
			foreach (Region r in m_Regions)
			{
				if (!m_Sectors.Contains(r) && r.SolveAllInSameLine()) return Difficulty.Medium;
			}
			foreach (Region r in m_Regions)
			{
				if (r.SolveNaked()) return Difficulty.Hard;
			}
			foreach (Region r in m_Regions)
			{
				if (r.SolveHidden()) return Difficulty.VeryHard;
			}
			return Difficulty.Unknown;
		}

		/// <summary>
		/// counts the solutions of the board as it stands, stopping at 2; with fill and one
		/// solution, fills it in; -1 when the search runs out of its budget
		/// </summary>
		public int SolveBruteForce(bool fill)
		{
			int[] values = GetValues();
			int[] solution = null;
			int count = Search(values, 2, false, ref solution, 1000000);
			if (fill && count == 1)
			{
				SetValues(solution, false);
			}
			return count;
		}

		private int[] GetValues()
		{
			int[] values = new int[Dimension * Dimension];
			foreach (Cell c in m_Cells)
			{
				values[c.Position.Y * Dimension + c.Position.X] = c.Number;
			}
			return values;
		}

		private void SetValues(int[] values, bool starting)
		{
			foreach (Cell c in m_Cells)
			{
				int v = values[c.Position.Y * Dimension + c.Position.X];
				if (c.Number == 0 || starting) c.Number = (byte)v;
				if (starting) c.Starting = v != 0;
			}
		}

		/// <summary>
		/// backtracking on bit masks, always at the empty cell with the fewest candidates; counts
		/// solutions up to max and keeps the first in solution; -1 when it needs more than nodes steps
		/// </summary>
		private int Search(int[] values, int max, bool random, ref int[] solution, int nodes)
		{
			int cells = values.Length;
			int[][] regionsOf = new int[cells][];
			int[] used = new int[m_Regions.Count];
			for (int i = 0; i < cells; ++i)
			{
				Cell c = m_Cells[i % Dimension, i / Dimension];
				regionsOf[i] = new int[c.Regions.Length];
				for (int k = 0; k < c.Regions.Length; ++k)
				{
					int r = m_Regions.IndexOf(c.Regions[k]);
					regionsOf[i][k] = r;
					if (values[i] == 0) continue;
					if ((used[r] & (1 << values[i])) != 0) return 0;
					used[r] |= 1 << values[i];
				}
			}
			int count = 0;
			m_Nodes = nodes;
			Search((int[])values.Clone(), regionsOf, used, max, random, ref count, ref solution);
			return m_Nodes < 0 ? -1 : count;
		}

		private void Search(int[] values, int[][] regionsOf, int[] used, int max, bool random, ref int count, ref int[] solution)
		{
			if (--m_Nodes < 0) return;
			int full = ((1 << (Dimension + 1)) - 1) & ~1;
			int best = -1, bestMask = 0, bestCount = int.MaxValue;
			for (int i = 0; i < values.Length; ++i)
			{
				if (values[i] != 0) continue;
				int mask = full;
				foreach (int r in regionsOf[i])
				{
					mask &= ~used[r];
				}
				int n = BitCount(mask);
				if (n < bestCount)
				{
					best = i;
					bestMask = mask;
					bestCount = n;
					if (n <= 1) break;
				}
			}
			if (best < 0)
			{
				if (count++ == 0) solution = (int[])values.Clone();
				return;
			}
			List<int> numbers = new List<int>();
			for (int v = 1; v <= Dimension; ++v)
			{
				if ((bestMask & (1 << v)) != 0) numbers.Add(v);
			}
			if (random)
			{
				for (int k = numbers.Count - 1; k > 0; --k)
				{
					int j = m_Random.Next(k + 1);
					int t = numbers[k]; numbers[k] = numbers[j]; numbers[j] = t;
				}
			}
			foreach (int v in numbers)
			{
				values[best] = v;
				foreach (int r in regionsOf[best]) used[r] |= 1 << v;
				Search(values, regionsOf, used, max, random, ref count, ref solution);
				foreach (int r in regionsOf[best]) used[r] &= ~(1 << v);
				values[best] = 0;
				if (count >= max || m_Nodes < 0) return;
			}
		}

		private static int BitCount(int mask)
		{
			int n = 0;
			for (; mask != 0; mask &= mask - 1) n++;
			return n;
		}

		#endregion

		#region Generating

		/// <summary>
		/// makes a random puzzle with one solution, aiming at the Difficulty set, from new filled
		/// grids for up to Dimension seconds; Difficulty then holds the rating of the puzzle made
		/// </summary>
		public void Generate()
		{
			Difficulty target = Difficulty;
			Board work = new Board(this);
			work.m_PencilMarkMode = PencilMarkMode.Manual;
			work.HintsEnabled = false;
			int[] best = null;
			Difficulty bestRating = Difficulty.Invalid;
			List<List<int>> groups = SymmetryGroups();
			DateTime start = DateTime.Now;
			while (best == null || (DateTime.Now - start).TotalSeconds < Dimension)
			{
				int[] puzzle = m_Solution == null ? null : (int[])m_Solution.Clone();
				if (puzzle == null && Search(new int[Dimension * Dimension], 1, true, ref puzzle, 100000) != 1) continue;
				for (int k = groups.Count - 1; k > 0; --k)
				{
					int j = m_Random.Next(k + 1);
					List<int> t = groups[k]; groups[k] = groups[j]; groups[j] = t;
				}
				foreach (List<int> group in groups)
				{
					int[] saved = (int[])puzzle.Clone();
					foreach (int i in group) puzzle[i] = 0;
					int[] solution = null;
					if (Search(puzzle, 2, false, ref solution, 20000) != 1 || (target < Difficulty.Expert && work.Rate(puzzle) > target))
					{
						puzzle = saved;
					}
				}
				Difficulty rating = work.Rate(puzzle);
				if (best == null || Math.Abs(rating - target) < Math.Abs(bestRating - target))
				{
					best = puzzle;
					bestRating = rating;
				}
				if (rating == target) break;
			}
			PencilMarkMode mode = m_PencilMarkMode;
			m_PencilMarkMode = PencilMarkMode.Manual;
			Clear();
			SetValues(best, true);
			PencilMarkMode = mode;
			Difficulty = bestRating;
		}

		private Difficulty Rate(int[] puzzle)
		{
			Clear();
			SetValues(puzzle, true);
			return Solve();
		}

		/// <summary>
		/// groups of cells whose givens go together: mirrored about the axes chosen
		/// </summary>
		private List<List<int>> SymmetryGroups()
		{
			List<List<int>> groups = new List<List<int>>();
			bool[] done = new bool[Dimension * Dimension];
			for (int y = 0; y < Dimension; ++y)
			{
				for (int x = 0; x < Dimension; ++x)
				{
					if (done[y * Dimension + x]) continue;
					List<int> group = new List<int>();
					int mx = Dimension - 1 - x, my = Dimension - 1 - y;
					AddToGroup(group, done, x, y);
					if (VerticalNumberSymmetry) AddToGroup(group, done, mx, y);
					if (HorizontalNumberSymmetry) AddToGroup(group, done, x, my);
					if (VerticalNumberSymmetry && HorizontalNumberSymmetry) AddToGroup(group, done, mx, my);
					groups.Add(group);
				}
			}
			return groups;
		}

		private void AddToGroup(List<int> group, bool[] done, int x, int y)
		{
			if (done[y * Dimension + x]) return;
			done[y * Dimension + x] = true;
			group.Add(y * Dimension + x);
		}

		#endregion

		#region Files

		/// <summary>
		/// saves the whole game; a name ending in .txt is written as text, one row a line
		/// </summary>
		public bool SaveToFile(string fileName)
		{
			try
			{
				if (fileName.ToLower().EndsWith(".txt"))
				{
					using (StreamWriter sw = new StreamWriter(fileName))
					{
						for (int y = 0; y < Height; ++y)
						{
							StringBuilder sb = new StringBuilder();
							for (int x = 0; x < Width; ++x)
							{
								int n = m_Cells[x, y].Number;
								sb.Append(n == 0 ? '.' : n <= 9 ? (char)('0' + n) : (char)('A' + n - 10));
							}
							sw.WriteLine(sb.ToString());
						}
					}
					return true;
				}
				using (FileStream fs = new FileStream(fileName, FileMode.Create))
				{
					BinaryWriter bw = new BinaryWriter(fs);
					bw.Write("PocketSudoku");
					bw.Write(SectorWidth);
					bw.Write(SectorHeight);
					bw.Write(HasDiagonals);
					bw.Write(Squiggly);
					bw.Write(HorizontalNumberSymmetry);
					bw.Write(VerticalNumberSymmetry);
					bw.Write((byte)Difficulty);
					bw.Write((byte)PencilMarkMode);
					bw.Write(m_Layout);
					foreach (Cell c in m_Cells)
					{
						bw.Write(c.Number);
						bw.Write(c.Starting);
						bw.Write(c.Colour);
						for (int n = 1; n <= Dimension; ++n)
						{
							bw.Write(c.PencilMarks[n]);
						}
					}
					bw.Write(Game.UsedHints);
					bw.Write(Game.Solved);
					bw.Write(Game.Seconds);
					bw.Close();
					fs.Close();
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// loads a game saved by SaveToFile; false, leaving the board as it was, when the file is
		/// missing or not such a game
		/// </summary>
		public bool LoadFromFile(string fileName)
		{
			Board b = new Board();
			try
			{
				if (fileName.ToLower().EndsWith(".txt"))
				{
					if (!b.ReadText(File.ReadAllLines(fileName))) return false;
					b.PencilMarkMode = PencilMarkMode;
				}
				else
				{
					using (BinaryReader br = new BinaryReader(new FileStream(fileName, FileMode.Open)))
					{
						if (br.ReadString() != "PocketSudoku") return false;
						b.SectorWidth = br.ReadByte();
						b.SectorHeight = br.ReadByte();
						b.Width = b.Height = b.Dimension = (byte)(b.SectorWidth * b.SectorHeight);
						b.HasDiagonals = br.ReadBoolean();
						b.Squiggly = br.ReadBoolean();
						b.HorizontalNumberSymmetry = br.ReadBoolean();
						b.VerticalNumberSymmetry = br.ReadBoolean();
						b.Difficulty = (Difficulty)br.ReadByte();
						PencilMarkMode mode = (PencilMarkMode)br.ReadByte();
						b.BuildRegions(br.ReadBytes(b.Dimension * b.Dimension));
						foreach (Cell c in b.m_Cells)
						{
							c.Number = br.ReadByte();
							c.Starting = br.ReadBoolean();
							c.Colour = br.ReadByte();
							for (int n = 1; n <= b.Dimension; ++n)
							{
								c.PencilMarks[n] = br.ReadBoolean();
							}
						}
						b.m_PencilMarkMode = mode;
						b.Game.UsedHints = br.ReadBoolean();
						b.Game.Solved = br.ReadBoolean();
						b.Game.Seconds = br.ReadUInt32();
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			b.Language = Language;
			CopyFrom(b);
			return true;
		}

		/// <summary>
		/// N lines of N characters give an N x N board with regular sectors; its numbers are
		/// starting numbers
		/// </summary>
		private bool ReadText(string[] lines)
		{
			List<string> rows = new List<string>();
			foreach (string line in lines)
			{
				if (line.Trim().Length > 0) rows.Add(line.Trim().ToUpper());
			}
			int size = rows.Count;
			int height = (int)Math.Sqrt(size);
			while (height > 1 && size % height != 0) height--;
			if (height < 2 || size > 16) return false;
			SectorHeight = (byte)height;
			SectorWidth = (byte)(size / height);
			SetUp();
			int[] values = new int[size * size];
			for (int y = 0; y < size; ++y)
			{
				if (rows[y].Length != size) return false;
				for (int x = 0; x < size; ++x)
				{
					char ch = rows[y][x];
					int n = ch == '.' ? 0 : ch <= '9' ? ch - '0' : ch - 'A' + 10;
					if (n < 0 || n > size) return false;
					values[y * size + x] = n;
				}
			}
			SetValues(values, true);
			MakeStarting();
			return true;
		}

		#endregion
	}
}
