/*
 * Lists the ClearType choices; Null comes first, so it is the enum's default value, zero.
 */
namespace PocketSudoku
{
    public enum ClearTypeAction
    {
        Null,
        EnableSystemWide,
        EnablePocketSudoku,
        LeaveDisabled,
    }
}
