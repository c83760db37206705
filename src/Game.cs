/*
 * Holds one game's record: whether hints were used, whether it was solved, and its unsigned
 * seconds count, defaulting to false and zero.
 */
namespace PocketSudoku
{
    public class Game
    {
        public bool UsedHints;
        public bool Solved;
        public uint Seconds;
    }
}
