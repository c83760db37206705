/*
 * Holds a sector's width and height as bytes, and prints them as width "x" height, such as 3x2.
 */
namespace PocketSudoku
{
    public struct SectorDimensions
    {
        public byte Width, Height;

        public SectorDimensions(byte w, byte h)
        {
            Width = w;
            Height = h;
        }

        public override string ToString()
        {
            return Width.ToString() + "x" + Height.ToString();
        }

    }
}
