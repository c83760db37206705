/*
 * Reads seven preferences from an XmlFile in the constructor, each with the default written beside
 * its key. Save writes every field back under the same key and returns what the file's own Save
 * returns.
 */
namespace PocketSudoku
{
	/// <summary>
	/// The preferences, kept in an xml file beside the program.
	/// </summary>
	public class Settings
	{
		private XmlFile m_File;

		public ClearTypeAction ClearType;
		public int ClearDelay;
		public int UndoDepth;
		public bool AllowMistakes;
		public bool SkipNumbers;
		public bool AutoPause;
		public string Language;

		public Settings(string filename)
		{
			m_File = new XmlFile(filename, "Settings");
			ClearType = (ClearTypeAction)m_File.GetEnum("ClearType", ClearTypeAction.Null);
			ClearDelay = m_File.GetInt("ClearDelay", 400);
			UndoDepth = m_File.GetInt("UndoDepth", 20);
			AllowMistakes = m_File.GetBool("AllowMistakes", false);
			SkipNumbers = m_File.GetBool("SkipNumbers", false);
			AutoPause = m_File.GetBool("AutoPause", true);
			Language = m_File.GetString("Language", "English");
		}

		/// <summary>
		/// The keys here must match the ones the constructor reads, or a saved value would not be
		/// read back.
		/// </summary>
		public bool Save()
		{
			m_File.Set("ClearType", ClearType);
			m_File.Set("ClearDelay", ClearDelay);
			m_File.Set("UndoDepth", UndoDepth);
			m_File.Set("AllowMistakes", AllowMistakes);
			m_File.Set("SkipNumbers", SkipNumbers);
			m_File.Set("AutoPause", AutoPause);
			m_File.Set("Language", Language);
			return m_File.Save();
		}
	}
}
