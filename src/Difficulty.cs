/*
 * Lists the difficulty levels with values 0 through 7 in declaration order; VeryEasy is the zero
 * default.
 */
namespace PocketSudoku
{
    public enum Difficulty
    {
        VeryEasy,
        Easy,
        Medium,
        Hard,
        VeryHard,
        Expert,
        Unknown,
        Invalid,
    }
}
