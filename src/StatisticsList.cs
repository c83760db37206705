/*
 * Keeps the list of game records and moves it to and from a binary file: a record count, then the
 * same fixed-order fields for each record. LoadFromFile replaces the list's contents with the
 * file's records, and SaveToFile writes them in the same field order, so the two methods must
 * change together. GetNames and SortByTime work only on the list in memory.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace PocketSudoku
{
    public class StatisticsList
    {
        public List<Statistics> Statistics;
        public StatisticsList()
        {
            Statistics = new List<Statistics>();
        }

		/// <summary>
		/// Saves the Statistics to a file.
		/// </summary>
        public bool SaveToFile(string FileName)
        {
            try
            {
                // FileMode.Create truncates an existing file, and any exception is swallowed and
                // reported as false.
                using (FileStream sw = new FileStream(FileName, FileMode.Create))
                {
                    BinaryWriter bw = new BinaryWriter(sw);
                    bw.Write(Statistics.Count);
                    foreach (Statistics stat in Statistics)
                    {
                        // The writer's default UTF-8 encoding means the byte length varies, but
                        // LoadFromFile reads back exactly 32 characters.
                        bw.Write(stat._Name);
                        bw.Write(stat.Seconds);
                        bw.Write((byte)stat.Difficulty);
						bw.Write((byte)stat.PencilMarkMode);
                        // Height comes before Width here and in LoadFromFile, and swapping it on
                        // one side only would transpose every stored size.
                        bw.Write(stat.SectorDimensions.Height);
                        bw.Write(stat.SectorDimensions.Width);
                        bw.Write(stat.Diagonals);
                        bw.Write(stat.Squiggly);
                        bw.Write(stat.UsedHints);
                        // ToFileTime converts local time to UTC file time, and FromFileTime
                        // converts it back to local time on load.
                        bw.Write(stat.dateTime.ToFileTime());
                    }
                    bw.Close();
                    sw.Close();
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

		/// <summary>
		/// Loads the statistics from a file
		/// </summary>
        public bool LoadFromFile(string FileName)
        {
            try
            {
                using (FileStream fs = new FileStream(FileName, FileMode.Open))
                {
                    BinaryReader br = new BinaryReader(fs);
                    int count = br.ReadInt32();
                    // The list is cleared before reading, so a file that fails partway leaves only
                    // the records read so far, and false is returned.
                    Statistics.Clear();
                    // A negative count makes this throw, and the catch turns that into false.
                    Statistics.Capacity = count;
                    for (int i = 0; i < count; i++)
                    {
						Statistics s = new Statistics();
                        s._Name = br.ReadChars(32);
                        s.Seconds = br.ReadUInt32();
                        s.Difficulty = (Difficulty)br.ReadByte();
                        s.PencilMarkMode = (PencilMarkMode)br.ReadByte();
                        s.SectorDimensions.Height = br.ReadByte();
                        s.SectorDimensions.Width = br.ReadByte();
                        s.Diagonals = br.ReadBoolean();
                        s.Squiggly = br.ReadBoolean();
                        s.UsedHints = br.ReadBoolean();
                        s.dateTime = DateTime.FromFileTime(br.ReadInt64());
                        Statistics.Add(s);
                    }
                    br.Close();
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
		/// Comparator to sort by statistic time
		/// </summary>
        private static int CompareByTime(Statistics s1, Statistics s2)
        {
            // Compares instead of subtracting, because a difference of uint values would wrap
            // around rather than go negative.
            if (s1.Seconds < s2.Seconds) return -1;
            else if (s1.Seconds > s2.Seconds) return 1;
            else return 0;
        }

		/// <summary>
		/// Retrieves an array of all names in the Statistics
		/// </summary>
        public string[] GetNames()
        {
            List<string> names = new List<string>();
            // Walks from the end so that names of later-added records come first, and Contains
            // keeps only the first occurrence of each name.
            for (int i = Statistics.Count - 1; i >= 0; i--)
            {
                if (names.Contains(Statistics[i].Name) == false)
                    names.Add(Statistics[i].Name);
            }
            return names.ToArray();
        }

		/// <summary>
		/// Sorts the Statistics using the comparator method
		/// </summary>
        public void SortByTime()
        {
            // no public comparator
            Statistics.Sort(CompareByTime);
        }
    }
}
