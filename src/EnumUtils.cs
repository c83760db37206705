using System;

namespace PocketSudoku
{
	public static class EnumUtils
	{
		/// <summary>
		/// The language file's text for the name of the enum value.
		/// </summary>
		public static string ToString(Enum value, XmlFile language)
		{
			return language[value.ToString()];
		}
	}
}
