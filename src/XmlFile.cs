/*
 * Holds string entries keyed by element name, loaded from and saved to a flat XML file with one
 * child element per key. Open merges each text node into the dictionary, without clearing it
 * first, under the name of the element read just before that node. Nesting is therefore flattened
 * and later duplicates win. The typed getters parse the stored text and fall back to the caller's
 * default on any failure.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace PocketSudoku
{
	public class XmlFile
	{
		private Dictionary<string, string> m_Dictionary = new Dictionary<string, string>();
		public string FileName = "";
		public string RootName = "XmlFile";

		public string this[string s]
		{
			get
			{
				return Get(s);
			}
			set
			{
				Set(s, value);
			}
		}

		public XmlFile()
		{
		}
		
		public XmlFile(string filename, string root)
		{
			FileName = filename;
			RootName = root;
			Open();
		}

		public string Get(string Key)
		{
			try
			{
				return m_Dictionary[Key];
			}
			catch (KeyNotFoundException)
			{
				// A missing key comes back as "?" plus the key, which shows the gap in any label
				// built from it and makes the typed getters fall back to their defaults.
				return "?" + Key;
			}
		}

		public string GetString(string key, string def)
		{
			try
			{
				return m_Dictionary[key];
			}
			catch (KeyNotFoundException)
			{
				return def;
			}
		}

		public int GetInt(string key, int def)
		{
			int value = def;
			try
			{
				value = int.Parse(Get(key));
			}
			catch (Exception) { }
			return value;
		}

		public bool GetBool(string key, bool def)
		{
			bool value = def;
			try
			{
				value = bool.Parse(Get(key));
			}
			catch (Exception) { }
			return value;
		}

		public object GetEnum(string key, object def)
		{
			object value = def;
			try
			{
				// Parsing ignores case and takes the enum type from def, so def must be a value of
				// the wanted enum.
				value = Enum.Parse(def.GetType(), Get(key), true);
			}
			catch (Exception) { }
			return value;
		}

		/// <summary>
		/// the key that holds the value, or "" when none does
		/// </summary>
		public string ContainsValue(string Value)
		{
			foreach (KeyValuePair<string, string> pair in m_Dictionary)
			{
				// Returns the first match in the dictionary's enumeration order, which is
				// unspecified when several keys share the value.
				if (pair.Value == Value) return pair.Key;
			}
			return "";
		}

		public void Set(string Key, string Value)
		{
			m_Dictionary[Key] = Value;
		}

		public void Set(string Key, object Value)
		{
			Set(Key, Value.ToString());
		}
		
		public void Clear()
		{
			m_Dictionary.Clear();
		}

        public bool Open()
		{
			return Open(FileName);
		}

		public bool Open(string filename)
		{
			try
			{
				XmlReaderSettings settings = new XmlReaderSettings();
				// Fragment level lets the reader accept input with several top-level elements.
				settings.ConformanceLevel = ConformanceLevel.Fragment;
				settings.IgnoreWhitespace = true;
				settings.IgnoreComments = true;

				using (XmlReader reader = XmlReader.Create(filename, settings))
				{
					reader.MoveToContent();
					string name = "";
					while (reader.Read())
					{
						switch (reader.NodeType)
						{
							case XmlNodeType.Element:
								name = reader.Name; break;
							case XmlNodeType.Text:
								StringBuilder sb = new StringBuilder(reader.Value);
								// XML parsing turns line breaks into "\n", so they are widened
								// back to "\r\n" for Windows text controls.
								sb.Replace("\n", "\r\n");
								m_Dictionary[name] = sb.ToString();
								break;
						}
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}

		public bool Save()
		{
			return Save(FileName, RootName);
		}

		public bool Save(string filename, string Root)
		{
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.Indent = false;

			// Exceptions here are not caught, so callers see I/O errors instead of a false result.
			using (XmlWriter writer = XmlWriter.Create(filename, settings))
			{
				writer.WriteStartElement(Root);
				foreach (KeyValuePair<string, string> pair in m_Dictionary)
                {
					writer.WriteElementString(pair.Key, pair.Value);
                }
				writer.WriteEndElement();
                writer.Flush();
			}
			return true;
		}
	}
}
