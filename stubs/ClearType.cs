// Stand-in for the device's font-smoothing (ClearType) setting: the state is kept in memory and
// is disabled when the program starts.
namespace PocketSudoku
{
	public static class ClearType
	{
		private static bool m_Enabled;

		public static bool IsEnabled()
		{
			return m_Enabled;
		}

		public static void Enable()
		{
			m_Enabled = true;
		}

		public static void Disable()
		{
			m_Enabled = false;
		}
	}
}
