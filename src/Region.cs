/*
 * Holds a list of cells and runs pencil-mark deductions over them: a number with only one possible
 * cell, a number confined to one line inside a sector or to one sector along a line, and naked and
 * hidden subsets. Cell's Row, Column, Sector and diagonal setters add and remove cells here, so
 * Cells must be filled through them before any solve method runs. Each Solve method clears marks
 * directly on the cells' PencilMarks and returns true if it cleared at least one. When
 * Board.HintsEnabled is set, each change also builds a Hint from Language texts and appends it to
 * Board.Hints. SolveNaked and SolveHidden both share the private combination search
 * SolvePatternRecursive.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace PocketSudoku
{
    /// <summary>
    /// The solve methods treat Cells as the whole region. SolveNaked and SolveHidden index it from
    /// 0 to Board.Dimension - 1, so by then it must hold at least Dimension cells.
    /// </summary>
    public class Region
    {
        public Board Board;
        /// <summary>
        /// The constructor does not set this, yet every hint-building branch reads it when hints
        /// are enabled, so it has to be assigned before solving with hints on.
        /// </summary>
        public XmlFile Language;

        /// <summary>
        /// The order matters to SolveHidden, which records cell positions as indices into this list
        /// and later reads Cells[index] back.
        /// </summary>
        public List<Cell> Cells;

        /// <summary>
        /// The -1 start value is always replaced, because the only constructor assigns Id.
        /// </summary>
        private sbyte _id = -1;
        public sbyte Id
        {
            set
            {
                _id = value;
            }
            get
            {
                return _id;
            }
        }

        public Region(Board board, sbyte id)
        {
            this.Id = id;
            this.Board = board;
            // The Dimension argument only sets the capacity; the list starts empty and fills as
            // cells assign themselves to this region.
            this.Cells = new List<Cell>(board.Dimension);
        }

        /// <summary>
        /// checks if all cells in this region are connected
        /// </summary>
        /// <returns>true if is connected, false if its not</returns>
        public bool CheckConnected()
        {
            // Flood fill: collects every cell reachable from the first cell through Right, Left,
            // Top and Bottom steps that stay inside Cells.
            List<Cell> result = new List<Cell>();
            // An empty Cells list makes Cells[0] throw ArgumentOutOfRangeException.
            RecConnCheck(result, this.Cells[0]);
            // Equal counts mean every cell was reached; if the region forms two separate pieces,
            // the fill stops inside the piece holding Cells[0].
            return result.Count == this.Cells.Count;
        }
        /// <summary>
        /// recursive function for check connected...
        /// checks all neighbors for being in list and if not, call it again for every of them
        /// </summary>
        /// <param name="found"></param>
        /// <param name="current"></param>
        private void RecConnCheck(List<Cell> found, Cell current)
        {
            // The cell is added before its neighbours are visited, so the found checks below stop
            // revisits and endless recursion. A null neighbour at the board edge is not in Cells
            // and is skipped.
            found.Add(current);
            if (this.Cells.Contains(current.Right) && !found.Contains(current.Right))
                RecConnCheck(found, current.Right);
            if (this.Cells.Contains(current.Left) && !found.Contains(current.Left))
                RecConnCheck(found, current.Left);
            if (this.Cells.Contains(current.Top) && !found.Contains(current.Top))
                RecConnCheck(found, current.Top);
            if (this.Cells.Contains(current.Bottom) && !found.Contains(current.Bottom))
                RecConnCheck(found, current.Bottom);
        }

        /// <summary>
        /// finds a number that is still unset on the number pad, but its only possible in one position in this region
        /// </summary>
        public bool SolveSinglePosition()
        {
            // Stays true once any number in the loop clears a mark, so one call can act on several
            // numbers.
            bool change = false;
            for (byte i = 1; i <= this.Board.Dimension; ++i)
            {
                byte count = 0;
                Cell possibleCell = null;
                foreach (Cell c in this.Cells)
                {
                    // Only empty cells count, so marks left on filled cells are ignored. The loop
                    // breaks as soon as a second candidate shows that i is not single.
                    if (c.Number == 0 && c.PencilMarks[i] == true)
                    {
                        count++;
                        possibleCell = c;
                        if (count > 1)
                        {
                            break;
                        }
                    }
                }
                // Here i fits only possibleCell in this region, so the cell's other marks are
                // cleared while the number itself is not written. For example, if 6 is marked only
                // in a cell holding {2,6,9}, then 2 and 9 are unset and the hint suggests setting
                // 6.
                if (count == 1)
                {
                    // If the cell already held only i, nothing is cleared, no hint is made, and
                    // this i adds nothing to the return value.
                    bool changed = false;
                    for (int ii = 1; ii <= this.Board.Dimension; ++ii)
                    {
                        if (ii != i && possibleCell.PencilMarks[ii] == true)
                        {
                            possibleCell.PencilMarks.UnSet(ii);
                            changed = change = true;
                        }
                    }
                    if(changed && this.Board.HintsEnabled)
                    {
                        Hint h = new Hint() { Text = Language["SinglePosition"], Numbers = new byte[] { i } };
                        h.Highlights.Add(new Highlight(this));
                        h.Actions.Add(new HintAction(HintActionType.SetNumber, possibleCell.Position, i));
                        this.Board.Hints.Add(h);
                    }
                }
            }
            return change;
        }



        /// <summary>
        /// seek numers that only appear on one line within this sector and then remove them as pencil marks from the rest of that line
        /// </summary>
        /// <returns></returns>
        public bool SolveAllInSameSector()
        {
            // The exclusion test c.Sector != this means the method only eliminates when called on
            // a sector region.
            bool change = false;
            for (byte i = 1; i <= this.Board.Dimension; ++i)
            {
                // Each flag starts true and any mismatching candidate clears it. With zero
                // candidates all four stay true; with one candidate sameLine and sameColumn both
                // stay true, so neither row nor column branch fires.
                bool sameLine = true;
                bool sameColumn = true;
                bool diag1 = true;
                bool diag2 = true;

                Region row = null;
                Region column = null;
                Region di1 = null;
                Region di2 = null;
                foreach (Cell c in this.Cells)
                {
                    // Unlike SolveSinglePosition, filled cells are not excluded; any cell still
                    // marked with i counts as a candidate.
                    if (c.PencilMarks[i] == true)
                    {
                        if (row == null)
                            row = c.Row;
                        if (column == null)
                            column = c.Column;
                        // di1 and di2 take the first non-null diagonal met. Any candidate without
                        // that diagonal makes the matching flag false at the checks below.
                        if (di1 == null && c.Diagonal1 != null)
                            di1 = c.Diagonal1;
                        if (di2 == null && c.Diagonal2 != null)
                            di2 = c.Diagonal2;

                        if (c.Row != row) sameLine = false;
                        if (c.Column != column) sameColumn = false;
                        if (c.Diagonal1 == null || c.Diagonal1 != di1) diag1 = false;
                        if (c.Diagonal2 == null || c.Diagonal2 != di2) diag2 = false;
                    }
                }
                // All candidates for i share one column but not one row, so i in this sector must
                // go in that column. For example, if 5 is marked only at (3,0) and (3,2), every
                // column-3 cell outside the sector loses its 5.
                if (sameColumn == true && sameLine == false)
                {
                    if (column != null)
                    {
                        bool changed = false;
                        Hint hint = null;
                        // The hint exists only when hints are enabled. Every use of hint below
                        // sits behind the same check, so a null hint is never touched.
                        if (this.Board.HintsEnabled) hint = new Hint();
                        foreach (Cell c in column.Cells)
                        {
                            if (c.Sector != this)
                            {
                                if (c.PencilMarks[i] == true)
                                {
                                    c.PencilMarks.UnSet(i);
                                    changed = change = true;
                                    if (this.Board.HintsEnabled)
                                    {
                                        hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, i));
                                    }
                                }
                            }
                        }
                        // The sector is highlighted light and the column that lost marks dark.
                        if (changed && this.Board.HintsEnabled)
                        {
                            // creating hint
                            Highlight h1 = new Highlight(this);
                            h1.Color = Hint.LightColor;
                            hint.Highlights.Add(h1);
                            Highlight h2 = new Highlight(column);
                            h2.Color = Hint.DarkColor;
                            hint.Highlights.Add(h2);
                            hint.Numbers = new byte[] { i };
                            hint.Text = Language["AllInSectorOnSameLine"];
                            this.Board.Hints.Add(hint);
                        }
                    }
                }
                else if (sameLine == true && sameColumn == false)
                {
                    // Mirror of the column branch, for candidates that share a row but not a
                    // column; the same hint text key is used.
                    if (row != null)
                    {
                        bool changed = false;
                        Hint hint = null;
                        if (this.Board.HintsEnabled) hint = new Hint();
                        foreach (Cell c in row.Cells)
                        {
                            if (c.Sector != this)
                            {
                                if (c.PencilMarks[i] == true)
                                {
                                    c.PencilMarks.UnSet(i);
                                    changed = change = true;
                                    if (this.Board.HintsEnabled)
                                    {
                                        hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, i));
                                    }
                                }
                            }
                        }
                        // creating hint
                        if (changed && this.Board.HintsEnabled)
                        {
                            Highlight h1 = new Highlight(this);
                            h1.Color = Hint.LightColor;
                            hint.Highlights.Add(h1);
                            Highlight h2 = new Highlight(row);
                            h2.Color = Hint.DarkColor;
                            hint.Highlights.Add(h2);
                            hint.Numbers = new byte[] { i };
                            hint.Text = Language["AllInSectorOnSameLine"];
                            this.Board.Hints.Add(hint);
                        }
                    }
                }
                // This diagonal test runs independently of the row and column branches, so one
                // number can clear marks along a line and a diagonal in the same pass. A single
                // candidate on only one diagonal passes; one on both diagonals fails both
                // branches.
                if (diag1 == true && diag2 == false)
                {
                    if (di1 != null)
                    {
                        bool changed = false;
                        Hint hint = null;
                        if (Board.HintsEnabled) hint = new Hint();
                        foreach (Cell c in di1.Cells)
                        {
                            if (c.Sector != this)
                            {
                                if (c.PencilMarks[i] == true)
                                {
                                    c.PencilMarks.UnSet(i);
                                    changed = change = true;
                                    if (Board.HintsEnabled)
                                    {
                                        hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, i));
                                    }
                                }
                            }
                        }
                        // creating hint
                        if (changed && this.Board.HintsEnabled)
                        {
                            Highlight h1 = new Highlight(this);
                            h1.Color = Hint.LightColor;
                            hint.Highlights.Add(h1);
                            Highlight h2 = new Highlight(di1);
                            h2.Color = Hint.DarkColor;
                            hint.Highlights.Add(h2);
                            hint.Numbers = new byte[] { i };
                            hint.Text = Language["AllInSectorOnSameLine"];
                            this.Board.Hints.Add(hint);
                        }
                    }
                }
                else if (diag1 == false && diag2 == true)
                {
                    // Same elimination along the second diagonal, when all candidates share
                    // Diagonal2 but not Diagonal1.
                    if (di2 != null)
                    {
                        bool changed = false;
                        Hint hint = null;
                        if (Board.HintsEnabled) hint = new Hint();
                        foreach (Cell c in di2.Cells)
                        {
                            if (c.Sector != this)
                            {
                                if (c.PencilMarks[i] == true)
                                {
                                    c.PencilMarks.UnSet(i);
                                    changed = change = true;
                                    if (Board.HintsEnabled)
                                    {
                                        hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, i));
                                    }
                                }
                            }
                        }
                        // creating hint
                        if (changed && this.Board.HintsEnabled)
                        {
                            Highlight h1 = new Highlight(this);
                            h1.Color = Hint.LightColor;
                            hint.Highlights.Add(h1);
                            Highlight h2 = new Highlight(di2);
                            h2.Color = Hint.DarkColor;
                            hint.Highlights.Add(h2);
                            hint.Numbers = new byte[] { i };
                            hint.Text = Language["AllInSectorOnSameLine"];
                            this.Board.Hints.Add(hint);
                        }
                    }
                }
            }
            return change;
        }


        /// <summary>
        /// The counterpart of SolveAllInSameSector for a line region: if every cell marked with i
        /// on this line lies in one sector, i is cleared from that sector's cells off this line.
        /// </summary>
        public bool SolveAllInSameLine()
        {
            bool change = false;
            for (byte i = 1; i <= this.Board.Dimension; ++i)
            {
                // With no candidates sameSector stays true but sector stays null, so the null
                // check below skips the number. Unlike the sector version, a single candidate
                // passes here.
                bool sameSector = true;
                Region sector = null;
                foreach (Cell c in this.Cells)
                {
                    if (c.PencilMarks[i] == true)
                    {
                        if (sector == null)
                            sector = c.Sector;
                        if (c.Sector != sector)
                        {
                            sameSector = false;
                        }
                    }
                }
                if (sameSector == true)
                {
                    if (sector != null)
                    {
                        bool changed = false;
                        Hint hint = null;
                        if (this.Board.HintsEnabled) hint = new Hint();
                        foreach (Cell c in sector.Cells)
                        {
                            // A cell is spared if this region is any of its four lines, so the
                            // same test works whether the method is called on a row, a column or a
                            // diagonal.
                            if (c.Row != this && c.Column != this && c.Diagonal1 != this && c.Diagonal2 != this)
                            {
                                if (c.PencilMarks[i] == true)
                                {
                                    c.PencilMarks.UnSet(i);
                                    changed = change = true;
                                    if (this.Board.HintsEnabled)
                                    {
                                        hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, i));
                                    }
                                }
                            }
                        }
                        // creating hint
                        if (changed && this.Board.HintsEnabled)
                        {
                            // The colours are the reverse of SolveAllInSameSector: the sector that
                            // lost marks is dark and the line is light.
                            Highlight h1 = new Highlight(sector);
                            h1.Color = Hint.DarkColor;
                            hint.Highlights.Add(h1);
                            Highlight h2 = new Highlight(this);
                            h2.Color = Hint.LightColor;
                            hint.Highlights.Add(h2);
                            hint.Numbers = new byte[] { i };
                            hint.Text = Language["AllOnLineInSameSector"];
                            this.Board.Hints.Add(hint);
                        }
                    }
                }
            }
            return change;
        }


        /// <summary>
        /// Picks entries from marks at increasing indices, depth counting the picks so far, and
        /// keeps the union of their numbers. The union is added to result only when exactly
        /// maxdepth entries give exactly maxdepth distinct numbers. Example with maxdepth 3 and
        /// marks [{1,2},{2,3},{1,3}]: the picks grow {1,2}, then {1,2,3}, then {1,2,3}, which has
        /// size 3 and is added.
        /// </summary>
        private void SolvePatternRecursive(byte[][] marks, ref List<byte[]> result, byte[] items, int item, int depth, int maxdepth)
        {
            for (int i = item; i < marks.Length; ++i)
            {
                List<byte> numbers;
                if (items == null)
                {
                    numbers = new List<byte>();
                }
                else
                {
                    numbers = new List<byte>(items);
                }
                for (int ii = 0; ii < marks[i].Length; ++ii)
                {
                    if (!numbers.Contains(marks[i][ii]))
                        numbers.Add(marks[i][ii]);
                }
                // Prunes a branch once the union already has more than maxdepth numbers, because
                // adding entries can only grow it.
                if (numbers.Count <= maxdepth)
                {
                    if (depth < maxdepth)
                    {
                        SolvePatternRecursive(marks, ref result, numbers.ToArray(), i + 1, depth + 1, maxdepth);
                    }
                    else if (depth == maxdepth && numbers.Count == maxdepth)
                    {
                        // The same union can be added more than once. For example, three entries
                        // of {1,2} with maxdepth 2 give {1,2} three times, and callers simply
                        // repeat the clearing, which finds nothing the second time.
                        result.Add(numbers.ToArray());
                    }
                }
            }
        }


        /// <summary>
        /// Naked subsets: if i cells together hold only i numbers, those numbers are cleared from
        /// every other cell of the region.
        /// </summary>
        public bool SolveNaked()
        {
            bool change = false;

            List<byte[]> numbers = new List<byte[]>(this.Board.Dimension);
            int cells = 0;
            byte[] tempArr;
            foreach (Cell c in this.Cells)
            {
                // Each cell's marked numbers serve as one set, kept in Cells order.
                tempArr = c.PencilMarks.GetList();
                numbers.Add(tempArr);
                if (tempArr.Length > 1) 
                    cells++;
            }
            // Subset sizes run from 2 up to half the cells that still have more than one mark. For
            // example, 7 such cells give ns = 3, so pairs and triples are tried; fewer than 4 such
            // cells skip the loop.
            int ns = cells / 2;
            for (byte i = 2; i <= ns; i++)  // starting from the second 'number'
            {
                List<byte[]> temp = new List<byte[]>(this.Board.Dimension);
                // Reading numbers[ii] up to Dimension assumes Cells holds at least Dimension
                // cells; otherwise the index throws.
                for (int ii = 0; ii < this.Board.Dimension; ++ii)
                {
                    // Only sets of 2 to i marks can belong to an i-sized subset; single-mark cells
                    // are left out.
                    if (numbers[ii].Length >= 2 && numbers[ii].Length <= i)
                    {
                        temp.Add(numbers[ii]);
                    }
                }
                if (temp.Count >= i)
                {
                    List<byte[]> results = new List<byte[]>();
                    // Starting at depth 1 makes each result the union of exactly i chosen sets.
                    SolvePatternRecursive(temp.ToArray(), ref results, null, 0, 1, i);
                    List<Cell> change_2 = new List<Cell>();
                    foreach (byte[] result in results)
                    {
                        if (result != null && result.Length > 0)
                        {
                            // delete shit
                            bool changed = false;
                            change_2.Clear();
                            Hint hint = null;
                            if (this.Board.HintsEnabled)
                                hint = new Hint();
                            // A cell with any mark outside result lies outside the subset and
                            // loses the subset's numbers. A cell whose marks all lie inside
                            // result, including a cell with no marks, is counted as part of the
                            // subset and only highlighted.
                            foreach (Cell c in Cells)
                            {
                                bool delete = false;
                                byte[] tint = c.PencilMarks.GetList();
                                for (int j = 0; j < tint.Length; j++)
                                {
                                    bool found = false;
                                    for (int k = 0; k < result.Length; k++)
                                    {
                                        if (tint[j] == result[k])
                                        {
                                            found = true;
                                            break;
                                        }
                                    }
                                    if (!found)
                                    {
                                        delete = true;
                                        break;
                                    }
                                }
                                if (delete == true)
                                {
                                    // Get is indexed from 0, so number result[j] sits at result[j]
                                    // - 1.
                                    bool[] temp2 = c.PencilMarks.Get();
                                    for (int j = 0; j < result.Length; j++)
                                    {
                                        if (temp2[result[j] - 1] == true)
                                        {
                                            c.PencilMarks.UnSet(result[j]);
                                            changed = change = true;
                                            if (this.Board.HintsEnabled)
                                            {
                                                hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, result[j]));
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    change_2.Add(c);
                                }
                            }
                            if (this.Board.HintsEnabled)
                            {
                                if (changed == true)
                                {
                                    Highlight h = new Highlight(this);
                                    h.Color = Hint.DarkColor;
                                    hint.Highlights.Add(h);
                                    h = new Highlight(change_2);
                                    h.Color = Hint.LightColor;
                                    hint.Highlights.Add(h);
                                    // The text joins the Naked label with the name GetNletName
                                    // gives for size i.
                                    hint.Text = Language["Naked"] + " " + Hint.GetNletName(i, Language);
                                    hint.Numbers = result;
                                    this.Board.Hints.Add(hint);
                                }
                            }
                        }
                    }
                }
            }
            return change;
        }


        /// <summary>
        /// Hidden subsets: the same search as SolveNaked on the transposed data, where each
        /// number's set of possible cells plays the part of a cell's set of numbers.
        /// </summary>
        public bool SolveHidden()
        {
            bool change = false;
            List<byte[]> numbers = new List<byte[]>();
            int cells = 0;
            // numbers[n] lists the Cells indices, stored as bytes, where number n + 1 is still
            // marked.
            for (int n = 0; n < this.Board.Dimension; n++)
            {
                List<byte> temp = new List<byte>();
                for (byte i = 0; i < this.Board.Dimension; i++)
                {
                    if (Cells[i].PencilMarks[n + 1] == true)
                    {
                        temp.Add(i);
                    }
                }
                // cells counts the numbers with more than one possible position, which sets the
                // size cap ns as in SolveNaked.
                if (temp.Count > 1)
                    cells++;
                numbers.Add(temp.ToArray());
            }
            int ns = cells / 2;
            for (byte i = 2; i <= ns; i++)  // starting from the second 'number'
            {
                List<byte[]> temp = new List<byte[]>(this.Board.Dimension);
                for (int ii = 0; ii < this.Board.Dimension; ++ii)
                {
                    if (numbers[ii].Length >= 2 && numbers[ii].Length <= i)
                    {
                        temp.Add(numbers[ii]);
                    }
                }
                if (temp.Count >= i)
                {
                    List<byte[]> results = new List<byte[]>();
                    // Each result is now a set of i cell indices that between them hold every
                    // position of i numbers.
                    SolvePatternRecursive(temp.ToArray(), ref results, null, 0, 1, i);
                    List<byte> tempList = new List<byte>();
                    foreach (byte[] result in results)
                    {
                        if (result != null && result.Length > 0)
                        {
                            // delete shit
                            bool changed = false;
                            tempList.Clear();
                            Hint hint = null;
                            if (Board.HintsEnabled) hint = new Hint();

                            // A number j + 1 with any position outside result is not one of the
                            // hidden numbers, so it is cleared from the result cells. For example,
                            // if 4 and 7 appear only in cells 2 and 5, result is {2,5}, and a 9
                            // marked in cells 2, 5 and 8 is cleared from cells 2 and 5.
                            for (byte j = 0; j < Board.Dimension; j++)
                            {
                                bool delete = false;
                                for (int k = 0; k < numbers[j].Length; k++)
                                {
                                    bool found = false;
                                    for (int l = 0; l < result.Length; l++)
                                    {
                                        if (numbers[j][k] == result[l])
                                        {
                                            found = true;
                                            break;
                                        }
                                    }
                                    if (!found)
                                    {
                                        delete = true;
                                        break;
                                    }
                                }
                                if (delete == true)
                                {
                                    for (int k = 0; k < result.Length; k++)
                                    {
                                        Cell c = Cells[result[k]];
                                        if (c.PencilMarks[j + 1] == true)
                                        {
                                            c.PencilMarks.UnSet(j + 1);
                                            changed = change = true;
                                            if (this.Board.HintsEnabled)
                                            {
                                                hint.Actions.Add(new HintAction(HintActionType.ClearPencilMark, c.Position, (byte)(j + 1)));
                                            }
                                        }
                                    }
                                }
                                else if (numbers[j].Length > 0)
                                {
                                    // Numbers whose positions all lie within result form the
                                    // hidden set reported as hint Numbers. A number with no
                                    // positions fails both branches and is neither cleared nor
                                    // listed.
                                    tempList.Add((byte)(j + 1));
                                }
                            }
                            if (Board.HintsEnabled)
                            {
                                if (changed == true)
                                {
                                    Highlight h = new Highlight(this);
                                    h.Color = Hint.LightColor;
                                    hint.Highlights.Add(h);
                                    // The second highlight is built from the positions of the
                                    // result cells, which are highlighted dark against the lightly
                                    // highlighted region.
                                    h = new Highlight();
                                    for (int k = 0; k < result.Length; k++)
                                    {
                                        h.Cells.Add(Cells[result[k]].Position);
                                    }
                                    h.Color = Hint.DarkColor;
                                    hint.Highlights.Add(h);
                                    hint.Text = Language["Hidden"] + " " + Hint.GetNletName(i, Language);
                                    hint.Numbers = tempList.ToArray();
                                    this.Board.Hints.Add(hint);
                                }
                            }
                        }
                    }
                }
            }
            return change;
        }
    }
}
