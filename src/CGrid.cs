using System;
using System.IO;
using System.Media;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace PocketSudoku
{
    public class CGrid
    {
        #region "Variables"

        // Total cell count in a grid.
        private const byte TotalCount = 81;

        // Cell numbers to remove from full quare based on difficulty level.
        private const byte VeryEasyRemoveCount = 40;
        private const byte EasyRemoveCount = 45;
        private const byte MediumRemoveCount = 50;
        private const byte HardRemoveCount = 60;
        private const byte VeryHardRemoveCount = 81;

        // Possibility/flag values.
        private const byte One = 1;
        private const byte Two = 2;
        private const byte Three = 4;
        private const byte Four = 8;
        private const byte Five = 16;
        private const byte Six = 32;
        private const byte Seven = 64;
        private const byte Eight = 128;
        private const int Nine = 256;

        // Tells what cells are original and which were added to complete a grid.
        private byte[,] IsOriginal;

        // Row and column with Grid[0,0] in left-up corner.
        // -1 means that cell is empty. Otherwise value is in the range [0..8].
        private sbyte[,] Grid;

        //Solution for a grid.
        private sbyte[,] SolvedGrid;

        //Next step to the solution in hint mode
        public Hint Step = null;

        //Type of grid.
        private Difficulty _Difficulty;

        //Value where a guessing parameter is saved.
        private int m_TryCount;

        // Convert ID of possible solution (0..8, means values from 1..9) to flags
        // (0 to 256, as values are in one of the bits b0 to b8).
        // id: Id to convert.
        // Returns: Flag that contains converted id.
        private int IdToFlag(byte id)
        {
            return 1 << id;
        }

        // Convert flags saved as bits (0 to 256 value positions 0 to 8 on bits
        // b0 to b8) to their ids (these are 0..8 values).
        // (flags are calculated by function IdToFlag(id)).
        // flag: Flag to convert.
        // Returns: Converted id.
        private byte FlagToId(int flag)
        {
            switch (flag)
            {
                case One:
                    return 1;
                case Two:
                    return 2;
                case Three:
                    return 3;
                case Four:
                    return 4;
                case Five:
                    return 5;
                case Six:
                    return 6;
                case Seven:
                    return 7;
                case Eight:
                    return 8;
                case Nine:
                    return 9;
                default:
                    return 0;
            }
        }

        //---------------------------------------------------------------------

        public Difficulty Difficulty
        {
            get
            {
                return _Difficulty;
            }
            set
            {
                _Difficulty = value;
            }
        }

        //---------------------------------------------------------------------
        public CGrid Clone()
        {
            return new CGrid(Grid, IsOriginal, PencilMarks, this.Difficulty);
        }

        //---------------------------------------------------------------------
        public bool[,,] PencilMarks = new bool[9, 9, 9];

        private Random rnd = new Random();

        private List<string> Combo3s = new List<string>();

        private List<string> Combo4s = new List<string>();

        private List<string> Combo5s = new List<string>();

        private List<string> Combo6s = new List<string>();

        protected CGrid(sbyte[,] grid, byte[,] isOriginal, bool[,,] pencilMarks, Difficulty diff)
        {
            Clear();
            this.Difficulty = diff;
            for (int sx = 0; sx < 9; ++sx)
            {
                for (int sy = 0; sy < 9; ++sy)
                {
                    Grid[sx, sy] = grid[sx, sy];
                    IsOriginal[sx, sy] = isOriginal[sx, sy];
                    for (int n = 0; n < 9; ++n)
                        PencilMarks[sx, sy, n] = pencilMarks[sx, sy, n];
                }
            }
        }

        public CGrid()
        {
            Clear();
        }

        //---------------------------------------------------------------------

        //Saves the grid with its type to a file FileName (in pproprietary binary format)
        public bool SaveToFile(string FileName)
        {
            using (FileStream fs = new FileStream(FileName, FileMode.Create))
            {
                BinaryWriter binWriter = new BinaryWriter(fs);

                // Write the grid into file.
                for (int sx = 0; sx < 9; sx++)
                {
                    for (int sy = 0; sy < 9; sy++)
                    {
                        binWriter.Write(Grid[sx, sy]);
                        binWriter.Write(IsOriginal[sx, sy]);
                    }
                }
                binWriter.Write((byte)Difficulty);
                // Store grids always as saved.
                binWriter.Write(true);

                // Close file.
                binWriter.Close();
                fs.Close();
            }
            return true;
        }


        //Loads the grid and its type to a file FileName (in pproprietary binary format)
        public bool LoadFromFile(string FileName, out Difficulty diff)
        {
            PencilMarks = new bool[9, 9, 9];
            // Open file.
            using (FileStream fs = new FileStream(FileName, FileMode.Open))
            {
                BinaryReader binReader = new BinaryReader(fs);

                // Read the grid from file.
                for (int sx = 0; sx < 9; sx++)
                {
                    for (int sy = 0; sy < 9; sy++)
                    {
                        Grid[sx, sy] = binReader.ReadSByte();
                        IsOriginal[sx, sy] = binReader.ReadByte();
                    }
                }
                diff = (Difficulty)binReader.ReadByte();
                Difficulty = diff;

                // Close file.
                binReader.Close();
                fs.Close();
            }
            return true;
        }

        //Save the grid to a text file, one row per line.
        public bool SaveToTextFile(string FileName)
        {
            // Open the file.
            using (StreamWriter sr = new StreamWriter(FileName))
            {
                // Save the grid row per row.
                for (int sy = 0; sy < 9; sy++)
                {
                    string Line = "";
                    // Row to save as string.
                    for (int sx = 0; sx < 9; sx++) // Cell to save in a string.
                    {
                        // Add character for Grid[sx, sy] to Line.
                        char ch = Grid[sx, sy] == -1 ? '.' : (Grid[sx, sy] + 1).ToString()[0];
                        Line += ch;
                    }
                    // Write the row to the file.
                    sr.WriteLine(Line);
                }
                // Close the file.
                sr.Close();
                return true;
            }
        }

        //Load the grid from a text file, one row per line.
        public bool LoadFromTextFile(string FileName)
        {
            PencilMarks = new bool[9, 9, 9];
            // Open the file.
            using (StreamReader sr = new StreamReader(FileName))
            {
                // Read the content.
                for (int sy = 0; sy < 9; sy++) // Row to save as string.
                {
                    string Line = sr.ReadLine();
                    for (int sx = 0; sx < 9; sx++) // Cell to save in a string.
                    {
                        sbyte nm = (Line[sx] >= '1' && Line[sx] <= '9') ? (sbyte)(Line[sx] - '1') : (sbyte)-1;
                        Grid[sx, sy] = nm;
                        IsOriginal[sx, sy] = (byte)((nm == -1) ? 0 : 1);
                    }
                }

                // Close the file.
                sr.Close();
                return true;
            }
        }

        //---------------------------------------------------------------------
        //Reads the value of cell (column,row)
        //returns 0 for empty cells and value of 1-9 otherwise.
        public byte Get(byte x, byte y)
        {
            return (byte)(Grid[x, y] + 1);
        }

        //Sets the value of the cell (column,row) to "val"
        //If val="0" then the cell must be empty!
        public void Set(byte x, byte y, byte val)
        {
            Grid[x, y] = (sbyte)(val - 1);
        }

        //Checks whether a cell is original
        public bool Original(byte x, byte y)
        {
            return (IsOriginal[x, y] == 1);
        }

        //---------------------------------------------------------------------
        //Clears the board: all cells get no value and marked as non original
        public void Clear()
        {
            // Set all cells as empty and non-original.
            Grid = new sbyte[9, 9];
            SolvedGrid = new sbyte[9, 9];
            IsOriginal = new byte[9, 9];
            PencilMarks = new bool[9, 9, 9];
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    IsOriginal[sx, sy] = 0;
                    Grid[sx, sy] = -1;
                    SolvedGrid[sx, sy] = -1;
                }
            }
        }

        //Marks a known cell as original
        //Essentially used after a grid is completed to MEMORIZE what was already there
        private void SetOriginal(byte x, byte y)
        {
            IsOriginal[x, y] = (Grid[x, y] == -1) ? (byte)0 : (byte)1;
        }

        //Memorizes the current are filled cells
        public void SetCurrentOriginal()
        {
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    SetOriginal(sx, sy);
                }
            }
        }

        //Marks all cells as non original
        public void ClearOriginal()
        {
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    IsOriginal[sx, sy] = 0;
                }
            }
        }


        // Restore the grid to its original starting point.
        public void RestoreToOriginal()
        {
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    if (IsOriginal[sx, sy] == 0)
                        Grid[sx, sy] = -1;
                }
            }
            PencilMarks = new bool[9, 9, 9];
        }


        //Checks whether two arrays of values share a value at the same position.
        private bool CheckForRemove(int[] Value1, int[] Value2)
        {
            for (int i = 0; i < 9; i++)
                if (Value1[i] == Value2[i])
                    return true;
            return false;
        }

        //Picks a random value and removes values conflicting with it
        private bool PickAndRemoveValue(out int[] OutValue, ref ArrayList Values)
        {
            OutValue = new int[9];
            if (Values.Count == 0)
                return false;
            OutValue = (int[])Values[rnd.Next(Values.Count)];
            for (int i = Values.Count - 1; i >= 0; i--)
                if (CheckForRemove((int[])Values[i], OutValue))
                    Values.RemoveAt(i);
            return true;
        }

        //Sets up the possible values depending on semirandom input
        private ArrayList SetupAvail(out int[] OutValue, int Value1, int Value2, int Value3, int Value4, int Value5, int Value6)
        {
            byte[,] m = { { 0, 1, 2 }, { 0, 2, 1 }, { 1, 2, 0 }, { 1, 0, 2 }, { 2, 0, 1 }, { 2, 1, 0 } };
            int[] Vals = new int[9];
            ArrayList Values = new ArrayList();
            OutValue = new int[9];
            OutValue[0] = m[Value1, 0] + 3 * m[Value4, 0];
            OutValue[3] = m[Value2, 0] + 3 * m[Value4, 1];
            OutValue[6] = m[Value3, 0] + 3 * m[Value4, 2];
            OutValue[1] = m[Value1, 1] + 3 * m[Value5, 0];
            OutValue[4] = m[Value2, 1] + 3 * m[Value5, 1];
            OutValue[7] = m[Value3, 1] + 3 * m[Value5, 2];
            OutValue[2] = m[Value1, 2] + 3 * m[Value6, 0];
            OutValue[5] = m[Value2, 2] + 3 * m[Value6, 1];
            OutValue[8] = m[Value3, 2] + 3 * m[Value6, 2];
            for (byte cm1 = 0; cm1 < 6; cm1++)
                for (byte cm2 = 0; cm2 < 6; cm2++)
                    for (byte cm3 = 0; cm3 < 6; cm3++)
                        for (byte cm4 = 0; cm4 < 6; cm4++)
                        {
                            Vals[0] = m[cm1, 0] + 3 * m[cm4, 0];
                            Vals[3] = m[cm2, 0] + 3 * m[cm4, 1];
                            Vals[6] = m[cm3, 0] + 3 * m[cm4, 2];
                            for (byte cm5 = 0; cm5 < 6; cm5++)
                            {
                                Vals[1] = m[cm1, 1] + 3 * m[cm5, 0];
                                Vals[4] = m[cm2, 1] + 3 * m[cm5, 1];
                                Vals[7] = m[cm3, 1] + 3 * m[cm5, 2];
                                for (byte cm6 = 0; cm6 < 6; cm6++)
                                {
                                    Vals[2] = m[cm1, 2] + 3 * m[cm6, 0];
                                    Vals[5] = m[cm2, 2] + 3 * m[cm6, 1];
                                    Vals[8] = m[cm3, 2] + 3 * m[cm6, 2];
                                    if (!CheckForRemove(Vals, OutValue))
                                        Values.Add(Vals.Clone());
                                }
                            }
                        }
            return Values;
        }

        //Finds all cells which has a value.
        private ArrayList FindUsedCells()
        {
            ArrayList UsedCells = new ArrayList();
            for (int sx = 0; sx < 9; sx++)
                for (int sy = 0; sy < 9; sy++)
                    if (Grid[sx, sy] != -1)
                        UsedCells.Add(sx.ToString() + sy.ToString());
            return UsedCells;
        }

        //Finds all cells which hasn't a value
        private ArrayList FindFreeCells()
        {
            ArrayList FreeCells = new ArrayList();
            for (int sx = 0; sx < 9; sx++)
                for (int sy = 0; sy < 9; sy++)
                    if (Grid[sx, sy] == -1)
                        FreeCells.Add(sx.ToString() + sy.ToString());
            return FreeCells;
        }

        // Count cells without a number.
        private int CountFreeCells()
        {
            int nmbr = 0;
            for (int sy = 0; sy < 9; sy++)
            {
                for (int sx = 0; sx < 9; sx++)
                {
                    if (Grid[sx, sy] == -1)
                        nmbr++;
                }
            }
            return nmbr;
        }

        // Count cells with values in a sector.
        private int CountUsedCellsInSector(int XPos, int YPos)
        {
            int nmbr = 0;
            for (int sx = XPos / 3 * 3; sx < XPos / 3 * 3 + 3; sx++)
            {
                for (int sy = YPos / 3 * 3; sy < YPos / 3 * 3 + 3; sy++)
                {
                    if (SolvedGrid[sx, sy] != -1)
                        nmbr++;
                }
            }
            return nmbr;
        }

        //Checks whether a value can be placed in the specified cell.
        //[ARG]:
        //XPos/YPos, NewValue contain x & y coordinates as well as the new value to be checked.
        //Returns false if there is a conflicting value in row, col or block.
        public bool TryValueInCell(int XPos, int YPos, byte NewValue)
        {
            // Does not overwrite.
            if (Grid[XPos, YPos] != -1)
            {
                return false;
            }

            // Check row.
            for (int ax = 0; ax < 9; ax++)
            {
                if (Grid[ax, YPos] == NewValue)
                    return false;
            }

            // Check column.
            for (int ay = 0; ay < 9; ay++)
            {
                if (Grid[XPos, ay] == NewValue)
                    return false;
            }

            // 3x3 block
            for (int bx = (XPos / 3) * 3; bx <= (XPos / 3) * 3 + 2; bx++)
            {
                for (int by = (YPos / 3) * 3; by <= (YPos / 3) * 3 + 2; by++)
                {
                    if (Grid[bx, by] == NewValue)
                        return false;
                }
            }

            // All seems to be ok.
            return true;
        }


        //Removes a solution from a passed solution matrix Poss. If the cells are successfully removed,
        //true is returned.
        //[ARGS]:
        //Poss, column, row and Id of the value to remove (Id is 0 for 1, 1 for 2... 8 for 9)
        private bool RemovePossibles(ref int[][] Poss, int x, int y, byte Value)
        {
            bool res = false;
            int flag = IdToFlag(Value);
            for (int i = 0; i < 9; i++)
            {
                if (i != x)
                    if ((Poss[i][y] & flag) == flag)
                    {
                        Poss[i][y] &= ~flag;
                        res = true;
                    }
            }
            for (int i = 0; i < 9; i++)
            {
                if (i != y)
                    if ((Poss[x][i] & flag) == flag)
                    {
                        Poss[x][i] &= ~flag;
                        res = true;
                    }
            }
            for (int ii = (x / 3) * 3; ii < (x / 3) * 3 + 3; ii++)
                for (int jj = (y / 3) * 3; jj < (y / 3) * 3 + 3; jj++)
                    if ((jj != y) && (ii != x))
                        if ((Poss[ii][jj] & flag) == flag)
                        {
                            res = true;
                            Poss[ii][jj] &= ~flag;
                        }
            return res;
        }

        //Removes all possibilities but one value from a cell. If a possibility
        //is listed in Poss array passed by a reference, it gets removed for the specified coordinates.
        //Returns the result of the operation as boolean value.
        private bool RemovePossiblesFromCell(ref int[][] Poss, int x, int y, int Value)
        {
            bool Result = false;
            for (byte n = 0; n < 9; n++)
            {
                int nflag = IdToFlag(n);
                if ((n != Value) && ((Poss[x][y] & nflag) == nflag))
                {
                    Poss[x][y] &= ~nflag;
                    Result = true;
                }
            }
            return Result;
        }

        //Goes through the Possibles array.
        //At the first level, it determines whether a value only appears one time
        //in one of the possibles domains, and then removes the other values from the cell of that domain.
        //OnlyOne=true means function exits, OnlyOne=false means removal continues.
        //Possibles - reference to the Possibles cube.
        private bool OnlyOnce(ref int[][] Poss, bool OnlyOne)
        {
            bool res = false;
            int Col = -1;
            int Row = -1;
            for (int numbr = 0; numbr < 9; numbr++)
            {
                int flag = IdToFlag((byte)numbr);
                // Row cycle.
                for (int sy = 0; sy < 9; sy++)
                {
                    byte cnt = 0;
                    for (int sx = 0; sx < 9; sx++)
                    {
                        if ((Poss[sx][sy] & flag) == flag)
                        {
                            cnt++;
                            Col = sx;
                        }
                    }
                    if ((cnt == 1) && RemovePossiblesFromCell(ref Poss, Col, sy, numbr))
                    {
                        res = true;
                        if (OnlyOne)
                        {
                            Step = new CellHint(Col, sy, numbr, SolvingTechnique.SingleInRow);
                            return true;
                        }

                    }
                }
                // Column cycle.
                for (int sx = 0; sx < 9; sx++)
                {
                    byte cnt = 0;
                    for (int sy = 0; sy < 9; sy++)
                    {
                        if ((Poss[sx][sy] & flag) == flag)
                        {
                            cnt++;
                            Row = sy;
                        }
                    }
                    if ((cnt == 1) && RemovePossiblesFromCell(ref Poss, sx, Row, numbr))
                    {
                        res = true;
                        if (OnlyOne)
                        {
                            Step = new CellHint(sx, Row, numbr, SolvingTechnique.SingleInColumn);
                            return true;
                        }
                    }
                }
                // Sector cycle.
                for (byte sec = 0; sec < 9; sec++)
                {
                    byte cnt = 0;
                    int gx = CalcSectorX(sec);
                    int gy = CalcSectorY(sec);
                    for (int sy = gy; sy < gy + 3; sy++)
                    {
                        for (int sx = gx; sx < gx + 3; sx++)
                        {
                            if ((Poss[sx][sy] & flag) == flag)
                            {
                                cnt++;
                                Col = sx;
                                Row = sy;
                            }
                        }
                    }
                    if ((cnt == 1) && RemovePossiblesFromCell(ref Poss, Col, Row, numbr))
                    {
                        res = true;
                        if (OnlyOne)
                        {
                            Step = new CellHint(Col, Row, numbr, SolvingTechnique.SingleInSector);
                            return true;
                        }
                    }
                }
            }
            return res;
        }

        // Get the X position of the upper left hand corner of a sector.
        // Sector is  0..8, but cells are numbered as
        // 0, 3 or 6 times their column or row number.
        private int CalcSectorX(int Sector)
        {
            return (Sector % 3) * 3;
        }

        // Get the Y position of the upper left hand corner of a sector.
        private int CalcSectorY(int Sector)
        {
            return (Sector / 3) * 3;
        }

        //Finds a number n in a horizontal or vertical line of a sector.
        //Number n can be in the whole line of only in one column or one row of a sector.
        //That case it can be removed from all other cells of a row or column
        //XCount and YCount tell in how many columns and rows the possible number is found (can be 0 to 3).
        //CoordX, CoordY tell the coordinates of the last cell where the number was found.
        //Such jobs are made with sector (grid 3x3) number "Sector"
        private void FindPossiblesInSector(int[][] Poss, int n, int Sector, out int XCount, out int YCount, ref int CoordX, ref int CoordY)
        {
            // Initialize returns.
            int stx, sty;
            int[] XValues, YValues;
            stx = (Sector % 3) * 3;
            sty = (Sector / 3) * 3;
            XValues = new int[3];
            YValues = new int[3];
            int flag = IdToFlag((byte)n);
            for (int sy = 0; sy < 3; sy++)
                for (int sx = 0; sx < 3; sx++)
                    if ((Poss[stx + sx][sty + sy] & flag) == flag)
                    {
                        XValues[sx] = 1;
                        YValues[sy] = 1;
                        CoordX = sx;
                        CoordY = sy;
                    }
            CoordX += stx;
            CoordY += sty;
            XCount = XValues[0] + XValues[1] + XValues[2];
            YCount = YValues[0] + YValues[1] + YValues[2];
        }

        //Removes all numbers listed in Value from row y,
        //except from the cells in the columns listed in Columns
        private bool RemovePossiblesFromRow(ref int[][] Possibles, string Value, int y, int[] Columns)
        {
            bool Result = false;
            for (byte c = 0; c < 9; c++)
            {
                bool Proceed = true;
                for (int n = Columns.GetLowerBound(0); n <= Columns.GetUpperBound(0); n++)
                {
                    if (Columns[n] == c)
                    {
                        Proceed = false;
                        break;
                    }
                }
                if (Proceed)
                    for (int i = 0; i < Value.Length; i++)
                    {
                        int flag = IdToFlag((byte)(Value[i] - '0'));
                        if (((Possibles[c][y] & flag) == flag))
                        {
                            Possibles[c][y] &= ~flag;
                            Result = true;
                        }
                    }
            }
            return Result;
        }

        //Removes a single number from row y,
        //except from the cells in the columns listed in Columns
        private bool RemovePossiblesFromRow(ref int[][] Possibles, int Value, int y, int[] Columns)
        {
            bool Result = false;
            bool Proceed;
            int flag = IdToFlag((byte)Value);
            for (int c = 0; c < 9; c++)
            {
                Proceed = true;
                for (int n = Columns.GetLowerBound(0); n <= Columns.GetUpperBound(0); n++)
                {
                    if (Columns[n] == c)
                    {
                        Proceed = false;
                        break;
                    }
                }
                if (Proceed && ((Possibles[c][y] & flag) == flag))
                {
                    Possibles[c][y] &= ~flag;
                    Result = true;
                }
            }
            return Result;
        }

        //Same as RemovePossiblesFromRow, but from a column x
        private bool RemovePossiblesFromColumn(ref int[][] Possibles, string Value, int x, int[] Rows)
        {
            bool Result = false;
            for (byte r = 0; r < 9; r++)
            {
                bool Proceed = true;
                for (int n = Rows.GetLowerBound(0); n <= Rows.GetUpperBound(0); n++)
                    if (Rows[n] == r)
                    {
                        Proceed = false;
                        break;
                    }
                if (Proceed)
                    for (int i = 0; i < Value.Length; i++)
                    {
                        int flag = IdToFlag((byte)(Value[i] - '0'));
                        if ((Possibles[x][r] & flag) == flag)
                        {
                            Possibles[x][r] &= ~flag;
                            Result = true;
                        }
                    }
            }
            return Result;
        }

        //Same as RemovePossiblesFromRow, but from a column x
        private bool RemovePossiblesFromColumn(ref int[][] Possibles, int Value, int x, int[] Rows)
        {
            bool Result = false;
            bool Proceed;
            int flag = IdToFlag((byte)Value);
            for (int r = 0; r < 9; r++)
            {
                Proceed = true;
                for (int n = Rows.GetLowerBound(0); n <= Rows.GetUpperBound(0); n++)
                    if (Rows[n] == r)
                    {
                        Proceed = false;
                        break;
                    }
                if (Proceed && ((Possibles[x][r] & flag) == flag))
                {
                    Possibles[x][r] &= ~flag;
                    Result = true;
                }
            }
            return Result;
        }

        //Same as RemovePossiblesFromRow, but for sector "Sector"
        //This function works for multi appearances only. Cells is the array of cells that must be
        //excluded from removal
        private bool RemovePossiblesFromSector(ref int[][] Possibles, string Value, int Sector, int[] Cells)
        {
            bool Result = false;

            for (byte c = 0; c < 9; c++)
            {
                bool Proceed = true;
                for (int n = Cells.GetLowerBound(0); n <= Cells.GetUpperBound(0); n++)
                    if (Cells[n] == c)
                    {
                        Proceed = false;
                        break;
                    }
                if (Proceed)
                {
                    int sx = CalcSectorX(Sector) + c % 3;
                    int sy = CalcSectorY(Sector) + c / 3;
                    for (int i = 0; i < Value.Length; i++)
                    {
                        int flag = IdToFlag((byte)(Value[i] - '0'));
                        if ((Possibles[sx][sy] & flag) == flag)
                        {
                            Possibles[sx][sy] &= ~flag;
                            Result = true;
                        }
                    }
                }
            }
            return Result;
        }

        //Same as RemovePossiblesFromRow, but for sector "Sector"
        private bool RemovePossiblesFromSector(ref int[][] Possibles, int Value, int Sector, int Col, int Row)
        {
            bool Result = false, Proceed;
            int flag = IdToFlag((byte)Value);
            for (int i = 0; i < 9; i++)
            {
                int sx = CalcSectorX(Sector) + i % 3;
                int sy = CalcSectorY(Sector) + i / 3;
                Proceed = (!((sx == Col) | Col == -1) || !((sy == Row) | Row == -1));
                if (Proceed && (Possibles[sx][sy] & flag) == flag)
                {
                    Possibles[sx][sy] &= ~flag;
                    Result = true;
                }
            }
            return Result;
        }

        // Gives all possible numbers in a cell. Numbers 1 to 9.
        // X, Y: Coordinates of the cell to work on.
        private bool[] GetPencilMarks(byte x, byte y)
        {
            bool[] marks = new bool[9];
            if (Grid[x, y] != -1)	// There already is a number.
                return marks;		// No pencil marks.
            bool[] numbers = FoundNumbers(x, y); // Get all found numbers.
            for (byte n = 0; n < 9; n++)	// Each cell with valid number.
            {
                marks[n] = (!numbers[n + 1] && !PencilMarks[x, y, (int)n]);	// Not found and not excluded.
            }
            return marks;
        }

        //Goes through the sectors and determines whether a number can only appear in one line.
        //The line is then removed from rest of the grid.
        //OnlyOne determines whether function will exit after only one item is removed.
        //FindPossiblesInSector is used to determine coordinates.
        //RemovePossiblesFromColumn and RemovePossiblesFromRow is used to remove values.
        private bool FindSectorPossibilities(ref int[][] Poss, bool OnlyOne)
        {
            bool Result = false;
            int stx, sty;
            int xval, yval, CoordX, CoordY, Col, Row;
            int[] Cells;

            for (byte s = 0; s < 9; s++)
            {
                for (byte n = 0; n < 9; n++)
                {
                    CoordX = 0;
                    CoordY = 0;
                    FindPossiblesInSector(Poss, n, s, out xval, out yval, ref CoordX, ref CoordY);
                    if ((xval == 1) && (yval != 1))
                    {
                        Col = CoordX;
                        Row = CalcSectorY(s);
                        Cells = new int[3] { Row, Row + 1, Row + 2 };
                        if (RemovePossiblesFromColumn(ref Poss, n, Col, Cells))
                        {
                            if (OnlyOne)
                            {
                                Step = new ColHint(Col, n, SolvingTechnique.AllInSector);
                                return true;
                            }
                            else
                                Result = true;
                        }
                    }
                    if ((yval == 1) && (xval != 1))
                    {
                        stx = CalcSectorX(s);
                        Col = stx;
                        Row = CoordY;
                        Cells = new int[3] { Col, Col + 1, Col + 2 };
                        if (RemovePossiblesFromRow(ref Poss, n, Row, Cells))
                        {
                            if (OnlyOne)
                            {
                                Step = new RowHint(Row, n, SolvingTechnique.AllInSector);
                                return true;
                            }
                            else
                                Result = true;
                        }
                    }
                }
            }
            return Result;
        }

        //Same as FindPossiblesInSector, but works for different values: finds all y coordinates
        //that have same number "n" and column "xpos"
        private void FindPossiblesInColumn(int[][] Poss, int n, int xpos, out ArrayList CoordsY)
        {
            CoordsY = new ArrayList();
            int flag = IdToFlag((byte)n);
            for (int sy = 0; sy < 9; sy++)
            {
                if ((Poss[xpos][sy] & flag) == flag)
                {
                    CoordsY.Add(sy);
                }
            }
        }

        //Same as FindPossiblesInColumn, but works for rows: finds all x
        //coordinates that have same number "n" and row "ypos"
        private void FindPossiblesInRow(int[][] Poss, int n, int ypos, out ArrayList CoordsX)
        {
            CoordsX = new ArrayList();
            int flag = IdToFlag((byte)n);
            for (int sx = 0; sx < 9; sx++)
            {
                if ((Poss[sx][ypos] & flag) == flag)
                {
                    CoordsX.Add(sx);
                }
            }
        }

        //Number of cells that has a value in one row
        private int CountUsedCellsInRow(int y)
        {
            int n = 0;
            for (int sx = 0; sx < 9; sx++)
                if (SolvedGrid[sx, y] != -1)
                    n++;
            return n;
        }

        //Number of cells that has a value in one column
        private int CountUsedCellsInColumn(int x)
        {
            int n = 0;
            for (int sy = 0; sy < 9; sy++)
                if (SolvedGrid[x, sy] != -1)
                    n++;
            return n;
        }

        //Returns the possible values that appear in an array of strings passed in
        //[ARG]:
        //Possibles are all possible numbers for one cell. Example: for a cell that can contain 1, 3 or 8
        //the string is "138"
        //The function returns every value that can be found in at least one of these cells
        private string GetUniquePossibles(string[] Possibles)
        {
            string res;
            bool[] outchar = new bool[9];
            foreach (string possible in Possibles)
            {
                for (int j = 0; j < possible.Length; j++)
                    outchar[possible[j] - '0'] = true;
            }

            StringBuilder sb = new StringBuilder("012345678");
            for (int n = 8; n >= 0; n--)
            {
                if (!outchar[n])
                    sb.Remove(n, 1);
            }
            res = sb.ToString();
            return res;
        }

        //Converts cell's possibility flag to string of possible numbers (character per number).
        private string CellPossibilitiesToChar(int CellPoss)
        {
            char[] chr = new char[9];
            int m = 0;
            for (byte n = 0; n < 9; n++)
            {
                int flag = IdToFlag(n);
                if ((CellPoss & flag) == flag)
                    chr[m++] = (char)('0' + n);
            }
            return new string(chr, 0, m);
        }

        //Finds values than can appear in a group of Size number of values and only in Size number of cells
        //If such a group is found, deploys removal of these values from the other cells of the row
        //[ARGS]:
        //Poss is the array to use in removal: position of the cell is an index in this array.
        //Size is the number of values (columns actually) to check
        //Combos are the combinations of columns to check: "013", "015", 027"... up to "678"
        private bool DoRowCombos(ref int[][] Poss, int Row, int Size, List<string> Combos, bool OnlyOne)
        {
            bool Result = false;
            int[] a = new int[Size];
            string[] Possibles = new string[Size];

            for (int n = 0; n < Combos.Count; n++)
            {
                bool Skip = false;
                for (int m = 0; m < Size; m++)
                {
                    a[m] = Combos[n][m] - '0';
                    if (SolvedGrid[a[m], Row] != -1)
                    {
                        Skip = true;
                        break;
                    }
                    else
                    {
                        Possibles[m] = CellPossibilitiesToChar(Poss[a[m]][Row]);
                    }
                }
                if (Skip) continue;
                string val = GetUniquePossibles(Possibles);
                if ((val.Length == Size) && RemovePossiblesFromRow(ref Poss, val, Row, a))
                {
                    Result = true;
                    if (OnlyOne)
                    {
                        List<int> Remains = new List<int>();
                        for (int q = 0; q < 9; q++)
                        {
                            if (val.IndexOf((char)(q + '0')) == -1)
                            {
                                bool Use = false;
                                for (int w = 0; w < 9; w++)
                                {
                                    if (SolvedGrid[w, Row] == q)
                                    {
                                        Use = true;
                                        break;
                                    }
                                }
                                if (!Use)
                                    Remains.Add(q);
                            }
                        }
                        Step = new RowHint(Row, Remains, SolvingTechnique.Hidden);
                        return true;
                    }

                }
            }
            return Result;
        }

        //Same as DoRowCombos, but uses a column
        private bool DoColumnCombos(ref int[][] Poss, int Column, int Size, List<string> Combos, bool OnlyOne)
        {
            bool Result = false;
            int[] a = new int[Size];
            string[] Possibles = new string[Size];

            for (int n = 0; n < Combos.Count; n++)
            {
                bool Skip = false;
                for (int m = 0; m < Size; m++)
                {
                    a[m] = Combos[n][m] - '0';
                    if (SolvedGrid[Column, a[m]] != -1)
                    {
                        Skip = true;
                        break;
                    }
                    else
                    {
                        Possibles[m] = CellPossibilitiesToChar(Poss[Column][a[m]]);
                    }
                }

                if (Skip) continue;
                string val = GetUniquePossibles(Possibles);
                if ((val.Length == Size) && RemovePossiblesFromColumn(ref Poss, val, Column, a))
                {
                    Result = true;
                    if (OnlyOne)
                    {
                        List<int> Remains = new List<int>();
                        for (int q = 0; q < 9; q++)
                        {
                            if (val.IndexOf((char)(q + '0')) == -1)
                            {
                                bool Use = false;
                                for (int w = 0; w < 9; w++)
                                {
                                    if (SolvedGrid[Column, w] == q)
                                    {
                                        Use = true;
                                        break;
                                    }
                                }
                                if (!Use)
                                    Remains.Add(q);
                            }
                        }
                        Step = new ColHint(Column, Remains, SolvingTechnique.Hidden);
                        return true;
                    }
                }
            }
            return Result;
        }

        //Same as DoRowCombos, but uses a sector
        private bool DoSectorCombos(ref int[][] Poss, int gx, int gy, int Sector, int Size, List<string> Combos, bool OnlyOne)
        {
            bool Result = false;
            int[] a = new int[Size];
            string[] Possibles = new string[Size];

            for (int n = 0; n < Combos.Count; n++)
            {
                bool Skip = false;
                //the cells could also be located in the columns 3~5 or 6~8,
                //so calculate j and k and then only write j and k if they are to be used in
                //further functions
                for (int m = 0; m < (int)Size; m++)
                {
                    int pos = Combos[n][m] - '0';
                    a[m] = pos;
                    int j = gx + (pos % 3);
                    int k = gy + (pos / 3);
                    if (SolvedGrid[j, k] != -1)
                    {
                        Skip = true;
                        break;
                    }
                    else
                    {
                        Possibles[m] = CellPossibilitiesToChar(Poss[j][k]);
                    }
                }

                if (Skip) continue;
                string val = GetUniquePossibles(Possibles);

                if ((val.Length == Size) && RemovePossiblesFromSector(ref Poss, val, Sector, a))
                {
                    Result = true;
                    if (OnlyOne)
                    {
                        List<int> Remains = new List<int>();
                        for (int q = 0; q < 9; q++)
                        {
                            if (val.IndexOf((char)(q + '0')) == -1)
                            {
                                bool Use = false;
                                int stx = CalcSectorX(Sector);
                                int sty = CalcSectorY(Sector);
                                for (int j = stx; j < stx + 3; j++)
                                {
                                    for (int k = sty; k < sty + 3; k++)
                                    {
                                        if (SolvedGrid[j, k] == q)
                                        {
                                            Use = true;
                                            break;
                                        }
                                    }
                                }
                                if (!Use)
                                    Remains.Add(q);
                            }
                        }
                        Step = new SectorHint(Sector, Remains, SolvingTechnique.Hidden);
                        return true;
                    }
                }
            }
            return Result;
        }

        //Another function to determine whether values in rows or columns can only appear in one sector.
        //For example, if value 4 in column f can only be found
        //in sector 2, this value can be removed from all other cells of that sector.
        private bool FindSectorPossibilities2(ref int[][] Poss, bool OnlyOne)
        {
            bool Result = false;
            for (int n = 0; n < 9; n++)
            {
                for (int col = 0; col < 9; col++)
                {
                    ArrayList CoordsY;
                    FindPossiblesInColumn(Poss, n, col, out CoordsY);
                    if (CoordsY.Count > 1 && CoordsY.Count <= 3)
                    {
                        // Does values appear in same sector?
                        bool Skip = true;
                        for (int i = 0; i < CoordsY.Count - 1; i++)
                            if ((int)CoordsY[i] / 3 != (int)CoordsY[i + 1] / 3)
                            {
                                Skip = false;
                                break;
                            }

                        // Remove values from other cells of the sector.
                        // Those that are in same row.
                        if (Skip)
                        {
                            int s = ((int)(CoordsY[0]) / 3) * 3 + col / 3;
                            if (RemovePossiblesFromSector(ref Poss, n, s, col, -1))
                            {
                                Result = true;
                                if (OnlyOne)
                                {
                                    Step = new SectorHint(s, n, SolvingTechnique.AllInColumn);
                                    return true;
                                }
                            }
                        }
                    }
                }
                for (int row = 0; row < 9; row++)
                {
                    ArrayList CoordsX;
                    FindPossiblesInRow(Poss, n, row, out CoordsX);
                    if (CoordsX.Count > 1 && CoordsX.Count <= 3)
                    {
                        // Does all appear in the same sector?
                        bool Skip = true;
                        for (int i = 0; i < CoordsX.Count - 1; i++)
                            if ((int)CoordsX[i] / 3 != (int)CoordsX[i + 1] / 3)
                            {
                                Skip = false;
                                break;
                            }

                        // Remove values from other cells of the sector.
                        // Those that are in same column.
                        if (Skip)
                        {
                            int s = (int)CoordsX[0] / 3 + (row / 3) * 3;
                            if (RemovePossiblesFromSector(ref Poss, n, s, -1, row))
                            {
                                Result = true;
                                if (OnlyOne)
                                {
                                    Step = new SectorHint(s, n, SolvingTechnique.AllInRow);
                                    return true;
                                }
                            }
                        }
                    }
                }
            }
            return Result;
        }

        //Calculates all combinations of possibles values in lines (3 to 6 possible values in line)
        //and adds these combinations to combination arrays
        private void CalcCombos()
        {
            // Calculate all "Three" combinations.
            for (int i = 0; i < 9; i++)
            {
                for (int j = i + 1; j < 9; j++)
                {
                    for (int k = j + 1; k < 9; k++)
                    {
                        string Three = i.ToString() + j.ToString() + k.ToString();
                        Combo3s.Add(Three);

                        // Calculate all "Four" combinations.
                        for (int l = k + 1; l < 9; l++)
                        {
                            string Four = Three + l.ToString();
                            Combo4s.Add(Four);
                            // Calculate all "Five" combinations.
                            for (int a = l + 1; a < 9; a++)
                            {
                                string Five = Four + a.ToString();
                                Combo5s.Add(Five);
                                // Calculate all "Six" combinations.
                                for (int b = a + 1; b < 9; b++)
                                {
                                    string Six = Five + b.ToString();
                                    Combo6s.Add(Six);
                                }
                            }
                        }
                    }
                }
            }
        }

        //Uses in-sector combinations to find values
        //Also uses function DoRowCombos, DoColumnCombos and DoSectorCombos
        //OnlyOne determines whether function should stop on the first found value,
        //or should discover all values that can be removed from possibles array
        private bool FindHiddenPatterns(ref int[][] Poss, bool OnlyOne)
        {
            bool Result = false;
            for (int Row = 0; Row < 9; Row++)
            {
                int NumberOfCellsInRow = CountUsedCellsInRow(Row);
                if ((NumberOfCellsInRow <= 1) && DoRowCombos(ref Poss, Row, 6, Combo6s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInRow <= 2) && DoRowCombos(ref Poss, Row, 5, Combo5s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInRow <= 3) && DoRowCombos(ref Poss, Row, 4, Combo4s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInRow <= 4) && DoRowCombos(ref Poss, Row, 3, Combo3s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;
            }
            for (int Col = 0; Col < 9; Col++)
            {
                int NumberOfCellsInCol = CountUsedCellsInColumn(Col);
                if ((NumberOfCellsInCol <= 1) && DoColumnCombos(ref Poss, Col, 6, Combo6s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInCol <= 2) && DoColumnCombos(ref Poss, Col, 5, Combo5s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInCol <= 3) && DoColumnCombos(ref Poss, Col, 4, Combo4s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInCol <= 4) && DoColumnCombos(ref Poss, Col, 3, Combo3s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;
            }
            for (int Sector = 0; Sector < 9; Sector++)
            {
                // Get the X-Y coordinates for the upper left corner of the sector.
                int CoordXSector = CalcSectorX(Sector);
                int CoordYSector = CalcSectorY(Sector);

                int NumberOfCellsInSector = CountUsedCellsInSector(CoordXSector, CoordYSector);
                if ((NumberOfCellsInSector <= 1) && DoSectorCombos(ref Poss, CoordXSector, CoordYSector, Sector, 6, Combo6s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInSector <= 2) && DoSectorCombos(ref Poss, CoordXSector, CoordYSector, Sector, 5, Combo5s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInSector <= 3) && DoSectorCombos(ref Poss, CoordXSector, CoordYSector, Sector, 4, Combo4s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;

                if ((NumberOfCellsInSector <= 4) && DoSectorCombos(ref Poss, CoordXSector, CoordYSector, Sector, 3, Combo3s, OnlyOne))
                {
                    Result = true;
                }
                if (Result && OnlyOne) return true;
            }
            return Result;
        }

        //Uses "x-wing" combination to find values.
        //OnlyOne determines whether to stop on first value found, or to return all values that can be removed
        private bool FindXWingPatterns(ref int[][] Poss, bool OnlyOne)
        {
            bool Result = false;
            for (int n = 0; n < 9; n++)
            {
                // Search for possible rows.
                for (int c1 = 0; c1 < 9; c1++)
                {
                    for (int c2 = 0; c2 < 9; c2++)
                    {
                        if (c2 != c1)
                        {
                            // New search.
                            ArrayList Cols = new ArrayList();
                            ArrayList Rows = new ArrayList();
                            ArrayList Coords;

                            FindPossiblesInColumn(Poss, n, c1, out Coords);
                            if (Coords.Count == 2)
                            {
                                Cols.Add(c1); // Add the rows.
                                for (int i = 0; i < Coords.Count; i++)
                                    if (Rows.IndexOf(Coords[i]) == -1)
                                        Rows.Add(Coords[i]);
                            }

                            // New search.
                            Coords.Clear();
                            FindPossiblesInColumn(Poss, n, c2, out Coords);
                            if (Coords.Count == 2)
                            {
                                Cols.Add(c2); // Add the row.
                                for (int i = 0; i < Coords.Count; i++)
                                    if (Rows.IndexOf(Coords[i]) == -1)
                                        Rows.Add(Coords[i]);
                            }

                            // Remove the possible numbers from other cells.
                            Coords.Clear();
                            if ((Cols.Count == 2) && (Rows.Count == 2))
                            {
                                int[] Exclude = new int[2] { (int)Cols[0], (int)Cols[1] };
                                if (RemovePossiblesFromRow(ref Poss, n, (int)Rows[0], Exclude))
                                {
                                    // To hint mode or not to break.
                                    Result = true;
                                    if (OnlyOne)
                                    {
                                        Step = new XWingHint((int)Rows[0], (int)Rows[1], (int)Cols[0], (int)Cols[1], n);
                                        return true;
                                    }
                                }
                                if (RemovePossiblesFromRow(ref Poss, n, (int)Rows[1], Exclude))
                                {
                                    // To hint mode or not to break.
                                    Result = true;
                                    if (OnlyOne)
                                    {
                                        Step = new XWingHint((int)Rows[0], (int)Rows[1], (int)Cols[0], (int)Cols[1], n);
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }

                // Search for possible columns.
                for (int r1 = 0; r1 < 9; r1++)
                {
                    for (int r2 = 0; r2 < 9; r2++)
                    {
                        if (r2 != r1)
                        {
                            // New search.
                            ArrayList Cols = new ArrayList();
                            ArrayList Rows = new ArrayList();
                            ArrayList Coords;

                            FindPossiblesInRow(Poss, n, r1, out Coords);
                            if (Coords.Count == 2)
                            {
                                Rows.Add(r1); // Add the rows.
                                for (int i = 0; i < Coords.Count; i++)
                                    if (Cols.IndexOf(Coords[i]) == -1)
                                        Cols.Add(Coords[i]);
                            }

                            // New search.
                            Coords.Clear();
                            FindPossiblesInRow(Poss, n, r2, out Coords);
                            if (Coords.Count == 2)
                            {
                                Rows.Add(r2); // Add the row.
                                for (int i = 0; i < Coords.Count; i++)
                                    if (Cols.IndexOf(Coords[i]) == -1)
                                        Cols.Add(Coords[i]);
                            }

                            // Remove the possible numbers from other cells.
                            Coords.Clear();
                            if ((Cols.Count == 2) && (Rows.Count == 2))
                            {
                                int[] Exclude = new int[2] { (int)Rows[0], (int)Rows[1] };
                                if (RemovePossiblesFromColumn(ref Poss, n, (int)Cols[0], Exclude))
                                {
                                    // To hint mode or not to break.
                                    Result = true;
                                    if (OnlyOne)
                                    {
                                        Step = new XWingHint((int)Rows[0], (int)Rows[1], (int)Cols[0], (int)Cols[1], n);
                                        return true;
                                    }
                                }
                                if (RemovePossiblesFromColumn(ref Poss, n, (int)Cols[1], Exclude))
                                {
                                    // To hint mode or not to break.
                                    Result = true;
                                    if (OnlyOne)
                                    {
                                        Step = new XWingHint((int)Rows[0], (int)Rows[1], (int)Cols[0], (int)Cols[1], n);
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return Result;
        }

        //Uses the "naked combination" value finding: when cells of a domain have same possibles
        //values, and these values are ONLY in these cells, these values get removed from other cells
        private bool FindNakedPatterns(ref int[][] Poss, bool OnlyOne)
        {
            bool Result = false;
            List<string> PosList = new List<string>();
            List<int> NrList = new List<int>();

            //FOR ROWS
            for (int Row = 0; Row < 9; Row++)
            {
                PosList.Clear();
                NrList.Clear();
                for (int Col = 0; Col < 9; Col++)
                {
                    string s = CellPossibilitiesToChar(Poss[Col][Row]);
                    if (s.Length > 1)
                    {
                        int k = PosList.IndexOf(s);
                        if (k == -1)
                        {
                            PosList.Add(s);
                            NrList.Add(1);
                        }
                        else NrList[k]++;
                    }
                }
                for (int l = 0; l < PosList.Count; l++)
                {
                    if (PosList[l].Length == NrList[l])
                    {
                        for (int Col = 0; Col < 9; Col++)
                        {
                            string s = CellPossibilitiesToChar(Poss[Col][Row]);
                            if (s != PosList[l])
                            {
                                List<int> Remains = new List<int>();
                                bool ValueRemoved = false;
                                for (int m = 0; m < PosList[l].Length; m++)
                                {
                                    int numb = (PosList[l][m] - '0');
                                    Remains.Add(numb);
                                    int flag = IdToFlag((byte)numb);
                                    if ((Poss[Col][Row] & flag) == flag)
                                    {
                                        Poss[Col][Row] &= ~flag;
                                        ValueRemoved = Result = true;
                                    }
                                }

                                if (ValueRemoved && OnlyOne)
                                {
                                    Step = new RowHint(Row, Remains, SolvingTechnique.Naked);
                                    return true;
                                }
                            }
                        }
                    }
                }
            }
            //FOR COLUMNS
            for (int Col = 0; Col < 9; Col++)
            {
                PosList.Clear();
                NrList.Clear();
                for (int Row = 0; Row < 9; Row++)
                {
                    string s = CellPossibilitiesToChar(Poss[Col][Row]);
                    if (s.Length > 1)
                    {
                        int k = PosList.IndexOf(s);
                        if (k == -1)
                        {
                            PosList.Add(s);
                            NrList.Add(1);
                        }
                        else NrList[k]++;
                    }
                }
                for (int l = 0; l < PosList.Count; l++)
                {
                    if (PosList[l].Length == NrList[l])
                    {
                        for (int Row = 0; Row < 9; Row++)
                        {
                            string s = CellPossibilitiesToChar(Poss[Col][Row]);
                            if (s != PosList[l])
                            {
                                List<int> Remains = new List<int>();
                                bool ValueRemoved = false;
                                for (int m = 0; m < PosList[l].Length; m++)
                                {
                                    int numb = (PosList[l][m] - '0');
                                    Remains.Add(numb);
                                    int flag = IdToFlag((byte)numb);
                                    if ((Poss[Col][Row] & flag) == flag)
                                    {
                                        Poss[Col][Row] &= ~flag;
                                        ValueRemoved = Result = true;
                                    }
                                }

                                if (ValueRemoved && OnlyOne)
                                {
                                    Step = new ColHint(Col, Remains, SolvingTechnique.Naked);
                                    return true;
                                }
                            }
                        }
                    }
                }
            }
            //FOR SECTORS
            for (int Sector = 0; Sector < 9; Sector++)
            {
                PosList.Clear();
                NrList.Clear();
                int stx = CalcSectorX(Sector);
                int sty = CalcSectorY(Sector);
                for (int i = 0; i < 9; i++)
                {
                    int sx = stx + i % 3;
                    int sy = sty + i / 3;
                    string s = CellPossibilitiesToChar(Poss[sx][sy]);
                    if (s.Length > 1)
                    {
                        int k = PosList.IndexOf(s);
                        if (k == -1)
                        {
                            PosList.Add(s);
                            NrList.Add(1);
                        }
                        else NrList[k]++;
                    }
                }
                for (int l = 0; l < PosList.Count; l++)
                {
                    if (PosList[l].Length == NrList[l])
                    {
                        for (int i = 0; i < 9; i++)
                        {
                            int sx = stx + i % 3;
                            int sy = sty + i / 3;
                            string s = CellPossibilitiesToChar(Poss[sx][sy]);
                            if (s != PosList[l])
                            {
                                List<int> Remains = new List<int>();
                                bool ValueRemoved = false;
                                for (int m = 0; m < PosList[l].Length; m++)
                                {
                                    int numb = (PosList[l][m] - '0');
                                    Remains.Add(numb);
                                    int flag = IdToFlag((byte)numb);
                                    if ((Poss[sx][sy] & flag) == flag)
                                    {
                                        Poss[sx][sy] &= ~flag;
                                        ValueRemoved = Result = true;
                                    }
                                }

                                if (ValueRemoved && OnlyOne)
                                {
                                    Step = new SectorHint(Sector, Remains, SolvingTechnique.Naked);
                                    return true;
                                }
                            }
                        }
                    }
                }
            }

            return Result;
        }

        /// <summary>
        /// Returns the coordinates of the next cell as a Hint structure
        /// </summary>
        /// <returns>Next step hint</returns>
        public Hint Hint()
        {
            Difficulty ActDiff = Difficulty.Invalid;
            this.FillSolveSteps(Difficulty.VeryHard, ref ActDiff, true);
            return Step;
        }

        //Fills the SolvedGrid array with all possible methods to solve a grid to its solution
        private bool FillSolveSteps(Difficulty MaxDiff, ref Difficulty ActDiff, bool OnlyOne)
        {
            if (Combo3s.Count == 0 | Combo4s.Count == 0 | Combo5s.Count == 0 | Combo6s.Count == 0)
                CalcCombos();

            int[][] Poss = new int[9][];
            for (int i = 0; i < 9; i++)
            {
                Poss[i] = new int[9];
                for (int j = 0; j < 9; j++)
                    Poss[i][j] = 0;
            }

            byte Value;
            for (int sx = 0; sx < 9; sx++)
                for (int sy = 0; sy < 9; sy++)
                {
                    SolvedGrid[sx, sy] = Grid[sx, sy];
                    if (SolvedGrid[sx,sy] == -1)
                    {
                        bool[] marks = GetPencilMarks((byte)sx, (byte)sy);
                        for (Value = 0; Value < 9; Value++)
                            if (marks[Value])
                                Poss[sx][sy] |= IdToFlag(Value);
                    }
                }
            ActDiff = Difficulty.VeryEasy;
            int counter = CountFreeCells();
            bool nop = false;
            for (int sy = 0; sy < 3; sy++)
                for (int sx = 0; sx < 3; sx++)
                    if (CountUsedCellsInSector(sx * 3, sy * 3) < 2)
                        nop = true;
            if (nop)
                ActDiff = Difficulty.Hard;
            if ((ActDiff == Difficulty.VeryEasy) && (counter > 40))
                ActDiff = Difficulty.Easy;
            bool Ready = (counter == 0);
            bool Result = false;
            Step = null;
            while (!Ready && ActDiff <= MaxDiff && ActDiff != Difficulty.Invalid)
            {
                do
                {
                    Result = false;
                    for (int sy = 0; sy < 9; sy++)
                    {
                        for (int sx = 0; sx < 9; sx++)
                        {
                            if (SolvedGrid[sx, sy] == -1)
                            {
                                byte cnt = 0;
                                sbyte numb = -1;
                                for (Value = 0; Value < 9; Value++)
                                {
                                    int flag = IdToFlag(Value);
                                    if ((Poss[sx][sy] & flag) == flag)
                                    {
                                        cnt++;
                                        numb = (sbyte)Value;
                                    }
                                }
                                if (cnt == 1)
                                {
                                    SolvedGrid[sx, sy] = numb;
                                    counter--;
                                    RemovePossibles(ref Poss, sx, sy, (byte)numb);
                                    Result = true;
                                    if (OnlyOne)
                                    {
                                        Step = new CellHint(sx, sy, numb, SolvingTechnique.SinglePossibility);
                                        return counter == 0;
                                    }
                                }
                            }

                        }
                    }
                    if (counter == 0) return true;

                    // First level - only one in row.
                    if (!Result && ActDiff >= Difficulty.Medium && OnlyOnce(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                    // Second level - sector stuff.
                    else if (!Result && ActDiff >= Difficulty.Hard && FindSectorPossibilities(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                    // Second level - more sector stuff.
                    else if (!Result && ActDiff >= Difficulty.Hard && FindSectorPossibilities2(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                    // Third level - naked combinations.
                    else if (!Result && ActDiff >= Difficulty.Hard && FindNakedPatterns(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                    // Fourth level - hidden combinations.
                    else if (!Result && ActDiff >= Difficulty.VeryHard && FindHiddenPatterns(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                    // Fourth level - x wings.
                    else if (!Result && ActDiff >= Difficulty.VeryHard && FindXWingPatterns(ref Poss, OnlyOne))
                    {
                        if (OnlyOne)
                            return false;
                        else
                            Result = true;
                    }
                } while (Result);
                Ready = (counter == 0);
                if (!Ready)
                    ActDiff++;
            }
            return Ready;
        }

        //Solves a grid that may or may not be user's original
        //The solving steps determine the level needed to solve the grid:
        //whether it was easy, medium, hard or very hard.
        //If the grid is unsolvable with the allowed levels (it needs guessing), false is returned
        private bool SolveIt(Difficulty MaxDiff, ref Difficulty ActDiff)
        {
            return this.FillSolveSteps(MaxDiff, ref ActDiff, false);
        }

        //A recursive function that removes more cells from the grid while
        //it stays solvable at the wanted level,
        //so that the player of the game has only one answer to the puzzle.
        private bool RecurseSolve(ref ArrayList UsedList, int CurrentLevel, int MaxLevel, Difficulty MaxDiff, ref Difficulty ActDiff)
        {
            m_TryCount++;
            if (CurrentLevel == MaxLevel)
            {
                return true;
            }
            //Step 1: analyzing grid to use easy steps and then to proceed to more difficult steps
            ArrayList Solvables = new ArrayList(); // Solvable cell list.
            bool SeenBest = false;
            for (int n = 0; n < UsedList.Count; n++)
            {
                string Pair = (string)UsedList[n];
                int x = Pair[0] - '0';
                int y = Pair[1] - '0';
                sbyte SvVal = Grid[x, y];
                Grid[x, y] = -1;
                Difficulty Diff = ActDiff;
                if (SolveIt(MaxDiff, ref Diff))
                {
                    SolveStruct Solve;
                    Solve.str = Pair;
                    Solve.diff = Diff;
                    Solvables.Add(Solve);
                    if (Diff == MaxDiff) // If we got one of the best level this is very nice!
                        SeenBest = true;
                }
                Grid[x, y] = SvVal;
            }

            // 2. Reshuffle cards a little probably we have found a good way
            // to gain best level, so it would be interesting to look around.
            int tries = Solvables.Count;
            if (SeenBest)
            {
                tries = 0;
                for (int n = 0; n < Solvables.Count; n++)
                {
                    SolveStruct Solve = (SolveStruct)Solvables[n];
                    if (Solve.diff == MaxDiff) // If we got one of the best level this is very nice!
                    {
                        Solvables.Insert(0, Solvables[n]); // Move to beginning of the queue.
                        Solvables.RemoveAt(n + 1);
                        tries++;
                    }
                }
            }

            bool Finished = false;
            while (m_TryCount < 250 && !Finished && tries > 0)
            {
                int ptr = rnd.Next(tries);
                SolveStruct Solve = (SolveStruct)Solvables[ptr];
                string Pair = Solve.str;
                int x = Pair[0] - '0';
                int y = Pair[1] - '0';
                Difficulty Diff = Solve.diff;
                sbyte SvVal = Grid[x, y];
                Grid[x, y] = -1;
                Solvables.RemoveAt(ptr);

                ArrayList NewUsed = new ArrayList();
                for (int n = 0; n < Solvables.Count; n++)
                {
                    SolveStruct S = (SolveStruct)Solvables[n];
                    NewUsed.Add(S.str);
                }
                // Dig more if there is no problem.
                if ((Solvables.Count == 0 | RecurseSolve(ref NewUsed, CurrentLevel + 1, MaxLevel, MaxDiff, ref Diff))
                                               && Diff == MaxDiff)
                {
                    Finished = true;
                }
                if (!Finished)
                    Grid[x, y] = SvVal;
                tries--;
            }
            if (Finished) // If we ended up here on the passthrough...
                ActDiff = MaxDiff; // Set the way on as long as the true "OK" is returned!
            return true;
        }


        //Generates a new Sudoku game
        //First, full legal Sudoku solution is created,
        //then, random cells are removed from solution to create a game
        public bool Generate(Difficulty diff)
        {
            int MaxLevel = 0;
            switch (diff)
            {
                case Difficulty.VeryEasy:
                    MaxLevel = VeryEasyRemoveCount - rnd.Next(5);
                    break;
                case Difficulty.Easy:
                    MaxLevel = EasyRemoveCount - rnd.Next(5);
                    break;
                case Difficulty.Medium:
                    MaxLevel = MediumRemoveCount - rnd.Next(5);
                    break;
                case Difficulty.Hard:
                    MaxLevel = HardRemoveCount;
                    break;
                case Difficulty.VeryHard:
                    MaxLevel = VeryHardRemoveCount;
                    break;
            }
            Difficulty = diff;
            // Make a simple solution to the Sudoku puzzle.
            // If it jams, just start over.

            bool jammed = false;

            do
            {
                Clear();

                ArrayList Values = SetupAvail(out int[] OutValue,
                    rnd.Next(6), rnd.Next(6), rnd.Next(6),
                    rnd.Next(6), rnd.Next(6), rnd.Next(6));
                for (sbyte Num = 0; Num < 9; Num++)
                {
                    jammed = false;
                    if (Num != 0 && !PickAndRemoveValue(out OutValue, ref Values))
                    {
                        jammed = true;
                    }
                    if (!jammed)
                    {
                        int Cmpr = 0;
                        for (int sx = 0; sx < 3; sx++)
                        {			// Sector cycle.
                            for (int sy = 0; sy < 3; sy++)
                            {		// Sector row cycle.
                                int x = OutValue[Cmpr] % 3 + sx * 3;
                                int y = OutValue[Cmpr] / 3 + sy * 3;
                                if (Grid[y, x] != -1)
                                {
                                    return false;
                                }
                                Grid[y, x] = Num;
                                Cmpr++;
                            }								// Sector row cycle ends
                        }									// Sector cycle ends
                    }
                }
            } while (jammed);

            // Remove one random cell from each column.
            for (int addit = 0; addit < 9; addit++)
            {
                int nrr = rnd.Next(9);
                Grid[nrr, addit] = -1;
            }

            // Ready to find a puzzle.
            ArrayList UsedList = FindUsedCells();
            bool Success = false;

            do
            {
                int nr = rnd.Next(UsedList.Count);
                string Cell = (string)UsedList[nr];
                int x = Cell[0] - '0';
                int y = Cell[1] - '0';
                UsedList.RemoveAt(nr);
                sbyte SvVal = Grid[x, y];
                Grid[x, y] = -1;
                m_TryCount = 0;
                Difficulty Diff = Difficulty.VeryEasy; // lowest level
                if (RecurseSolve(ref UsedList, 81 - UsedList.Count, MaxLevel, diff, ref Diff)
                                && Diff == diff) // level will be set on success
                {
                    Success = true;
                }
                if (!Success)
                    Grid[x, y] = SvVal;
                UsedList.Add(Cell);
            } while (!Success);

            // Got the game. Now remember originals, let's go.
            SetCurrentOriginal();
            return true;
        }

        public Difficulty Solve()
        {
            Difficulty ActDiff = Difficulty.Invalid;
            SolveIt(Difficulty.VeryHard, ref ActDiff);
            for (int sx = 0; sx < 9; sx++)
                for (int sy = 0; sy < 9; sy++)
                    Grid[sx, sy] = SolvedGrid[sx, sy];
            return ActDiff;
        }

        //Checks whether a nubmer is filled
        public bool IsNumberDone(sbyte number)
        {
            byte cnt = 0;
            for (int x = 0; x < 9; x++)
            {
                for (int y = 0; y < 9; y++)
                {
                    if (Grid[x, y] == number)
                    {
                        cnt++;
                    }
                }
            }
            return (cnt == 9);
        }

        //Checks whether a user's solution is complete and error free
        public bool Check(out bool completed)
        {
            bool Succ = true;
            completed = false;
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    if (Grid[sx, sy] != -1)
                    {
                        byte n;
                        for (n = 0; n < 9; n++)
                        {
                            if ((n != sx) && (Grid[n, sy] == Grid[sx, sy]))
                            {
                                return false;
                            }
                        }
                        for (n = 0; n < 9; n++)
                        {
                            if ((n != sy) && (Grid[sx, n] == Grid[sx, sy]))
                            {
                                return false;
                            }
                        }
                        byte stx = (byte)(sx < 3 ? 0 : (sx < 6 ? 3 : 6));
                        byte sty = (byte)(sy < 3 ? 0 : (sy < 6 ? 3 : 6));
                        for (byte j = stx; j < stx + 3; j++)
                        {
                            for (byte k = sty; k < sty + 3; k++)
                            {
                                if ((j != sx) && (k != sy) && (Grid[sx, sy] == Grid[j, k]))
                                {
                                    return false;
                                }
                            }
                        }
                    }
                    else
                    {
                        Succ = false;
                    }
                }
            }
            completed = Succ;
            return true;
        }

        //Checks whether all cells have a value
        public bool IsComplete()
        {
            for (byte sx = 0; sx < 9; sx++)
            {
                for (byte sy = 0; sy < 9; sy++)
                {
                    if (Grid[sx, sy] == -1)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        //Reads the values of all cells in the row, column and sector of a cell to mark the numbers found there
        public bool[] FoundNumbers(byte x, byte y)
        {
            bool[] found = new bool[10];
            for (int i = 0; i < 9; i++)
            {
                found[Grid[x, i] + 1] = true;
                found[Grid[i, y] + 1] = true;
            }

            byte stx = (byte)(x < 3 ? 0 : (x < 6 ? 3 : 6));
            byte sty = (byte)(y < 3 ? 0 : (y < 6 ? 3 : 6));
            for (byte j = stx; j < stx + 3; j++)
            {
                for (byte k = sty; k < sty + 3; k++)
                {
                    found[Grid[j, k] + 1] = true;
                }
            }
            return found;
        }

        //Uses "Dancing links" algorithm to find a solution to a puzzle.
        //This method is commonly known as "brute force" and it takes all possible
        //combinations to solve a puzzle
        public int SolveBruteForce(bool fillinsolution)
        {
            CSDLX.SudokuDLX dlx = new CSDLX.SudokuDLX(Grid);
            int nsolutions = dlx.Solve();
            if (nsolutions == 1)
            {
                if (fillinsolution)
                {
                    for (int i = 1; i <= dlx.GetRowsInSolution(); i++)
                    {
                        Grid[dlx.GetSolnCol(i), dlx.GetSolnRow(i)] = (sbyte)dlx.GetSolnDigit(i);
                    }
                }
            }
            return nsolutions;
        }

        //"UniqueID" works as a unique identifier of a grid, built from its original cells.
        //In this way, a grid is uniquely identified and can be referenced by other objects.
        public string UniqueId
        {
            get
            {
                StringBuilder Result = new StringBuilder();
                for (int sx = 0; sx < 9; ++sx)
                {
                    for (int sy = 0; sy < 9; ++sy)
                    {
                        if (IsOriginal[sx, sy] == 1)
                            Result.Append(Grid[sx, sy] + 1);
                        else
                            Result.Append('0');
                    }
                }
                return Result.ToString();
            }
        }

        #endregion
    }
}
