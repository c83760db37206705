using System;

namespace PocketSudoku
{
	/// <summary>
	/// Progress lines of the generating thread.
	/// </summary>
	public static class Log
	{
		public static void WriteLine(string text)
		{
			Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " " + text);
		}
	}
}
