using System.Collections.Generic;
using System.Linq;

namespace PocketSudoku
{
    public class Cell
    {
        private Region _sector;     // the sector the cell belongs to
        private Region _row;        // the row the cell belongs to
        private Region _column;     // the column the cell belongs to
        private Region _diagonal1;  // the first diagonal the cell belongs to, can be null
        private Region _diagonal2;  // the second diagonal the cell belongs to, can be null
        private Region[] _regions;
        private void UpdateRegions()
        {
            List<Region> regions = new List<Region>();
            if (_sector != null) { regions.Add(_sector); }
            if (_row != null) { regions.Add(_row); }
            if (_column != null) { regions.Add(_column); }
            if (_diagonal1 != null) { regions.Add(_diagonal1); }
            if (_diagonal2 != null) { regions.Add(_diagonal2); }
            _regions = regions.ToArray();
        }
        public Region[] Regions
        {
            get
            {
                return _regions;
            }
        }

        private byte _number;

        public PencilMarks PencilMarks;

        public bool Starting;
        public CellPosition Position;

        public byte Colour;
        public XmlFile Language;

        public Board Board;

        public Cell Right;
        public Cell Left;
        public Cell Top;
        public Cell Bottom;

        public byte Number
        {
            get
            {
                return _number;
            }
            set
            {
                byte oldNumber = _number;
                _number = value;

                if (Board.PencilMarkMode == PencilMarkMode.Automatic)
                {
                    byte pnum = 0;    // the auto pencil marks number, to be set to 'set'
                    bool set = false;   // wether to set this number on the pencil marks, wether true or false

                    if (_number == 0 && oldNumber > 0)
                    {
                        pnum = oldNumber;
                        set = false;
                    }
                    else
                        if (_number > 0)
                        {
                            pnum = _number;
                            set = true;
                            // a number changed straight to another gives the old one back first
                            if (oldNumber > 0 && oldNumber != _number) AutoSet(oldNumber, false);
                        }

                    AutoSet(pnum, set);
                }

                if (_number > 0 && Board.PencilMarkMode == PencilMarkMode.SemiAutomatic)
                {
                    // reset all pencil marks of all cells in same region:
                    foreach (Region r in this.Regions)
                    {
                        foreach (Cell c in r.Cells)
                        {
                            if(c.PencilMarks[_number] == true)
                            {
                                c.PencilMarks[_number] = false;
                            }
                        }
                    }
                }
            }
        }

        public void AutoSet(byte n, bool set)
        {
            if (n > 0)
            {
                foreach (Region r in Regions)
                {
                    foreach (Cell c in r.Cells)
                    {
                        if (c != this)
                        {
                            c.PencilMarks.AutoUpdate(n, set);
                        }
                    }
                }
            }
        }

        public Region Row
        {
            get
            {
                return _row;
            }
            set
            {
                if (_row != null) { _row.Cells.Remove(this); }
                _row = value;
                if (_row != null) { _row.Cells.Add(this); }
                UpdateRegions();
            }
        }

        public Region Column
        {
            get
            {
                return _column;
            }
            set
            {
                if (_column != null) { _column.Cells.Remove(this); }
                _column = value;
                if (_column != null) { _column.Cells.Add(this); }
                UpdateRegions();
            }
        }

        public Region Sector
        {
            get
            {
                return _sector;
            }
            set
            {
                if (_sector != null) { _sector.Cells.Remove(this); }
                _sector = value;
                if (_sector != null) { _sector.Cells.Add(this); }
                UpdateRegions();
            }
        }

        public Region Diagonal1
        {
            get
            {
                return _diagonal1;
            }
            set
            {
                if (_diagonal1 != null) { _diagonal1.Cells.Remove(this); }
                _diagonal1 = value;
                if (_diagonal1 != null) { _diagonal1.Cells.Add(this); }
                UpdateRegions();
            }
        }
        public Region Diagonal2
        {
            get
            {
                return _diagonal2;
            }
            set
            {
                if (_diagonal2 != null) { _diagonal2.Cells.Remove(this); }
                _diagonal2 = value;
                if (_diagonal2 != null) { _diagonal2.Cells.Add(this); }
                UpdateRegions();
            }
        }

        public bool Empty
        {
            get
            {
                return Number == 0;
            }
        }

        public Cell(Board board, int x, int y)
        {
            this.Board = board;
            this.PencilMarks = new PencilMarks(this);
            this.Position = new CellPosition(x, y);
        }

        /// <summary>
        /// clears the cell and sets Starting to false
        /// </summary>
        public void Clear()
        {
            this.Number = 0;
            this.Starting = false;
            this.PencilMarks.Clear();
        }


        /// <summary>
        /// checks if this cell sees the cell in the parameter, see = shares a region with it.
        /// </summary>
        /// <param name="c"></param>
        /// <returns></returns>
        public bool Sees(Cell c)
        {
            if (this.Row == c.Row) return true;
            if (this.Column == c.Column) return true;
            if (this.Sector == c.Sector) return true;
            if (this.Diagonal1 != null && c.Diagonal1 != null && this.Diagonal1 == c.Diagonal1) return true;
            if (this.Diagonal2 != null && c.Diagonal2 != null && this.Diagonal2 == c.Diagonal2) return true;
            return false;
        }


        /// <summary>
        /// checks if this cell is 'set' only in one cell by the pencil marks
        /// </summary>
        /// <returns></returns>
        public bool SolveSinglePossibility()
        {
            if (Number != 0) return false;
            bool[] pmarks = PencilMarks.Get();
            byte count = 0; // stores the amout of pencils left
            byte n = 0;     // stores the last position of the true in possibles

            // loop: if more than one possibility found, its not pure
            for (byte i = 0; i < this.Board.Dimension; i++)
            {
                if (pmarks[i] == true)
                {
                    if ((++count) > 1) return false;
                    n = (byte)(i + 1);
                }
            }

            if (count == 1)
            {
                Number = n;
                if (this.Board.HintsEnabled)
                {
                    Hint h = new Hint() { Text = Language["SinglePossibility"], Numbers = new byte[] { Number } };
                    h.Highlights.Add(new Highlight(this));
                    h.Actions.Add(new HintAction(HintActionType.SetNumber, Position, Number));
                    this.Board.Hints.Add(h);
                }
                return true;
            }

            return false;
        }
    }
}
