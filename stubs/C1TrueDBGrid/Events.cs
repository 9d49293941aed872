// Plain stand-in for the commercial grid C1.Win.C1TrueDBGrid (no vendor code): the grid's own events
// and the event-argument members the suite's handlers read.
using System;

namespace C1.Win.C1TrueDBGrid
{
    public delegate void UnboundColumnFetchEventHandler(object sender, UnboundColumnFetchEventArgs e);
    public delegate void BeforeColUpdateEventHandler(object sender, BeforeColUpdateEventArgs e);
    public delegate void RowColChangeEventHandler(object sender, RowColChangeEventArgs e);
    public delegate void ColEventHandler(object sender, ColEventArgs e);
    public delegate void FormatTextEventHandler(object sender, FormatTextEventArgs e);

    /// <summary>Asks for the value of an unbound cell (a column whose DataField is no field of the data source).</summary>
    public class UnboundColumnFetchEventArgs : EventArgs
    {
        internal UnboundColumnFetchEventArgs(int row, object value)
        {
            Row = row;
            Value = value;
        }

        /// <summary>Row index in the grid's current (sorted) row order.</summary>
        public int Row { get; }

        /// <summary>Starts as the value last stored in the cell (or the column's DefaultValue); the handler replaces it.</summary>
        public object Value { get; set; }
    }

    /// <summary>Raised before a user edit of a data cell is stored; Cancel drops the edit.</summary>
    public class BeforeColUpdateEventArgs : EventArgs
    {
        internal BeforeColUpdateEventArgs(int colIndex, C1DisplayColumn column)
        {
            ColIndex = colIndex;
            Column = column;
        }

        public int ColIndex { get; }
        public C1DisplayColumn Column { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>The current row or column changed.</summary>
    public class RowColChangeEventArgs : EventArgs
    {
        internal RowColChangeEventArgs() { }
    }

    /// <summary>A column event: AfterColUpdate, ComboSelect, FilterButtonClick.</summary>
    public class ColEventArgs : EventArgs
    {
        internal ColEventArgs(int colIndex, C1DisplayColumn column)
        {
            ColIndex = colIndex;
            Column = column;
        }

        public int ColIndex { get; }
        public C1DisplayColumn Column { get; }
    }

    /// <summary>Formats one cell of a column whose NumberFormat is "FormatText Event".</summary>
    public class FormatTextEventArgs : EventArgs
    {
        internal FormatTextEventArgs(C1DataColumn column, string value)
        {
            Column = column;
            Value = value;
        }

        public C1DataColumn Column { get; }

        /// <summary>The text to show; starts as the cell value as text.</summary>
        public string Value { get; set; }
    }
}
