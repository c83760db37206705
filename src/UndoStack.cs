using System.Collections.Generic;

namespace PocketSudoku
{
	public class UndoStatus
	{
		public Board Board;
		public byte CurrentNumber;

		public UndoStatus(Board board, byte currentNumber)
		{
			Board = board;
			CurrentNumber = currentNumber;
		}
	}

	/// <summary>
	/// A stack of game states that drops its oldest entries beyond MaxLength.
	/// </summary>
	public class UndoStack
	{
		private List<UndoStatus> m_Items = new List<UndoStatus>();   // the top is the last item
		private int m_MaxLength = 20;

		public int MaxLength
		{
			get
			{
				return m_MaxLength;
			}
			set
			{
				m_MaxLength = value;
				Trim();
			}
		}

		public int Count
		{
			get
			{
				return m_Items.Count;
			}
		}

		public void Push(UndoStatus status)
		{
			m_Items.Add(status);
			Trim();
		}

		public UndoStatus Pop()
		{
			UndoStatus status = m_Items[m_Items.Count - 1];
			m_Items.RemoveAt(m_Items.Count - 1);
			return status;
		}

		public void Clear()
		{
			m_Items.Clear();
		}

		/// <summary>
		/// The 0-based depth of the deepest entry of the run, from the top down, that holds the same
		/// starting numbers as the top entry; -1 when empty.
		/// </summary>
		public int FindStart()
		{
			int depth = -1;
			for (int i = m_Items.Count - 1; i >= 0; --i)
			{
				if (depth >= 0 && !SameStart(m_Items[i].Board, m_Items[m_Items.Count - 1].Board))
				{
					break;
				}
				depth = m_Items.Count - 1 - i;
			}
			return depth;
		}

		private static bool SameStart(Board a, Board b)
		{
			if (a.Width != b.Width || a.Height != b.Height)
			{
				return false;
			}
			for (int x = 0; x < a.Width; ++x)
			{
				for (int y = 0; y < a.Height; ++y)
				{
					if (a[x, y].Starting != b[x, y].Starting || (a[x, y].Starting && a[x, y].Number != b[x, y].Number))
					{
						return false;
					}
				}
			}
			return true;
		}

		private void Trim()
		{
			while (m_Items.Count > m_MaxLength && m_Items.Count > 0)
			{
				m_Items.RemoveAt(0);
			}
		}
	}
}
