/*
 * Defines hint kinds tied to one cell, a row, a column, a sector, or an X-Wing pattern of two rows
 * and two columns, each holding one or more values and the solving technique that produced it.
 * Each Equals override first defers to the base Hint comparison and only then compares its own
 * location fields. Two hints are therefore equal only when the base check passes and their
 * positions match.
 */
using System;
using System.Collections.Generic;

namespace PocketSudoku
{
    public class CellHint : Hint
    {
        public int X = -1;
        public int Y = -1;

        /// <summary>
        /// Wraps the single value in a new one-element list, so Values never aliases caller data.
        /// </summary>
        public CellHint( int x, int y, int value, SolvingTechnique technique )
        {
            this.X = x;
            this.Y = y;
            this.Values = new List<int>( );
            this.Values.Add( value );
            this.Technique = technique;
        }

        /// <summary>
        /// After base.Equals accepts obj, the cast assumes obj is a CellHint; the hints must then
        /// name the same X and Y.
        /// </summary>
        public override bool Equals( object obj )
        {
            if( !base.Equals( obj ) )
            {
                return false;
            }

            CellHint h = (CellHint)obj;

            if( this.X != h.X ) return false;
            if( this.Y != h.Y ) return false;

            return true;
        }
    }

    public class RowHint : Hint
    {
        public int Row = -1;

        /// <summary>
        /// Single-value form: Values ends up with exactly one entry.
        /// </summary>
        public RowHint( int row, int value, SolvingTechnique technique )
        {
            this.Row = row;
            this.Technique = technique;
            this.Values = new List<int>( );
            this.Values.Add( value );
        }

        /// <summary>
        /// Copies the caller's list, so if {3,7} is passed in and later cleared, this hint still
        /// holds {3,7}.
        /// </summary>
        public RowHint( int row, List<int> values, SolvingTechnique technique )
        {
            this.Row = row;
            this.Values = new List<int>( values );
            this.Technique = technique;
        }

        /// <summary>
        /// Equal only if the base comparison passes and both hints name the same Row.
        /// </summary>
        public override bool Equals( object obj )
        {
            if( !base.Equals( obj ) )
            {
                return false;
            }

            RowHint h = (RowHint)obj;

            if( this.Row != h.Row ) return false;

            return true;
        }
    }

    public class ColHint : Hint
    {
        public int Col = -1;

        public ColHint( int col, int value, SolvingTechnique technique )
        {
            this.Col = col;
            this.Technique = technique;
            this.Values = new List<int>( );
            this.Values.Add( value );
        }

        /// <summary>
        /// Copies the given list rather than keeping a reference to it.
        /// </summary>
        public ColHint( int col, List<int> values, SolvingTechnique technique )
        {
            this.Col = col;
            this.Values = new List<int>( values );
            this.Technique = technique;
        }

        /// <summary>
        /// Equal only if the base comparison passes and Col matches.
        /// </summary>
        public override bool Equals( object obj )
        {
            if( !base.Equals( obj ) )
            {
                return false;
            }

            ColHint h = (ColHint)obj;

            if( this.Col != h.Col ) return false;

            return true;
        }
    }

    public class SectorHint : Hint
    {
        public int Sector = -1;

        public SectorHint( int sector, int value, SolvingTechnique technique )
        {
            this.Sector = sector;
            this.Technique = technique;
            this.Values = new List<int>( );
            this.Values.Add( value );
        }

        /// <summary>
        /// Copies the given list, so later edits by the caller do not change the hint.
        /// </summary>
        public SectorHint( int sector, List<int> values, SolvingTechnique technique )
        {
            this.Sector = sector;
            this.Values = new List<int>( values );
            this.Technique = technique;
        }

        /// <summary>
        /// Equal only if the base comparison passes and Sector matches.
        /// </summary>
        public override bool Equals( object obj )
        {
            if( !base.Equals( obj ) )
            {
                return false;
            }

            SectorHint h = (SectorHint)obj;

            if( this.Sector != h.Sector ) return false;

            return true;
        }
    }

    public class XWingHint : Hint
    {
        public int Sector = -1;
        public int Row1 = -1;
        public int Row2 = -1;
        public int Col1 = -1;
        public int Col2 = -1;


        /// <summary>
        /// Technique is always XWing here; the constructor sets rows and columns only, so Sector
        /// keeps -1.
        /// </summary>
        public XWingHint( int row1, int row2, int col1, int col2, int value )
        {
            Row1 = row1;
            Row2 = row2;
            Col1 = col1;
            Col2 = col2;
            this.Values = new List<int>( );
            this.Values.Add( value );
            this.Technique = SolvingTechnique.XWing;
        }

        /// <summary>
        /// All four indices must match position by position, so a hint with row1=5, row2=2 differs
        /// from one with row1=2, row2=5.
        /// </summary>
        public override bool Equals( object obj )
        {
            if( !base.Equals( obj ) )
            {
                return false;
            }

            XWingHint h = (XWingHint)obj;

            if( this.Row1 != h.Row1 ) return false;
            if( this.Row2 != h.Row2 ) return false;
            if( this.Col1 != h.Col1 ) return false;
            if( this.Col2 != h.Col2 ) return false;

            return true;
        }
    }


}
