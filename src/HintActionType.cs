/*
 * Names the two kinds of hint action; SetNumber, declared first, is the zero default.
 */
namespace PocketSudoku
{
    public enum HintActionType
    {
        SetNumber,
        ClearPencilMark
    }
}
