// Plain stand-in for the commercial grid C1.Win.C1TrueDBGrid (no vendor code): data columns (what a
// column holds), display columns (how split 0 shows it) and value items (check box / drop-down lists).
using System;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.C1TrueDBGrid
{
    /// <summary>
    /// One grid column. It is bound when DataField names a field of the data source; otherwise it
    /// is unbound and its cells come from the UnboundColumnFetch event.
    /// </summary>
    public class C1DataColumn
    {
        private string _caption = string.Empty;
        private string _dataField = string.Empty;
        private string _numberFormat = string.Empty;
        private string _filterText = string.Empty;
        private Image _filterButtonPicture;

        public C1DataColumn()
        {
            ValueItems = new ValueItems(this);
        }

        internal C1TrueDBGrid Owner { get; set; }

        /// <summary>Heading text.</summary>
        public string Caption
        {
            get { return _caption; }
            set { _caption = value ?? string.Empty; Owner?.OnColumnCaptionChanged(this); }
        }

        /// <summary>Field of the data source shown in this column; empty or unknown = unbound.</summary>
        public string DataField
        {
            get { return _dataField; }
            set { _dataField = value ?? string.Empty; Owner?.OnColumnLayoutChanged(); }
        }

        /// <summary>Starting value of unbound cells.</summary>
        public string DefaultValue { get; set; } = string.Empty;

        /// <summary>
        /// Display format: a .NET format string, a named format ("Short Date", "General Number", ...)
        /// or "FormatText Event", which hands each cell's text to the FormatText event.
        /// </summary>
        public string NumberFormat
        {
            get { return _numberFormat; }
            set { _numberFormat = value ?? string.Empty; Owner?.OnColumnDataChanged(this); }
        }

        /// <summary>Text of this column's cell in the filter bar ("True"/"False"/"" for check box columns).</summary>
        public string FilterText
        {
            get { return _filterText; }
            set
            {
                value = value ?? string.Empty;
                if (_filterText == value) return;
                _filterText = value;
                Owner?.OnFilterTextChanged(this);
            }
        }

        public object Tag { get; set; }

        /// <summary>Value of this column in the current row (during ComboSelect/BeforeColUpdate: the new value).</summary>
        public object Value => Owner?.GetCurrentValue(this);

        /// <summary>Picture drawn on the filter-bar button of a column with FilterButton set.</summary>
        public Image FilterButtonPicture
        {
            get { return _filterButtonPicture; }
            set { _filterButtonPicture = value; Owner?.OnColumnDataChanged(this); }
        }

        public ValueItems ValueItems { get; }
    }

    /// <summary>The grid's columns, in display order.</summary>
    public class C1DataColumnCollection
    {
        private readonly C1TrueDBGrid _grid;
        private readonly List<C1DataColumn> _list = new List<C1DataColumn>();

        internal C1DataColumnCollection(C1TrueDBGrid grid)
        {
            _grid = grid;
        }

        public int Count => _list.Count;

        public C1DataColumn this[int index] => _list[index];

        /// <summary>The column whose DataField (or else Caption) is the name, ignoring case.</summary>
        public C1DataColumn this[string name]
        {
            get
            {
                int i = IndexOfName(name);
                if (i < 0) throw new ArgumentException("No grid column named '" + name + "'.", nameof(name));
                return _list[i];
            }
        }

        /// <summary>Appends the column (hidden until its display column is made visible); returns its index.</summary>
        public int Add(C1DataColumn column)
        {
            Insert(_list.Count, column);
            return _list.IndexOf(column);
        }

        /// <summary>Inserts the column (hidden until its display column is made visible).</summary>
        public void Insert(int index, C1DataColumn column)
        {
            InsertCore(index, column, false);
        }

        public void Clear()
        {
            foreach (C1DataColumn c in _list) c.Owner = null;
            _list.Clear();
            _grid.DisplayColumnList.Clear();
            _grid.OnColumnLayoutChanged();
        }

        internal void InsertCore(int index, C1DataColumn column, bool visible)
        {
            if (column == null) throw new ArgumentNullException(nameof(column));
            if (_list.Contains(column)) throw new ArgumentException("The column is already in the grid.", nameof(column));
            index = Math.Max(0, Math.Min(index, _list.Count));
            column.Owner = _grid;
            _list.Insert(index, column);
            _grid.DisplayColumnList.Insert(index, new C1DisplayColumn(column, visible, _grid.NewColumnWidth));
            _grid.OnColumnLayoutChanged();
        }

        internal int IndexOf(C1DataColumn column) => column == null ? -1 : _list.IndexOf(column);

        internal int IndexOfName(string name)
        {
            if (name == null) return -1;
            int i = _list.FindIndex(c => string.Equals(c.DataField, name, StringComparison.OrdinalIgnoreCase));
            return i >= 0 ? i : _list.FindIndex(c => string.Equals(c.Caption, name, StringComparison.OrdinalIgnoreCase));
        }
    }

    /// <summary>How split 0 shows one column.</summary>
    public class C1DisplayColumn
    {
        private bool _visible;
        private int _width;
        private bool _filterButton;

        internal C1DisplayColumn(C1DataColumn column, bool visible, int width)
        {
            DataColumn = column;
            _visible = visible;
            _width = width;
        }

        public C1DataColumn DataColumn { get; }

        /// <summary>Kept only; the stand-in draws every column with the grid's own style.</summary>
        public Style Style { get; set; }

        /// <summary>Columns added through Columns.Add/Insert start hidden.</summary>
        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; DataColumn.Owner?.OnDisplayColumnChanged(this); }
        }

        /// <summary>Width in pixels.</summary>
        public int Width
        {
            get { return _width; }
            set { _width = value; DataColumn.Owner?.OnDisplayColumnChanged(this); }
        }

        /// <summary>
        /// Puts a button in this column's filter-bar cell: a drop-down of the value items for a
        /// ComboBox column (raising ComboSelect), otherwise a push button (raising FilterButtonClick).
        /// </summary>
        public bool FilterButton
        {
            get { return _filterButton; }
            set { _filterButton = value; DataColumn.Owner?.OnColumnLayoutChanged(); }
        }

        /// <summary>Kept only.</summary>
        public bool ButtonAlways { get; set; }

        internal void SetWidthSilently(int width) => _width = width;
    }

    /// <summary>The display columns of a split, parallel to the grid's Columns.</summary>
    public class C1DisplayColumnCollection
    {
        private readonly List<C1DisplayColumn> _list;

        internal C1DisplayColumnCollection(List<C1DisplayColumn> list)
        {
            _list = list;
        }

        public int Count => _list.Count;

        /// <summary>The display column at the index, or Nothing when there is none.</summary>
        public C1DisplayColumn this[int index] => index >= 0 && index < _list.Count ? _list[index] : null;

        /// <summary>The display column whose DataField (or else Caption) is the name, or Nothing.</summary>
        public C1DisplayColumn this[string name]
        {
            get
            {
                C1DisplayColumn d = _list.Find(x => string.Equals(x.DataColumn.DataField, name, StringComparison.OrdinalIgnoreCase));
                return d ?? _list.Find(x => string.Equals(x.DataColumn.Caption, name, StringComparison.OrdinalIgnoreCase));
            }
        }
    }

    /// <summary>How a column presents its values, and the values of its check box or drop-down.</summary>
    public class ValueItems
    {
        private readonly C1DataColumn _column;
        private PresentationEnum _presentation = PresentationEnum.Normal;
        private bool _translate;
        private int _defaultItem = -1;

        internal ValueItems(C1DataColumn column)
        {
            _column = column;
            Values = new ValueItemCollection(this);
        }

        public PresentationEnum Presentation
        {
            get { return _presentation; }
            set { _presentation = value; _column.Owner?.OnColumnLayoutChanged(); }
        }

        /// <summary>Kept only; a click on a check box cell always flips it.</summary>
        public bool CycleOnClick { get; set; }

        /// <summary>Show the DisplayValue of the value item whose Value equals the cell value.</summary>
        public bool Translate
        {
            get { return _translate; }
            set { _translate = value; Changed(); }
        }

        /// <summary>Index of the value item shown in an empty filter-bar drop-down; -1 = none.</summary>
        public int DefaultItem
        {
            get { return _defaultItem; }
            set { _defaultItem = value; Changed(); }
        }

        public ValueItemCollection Values { get; }

        internal void Changed() => _column.Owner?.OnColumnDataChanged(_column);

        internal ValueItem Find(object value)
        {
            string s = Convert.ToString(value);
            foreach (ValueItem item in Values.Items)
                if (string.Equals(Convert.ToString(item.Value), s, StringComparison.Ordinal)) return item;
            return null;
        }
    }

    public class ValueItemCollection
    {
        private readonly ValueItems _owner;

        internal ValueItemCollection(ValueItems owner)
        {
            _owner = owner;
        }

        internal List<ValueItem> Items { get; } = new List<ValueItem>();

        public void Add(ValueItem item)
        {
            if (item == null) throw new ArgumentNullException(nameof(item));
            Items.Add(item);
            _owner.Changed();
        }

        public void Clear()
        {
            Items.Clear();
            _owner.Changed();
        }
    }

    /// <summary>One entry of a check box or drop-down column: stored Value and shown DisplayValue.</summary>
    public class ValueItem
    {
        public ValueItem() { }

        public object Value { get; set; }
        public object DisplayValue { get; set; }

        internal string Text => Convert.ToString(DisplayValue ?? Value) ?? string.Empty;
    }
}
