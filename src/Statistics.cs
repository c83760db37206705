/*
 * Records one game result: a player name in a fixed 32-character buffer, elapsed seconds, a
 * timestamp taken when the record is created, and the options the game used.
 */
using System;
using System.Text;

namespace PocketSudoku
{
    public class Statistics
    {
        public char[] _Name = new char[32];
        public string Name
        {
            get
            {
                StringBuilder sb = new StringBuilder();
                // Zero characters are skipped rather than treated as a terminator, so padding
                // anywhere in the buffer is dropped.
                for (int i = 0; i < 32; i++)
                    if (_Name[i] != 0) sb.Append(_Name[i]);
                return sb.ToString();
            }
            set
            {
                // A fresh array clears characters left over from a longer earlier name, and input
                // beyond 32 characters is cut off.
                _Name = new char[32];
                for (int i = 0; i < Math.Min(value.Length, 32); i++)
                    _Name[i] = value[i];
            }
        }
        public DateTime dateTime = DateTime.Now;
        public uint Seconds;
        public string Time
        {
            get
            {
                uint seconds = Seconds;
				
                // Example: 3725 seconds gives hour 1 with 125 left, then minute 2 and seconds 5,
                // shown as 01:02:05.
                uint hour = seconds / 3600;
                seconds -= hour * 3600;

                uint minute = seconds / 60;
                seconds -= minute * 60;
                
                return
                    (hour < 10 ? "0" : "") + hour.ToString() + ":" +
                    (minute < 10 ? "0" : "") + minute.ToString() + ":" +
                    (seconds < 10 ? "0" : "") + seconds.ToString();
            }
        }
        public Difficulty Difficulty;
        public PencilMarkMode PencilMarkMode;
        public SectorDimensions SectorDimensions;
        public bool Diagonals, Squiggly, UsedHints;
    }
};
