namespace PocketSudoku
{
	/// <summary>
	/// The pencil marks of one cell, for the numbers 1 to Dimension. A filled cell has no marks
	/// that count as candidates.
	/// </summary>
	public class PencilMarks
	{
		private Cell m_Cell;
		private bool[] m_Marks = new bool[17];    // index n for number n

		public PencilMarks(Cell cell)
		{
			m_Cell = cell;
		}

		public bool this[int n]
		{
			get
			{
				return m_Cell.Number == 0 && m_Marks[n];
			}
			set
			{
				m_Marks[n] = value;
			}
		}

		public void UnSet(int n)
		{
			m_Marks[n] = false;
		}

		public void Switch(int n)
		{
			m_Marks[n] = !m_Marks[n];
		}

		/// <summary>
		/// index k holds the mark of number k + 1
		/// </summary>
		public bool[] Get()
		{
			bool[] marks = new bool[m_Cell.Board.Dimension];
			for (int k = 0; k < marks.Length; ++k)
			{
				marks[k] = this[k + 1];
			}
			return marks;
		}

		public byte[] GetList()
		{
			System.Collections.Generic.List<byte> list = new System.Collections.Generic.List<byte>();
			for (byte n = 1; n <= m_Cell.Board.Dimension; ++n)
			{
				if (this[n]) list.Add(n);
			}
			return list.ToArray();
		}

		/// <summary>
		/// in Automatic mode the marks become the cell's candidates, in the other modes none
		/// </summary>
		public void Clear()
		{
			m_Marks = new bool[17];
			if (m_Cell.Board.PencilMarkMode != PencilMarkMode.Automatic) return;
			for (byte n = 1; n <= m_Cell.Board.Dimension; ++n)
			{
				AutoUpdate(n, false);
			}
		}

		/// <summary>
		/// set: a cell that this one sees now holds n, so n goes. Not set: n comes back only if no
		/// cell that this one sees still holds n.
		/// </summary>
		public void AutoUpdate(byte n, bool set)
		{
			if (set)
			{
				m_Marks[n] = false;
				return;
			}
			foreach (Region r in m_Cell.Regions)
			{
				foreach (Cell c in r.Cells)
				{
					if (c != m_Cell && c.Number == n) return;
				}
			}
			m_Marks[n] = true;
		}
	}
}
