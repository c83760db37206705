/*
 * Represents a solving hint as text plus two lists: actions, each pairing an action type with a
 * cell position and a number, and highlights, each a list of cell positions with a colour. The
 * static helpers turn a count into a localized name through language keys. Counts without a fixed
 * key fall back to a formatted template.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace PocketSudoku
{
	/// <summary>
	/// Fields are public and are set only through the constructor shown here.
	/// </summary>
	public class HintAction
	{
		public HintActionType Type;
		public CellPosition CellPosition;
		public byte Number;

		public HintAction(HintActionType type, CellPosition pos, byte n)
		{
			Type = type;
			CellPosition = pos;
			Number = n;
		}
	}

	public class Hint
	{
		public List<HintAction> Actions;
		public List<Highlight> Highlights;

		public string Text;
		public byte[] Numbers;

		public Hint()
		{
			Highlights = new List<Highlight>();
			Actions = new List<HintAction>();
		}

		/// <summary>
		/// Counts 1 to 4 map to fixed keys. Any other value, 0 included, fills the "nlet" template
		/// with n, so 5 yields that template with 5 in place of its placeholder.
		/// </summary>
		public static string GetNletName(byte n, XmlFile language)
		{
			switch (n)
			{
				case 1: return language["single"];
				case 2: return language["pair"];
				case 3: return language["triple"];
				case 4: return language["quad"];
				default: return string.Format(language["nlet"], n);
			}
		}

		/// <summary>
		/// Sizes 2 to 5 have named keys. Every other size, 1 included, falls through to the "nfish"
		/// template formatted with n.
		/// </summary>
		public static string GetFishyName(byte n, XmlFile language)
		{
			switch (n)
			{
				case 2: return language["XWing"];
				case 3: return language["Swordfish"];
				case 4: return language["Jellyfish"];
				case 5: return language["Squirmbag"];
				default: return string.Format(language["nfish"], n);
			}
		}

		public static Color DarkColor = Color.FromArgb(179, 179, 179);
		public static Color LightColor = Color.FromArgb(233, 233, 233);

		
		public static Color Chain1Light = Color.FromArgb(178, 178, 255);
		public static Color Chain1Dark = Color.FromArgb(25, 25, 255);

		public static Color Chain2Light = Color.FromArgb(255, 255, 178);
		public static Color Chain2Dark = Color.FromArgb(255, 255, 25);
	}

	public class Highlight
	{
		public List<CellPosition> Cells;
		/// <summary>
		/// Chains to the constructor that receives region.Cells, so only the cells' positions are
		/// stored.
		/// </summary>
		public Highlight(Region region) : this(region.Cells)
		{
		}

		/// <summary>
		/// Every constructor leaves the colour at DarkColor; the colour changes only when a caller
		/// assigns Color afterwards.
		/// </summary>
		public Color Color = Hint.DarkColor;

		public Highlight(Cell cell)
		{
			Cells = new List<CellPosition>();
			Cells.Add(cell.Position);
		}

		/// <summary>
		/// Keeps the input order and any duplicates, storing positions rather than Cell objects.
		/// </summary>
		public Highlight(List<Cell> cells)
		{
			Cells = new List<CellPosition>();
			foreach (Cell cell in cells)
				Cells.Add(cell.Position);
		}

		public Highlight()
		{
			Cells = new List<CellPosition>();
		}
	}
}
