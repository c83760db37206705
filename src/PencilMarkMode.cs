/*
 * Lists the pencil mark modes; Manual is declared first, so it has value zero and is the default.
 */
using System.Xml.Serialization;

namespace PocketSudoku
{
    public enum PencilMarkMode
    {
        Manual,
        SemiAutomatic,
        Automatic,
    }
}
