// Plain stand-in for the commercial grid C1.Win.C1TrueDBGrid (no vendor code): a small working grid
// built from two System.Windows.Forms.DataGridView controls - one for the column headings and the
// filter bar, one for the data rows - with only the members the suite's code calls.
//
// Rows are the rows of a DataView over the DataSource (a DataTable's DefaultView, a DataView, or the
// first table of a DataSet); row indices everywhere are positions in that view. Cell texts are made
// on demand while painting: bound columns read the row, unbound columns raise UnboundColumnFetch,
// ValueItems translate, NumberFormat formats ("FormatText Event" raises FormatText). Data cells are
// not text-editable: a click flips a check box cell and a combo cell offers its value items, both
// through BeforeColUpdate / AfterColUpdate. The filter bar holds each column's FilterText: text cells
// are typed into, check box columns cycle ""/"True"/"False", ComboBox columns with FilterButton drop
// down their value items (ComboSelect), other FilterButton columns are push buttons
// (FilterButtonClick). The grid never filters rows itself: its owner reads FilterText.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid
{
    public class C1TrueDBGrid : UserControl, ISupportInitialize
    {
        private const string FormatTextEventFormat = "FormatText Event";

        private enum FilterCellKind { Text, Check, Combo, Button }

        private readonly Label _captionLabel = new Label();
        private readonly GridView _header = new GridView();
        private readonly GridView _body = new GridView();
        private readonly ContextMenuStrip _dropDown = new ContextMenuStrip();
        private readonly C1DataColumnCollection _columns;
        private readonly Split _split;
        private readonly SplitCollection _splits;
        private readonly GridStyleCollection _styles = new GridStyleCollection();
        private readonly Dictionary<(DataRow, C1DataColumn), object> _unboundValues = new Dictionary<(DataRow, C1DataColumn), object>();
        private readonly HashSet<(DataRow, C1DataColumn)> _fetching = new HashSet<(DataRow, C1DataColumn)>();

        private object _dataSource;
        private DataView _view;

        private int _initDepth;
        private int _eventDepth;
        private bool _layoutDirty;
        private bool _rowsDirty;
        private bool _syncPosted;
        private bool _syncing;
        private bool _scrollSyncing;
        private bool _typing;

        private bool _filterActive;
        private int _col;
        private int _row = -1;
        private C1DataColumn _pendingColumn;
        private object _pendingValue;
        private KeyPressEventArgs _lastTypedKey;

        private bool _allowUpdate = true;
        private bool _allowSort = true;
        private bool _allowRowSelect = true;
        private bool _alternatingRows;
        private bool _columnHeaders = true;
        private bool _filterBar;
        private bool _recordSelectors = true;
        private RowSizingEnum _allowRowSizing = RowSizingEnum.None;
        private MarqueeEnum _marqueeStyle = MarqueeEnum.DottedCellBorder;
        private string _caption = string.Empty;
        private int _captionHeight = 18;
        private int _rowHeight = 18;
        private int _recordSelectorWidth = 17;
        private int _defColWidth;

        public C1TrueDBGrid()
        {
            DisplayColumnList = new List<C1DisplayColumn>();
            _columns = new C1DataColumnCollection(this);
            _split = new Split(this, DisplayColumnList);
            _splits = new SplitCollection(_split);

            SetUpView(_header);
            SetUpView(_body);

            _header.Dock = DockStyle.Top;
            _header.ScrollBars = ScrollBars.None;
            _header.EditMode = DataGridViewEditMode.EditOnEnter;
            _header.DefaultCellStyle.SelectionBackColor = SystemColors.Window;
            _header.DefaultCellStyle.SelectionForeColor = SystemColors.WindowText;
            _header.DefaultCellStyle.BackColor = SystemColors.Info;
            _header.Visible = false;
            _body.Dock = DockStyle.Fill;
            _body.EditMode = DataGridViewEditMode.EditProgrammatically;

            _captionLabel.Dock = DockStyle.Top;
            _captionLabel.TextAlign = ContentAlignment.MiddleCenter;
            _captionLabel.BackColor = SystemColors.Control;
            _captionLabel.Visible = false;

            // Docking goes from the back of the z-order: caption on top, filter bar below it, rows fill the rest.
            Controls.Add(_body);
            Controls.Add(_header);
            Controls.Add(_captionLabel);

            _body.CellFormatting += (s, e) => Guarded(() => Body_CellFormatting(e));
            _body.CellPainting += (s, e) => Guarded(() => Body_CellPainting(e));
            _body.CellMouseDown += (s, e) => _filterActive = false;
            _body.CellClick += (s, e) => Guarded(() => Body_CellClick(e));
            _body.KeyDown += (s, e) => Guarded(() => Body_KeyDown(e));
            _body.CurrentCellChanged += (s, e) => Guarded(() => View_CurrentCellChanged(_body));
            _body.Enter += (s, e) => { _filterActive = false; if (_body.CurrentCell != null) _col = _body.CurrentCell.ColumnIndex; };
            _body.Scroll += (s, e) => { if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll) SyncHorizontalScroll(_body, _header); };
            _body.Paint += (s, e) => SyncHorizontalScroll(_body, _header); // scrolling in code raises no Scroll event
            _body.DialogKey = k => GuardedKey(() => View_DialogKey(_body, k));

            _header.CellPainting += (s, e) => Guarded(() => Header_CellPainting(e));
            _header.CellMouseDown += (s, e) => { if (e.RowIndex >= 0) _filterActive = true; };
            _header.CellClick += (s, e) => Guarded(() => Header_CellClick(e));
            _header.KeyDown += (s, e) => Guarded(() => Header_KeyDown(e));
            _header.CurrentCellChanged += (s, e) => Guarded(() => View_CurrentCellChanged(_header));
            _header.Enter += (s, e) => { _filterActive = true; if (_header.CurrentCell != null) _col = _header.CurrentCell.ColumnIndex; };
            _header.EditingControlShowing += Header_EditingControlShowing;
            _header.CellEndEdit += (s, e) => Guarded(() => Header_CellEndEdit(e));
            _header.Scroll += (s, e) => { if (e.ScrollOrientation == ScrollOrientation.HorizontalScroll) SyncHorizontalScroll(_header, _body); };
            _header.DialogKey = k => GuardedKey(() => View_DialogKey(_header, k));

            foreach (GridView view in new[] { _header, _body })
            {
                GridView v = view;
                v.ColumnHeaderMouseClick += (s, e) => Guarded(() => View_ColumnHeaderMouseClick(v, e));
                v.ColumnWidthChanged += (s, e) => View_ColumnWidthChanged(v, e);
                v.MouseDown += (s, e) => Guarded(() => OnMouseDown(Shift(e, v)));
                v.MouseUp += (s, e) => Guarded(() => OnMouseUp(Shift(e, v)));
                v.KeyPress += (s, e) =>
                {
                    // A character typed on a filter text cell goes on to its editing box, which reports it.
                    if (v == _header && v.CurrentCell != null && !v.CurrentCell.ReadOnly) return;
                    Guarded(() => RaiseTypedKey(e));
                };
            }
            _captionLabel.MouseDown += (s, e) => Guarded(() => OnMouseDown(Shift(e, _captionLabel)));

            BorderStyle = BorderStyle.Fixed3D;
            BackColor = SystemColors.Window;
            Size = new Size(240, 150);
            ApplyChrome();
        }

        #region Events

        /// <summary>Asks for the value of an unbound cell (painting, Item(row, col), Column.Value).</summary>
        public event UnboundColumnFetchEventHandler UnboundColumnFetch;

        /// <summary>A user edit (check box flip, drop-down choice) of a data cell is about to be stored.</summary>
        public event BeforeColUpdateEventHandler BeforeColUpdate;

        /// <summary>A user edit of a data cell was stored.</summary>
        public event ColEventHandler AfterColUpdate;

        /// <summary>The current cell moved (in the data rows or in the filter bar).</summary>
        public event RowColChangeEventHandler RowColChange;

        /// <summary>A value item was chosen in a drop-down (data cell or filter bar).</summary>
        public event ColEventHandler ComboSelect;

        /// <summary>The user changed a filter-bar cell (typing, check box click).</summary>
        public event EventHandler FilterChange;

        /// <summary>The push button of a FilterButton column in the filter bar was clicked.</summary>
        public event ColEventHandler FilterButtonClick;

        /// <summary>Formats a cell of a column whose NumberFormat is "FormatText Event".</summary>
        public event FormatTextEventHandler FormatText;

        #endregion

        #region Data

        /// <summary>A DataTable, DataView or DataSet (first table), or Nothing. Setting it makes one visible column per field.</summary>
        public object DataSource
        {
            get { return _dataSource; }
            set
            {
                DataView view = ViewOf(value);
                if (_view != null) _view.ListChanged -= View_ListChanged;
                _dataSource = value;
                _view = view;
                _unboundValues.Clear();
                if (_view != null)
                {
                    _view.ListChanged += View_ListChanged;
                    GenerateColumns();
                }
                _row = DataRowCount > 0 ? 0 : -1;
                _rowsDirty = true;
                OnColumnLayoutChanged();
            }
        }

        /// <summary>Shows the data source again and fetches unbound cells anew; False also rebuilds the columns from the fields.</summary>
        public void Rebind(bool holdFields)
        {
            if (!holdFields && _view != null) GenerateColumns();
            _rowsDirty = true;
            _body.Invalidate();
            RequestSync();
        }

        public C1DataColumnCollection Columns => _columns;

        public SplitCollection Splits => _splits;

        public GridStyleCollection Styles => _styles;

        /// <summary>The row at the index (position in the grid's row order); index it by field name.</summary>
        public DataRowView this[int row]
        {
            get
            {
                if (_view == null) throw new InvalidOperationException("The grid has no data source.");
                return _view[row];
            }
        }

        /// <summary>Value of a cell; the column is found by DataField or Caption, else a field of the data source.</summary>
        public object this[int row, string column]
        {
            get
            {
                int i = _columns.IndexOfName(column);
                if (i >= 0) return this[row, i];
                if (_view != null && _view.Table.Columns.Contains(column)) return _view[row][column];
                throw new ArgumentException("No grid column named '" + column + "'.", nameof(column));
            }
        }

        /// <summary>Value of a cell (unbound cells: through UnboundColumnFetch). Setting stores it without events.</summary>
        public object this[int row, int col]
        {
            get { return GetCellValue(row, col) ?? string.Empty; }
            set
            {
                SetCellValue(row, col, value);
                _body.Invalidate();
            }
        }

        /// <summary>Index of the current data row, or -1 when there is none.</summary>
        public int Bookmark
        {
            get { return DataRowCount == 0 ? -1 : Math.Max(-1, Math.Min(_row, DataRowCount - 1)); }
            set
            {
                EnsureSynced();
                int count = DataRowCount;
                if (count == 0) { _row = -1; return; }
                if (value < 0 || value >= count) throw new ArgumentOutOfRangeException(nameof(value));
                _row = value;
                if (!_layoutDirty && !_rowsDirty) MoveBodyCurrentCell();
            }
        }

        /// <summary>Index of the current column (in the filter bar while FilterActive).</summary>
        public int Col
        {
            get { return _col; }
            set
            {
                EnsureSynced();
                if (_columns.Count == 0) { _col = 0; return; }
                _col = Math.Max(0, Math.Min(value, _columns.Count - 1));
                GridView view = FilterActive ? _header : _body;
                int row = view == _header ? 0 : _row;
                if (row < 0 || row >= view.Rows.Count || _col >= view.Columns.Count || !view.Columns[_col].Visible) return;
                DataGridViewCell cell = view.Rows[row].Cells[_col];
                if (view.CurrentCell != cell) view.CurrentCell = cell;
            }
        }

        /// <summary>True while the user works in the filter bar.</summary>
        public bool FilterActive => _filterActive && _filterBar;

        /// <summary>Whether the current cell is being edited; setting True starts typing in a filter-bar text cell.</summary>
        public bool EditActive
        {
            get { return (FilterActive ? _header : _body).IsCurrentCellInEditMode; }
            set
            {
                GridView view = FilterActive ? _header : _body;
                if (!value) { view.EndEdit(); return; }
                if (view.CurrentCell != null && !view.CurrentCell.ReadOnly) view.BeginEdit(true);
            }
        }

        /// <summary>The data cell under a point of this control; False outside the data rows.</summary>
        public bool CellContaining(int x, int y, out int rowAt, out int colAt)
        {
            EnsureSynced();
            rowAt = -1;
            colAt = -1;
            if (!_body.Visible) return false;
            DataGridView.HitTestInfo hit = _body.HitTest(x - _body.Left, y - _body.Top);
            if (hit.Type != DataGridViewHitTestType.Cell || hit.RowIndex < 0 || hit.ColumnIndex < 0) return false;
            rowAt = hit.RowIndex;
            colAt = hit.ColumnIndex;
            return true;
        }

        #endregion

        #region Appearance and behaviour properties

        public bool AllowAddNew { get; set; }
        public bool AllowArrows { get; set; } = true;
        public bool AllowColMove { get; set; }
        public bool AllowColSelect { get; set; }
        public bool AllowDelete { get; set; }
        public bool AllowDrag { get; set; }
        /// <summary>Kept only: the grid never filters rows itself.</summary>
        public bool AllowFilter { get; set; } = true;
        public bool AllowHorizontalSplit { get; set; }
        public bool AllowUpdateOnBlur { get; set; } = true;
        public bool AllowVerticalSplit { get; set; }
        public bool ColumnFooters { get; set; }
        public bool EditDropDown { get; set; } = true;
        public bool EmptyRows { get; set; }
        public bool ExtendRightColumn { get; set; }
        public bool FetchRowStyles { get; set; }
        public bool GroupByAreaVisible { get; set; }
        public bool ScrollTips { get; set; }
        public bool ScrollTrack { get; set; } = true;
        public bool SpringMode { get; set; }
        public bool TabAcrossSplits { get; set; }
        public bool WrapCellPointer { get; set; }
        public string GroupByCaption { get; set; }
        /// <summary>Kept only (the stand-in does not read a saved layout).</summary>
        public string PropBag { get; set; }
        public int CellTipsDelay { get; set; }
        public int CellTipsWidth { get; set; }
        public int LinesPerRow { get; set; } = 1;
        public int ViewCaptionWidth { get; set; }
        public int ViewColumnWidth { get; set; }
        public C1TrueDBGrid ChildGrid { get; set; }
        public Color CollapseColor { get; set; }
        public Color ExpandColor { get; set; }
        public Color RowSubDividerColor { get; set; }
        public DirectionAfterEnterEnum DirectionAfterEnter { get; set; } = DirectionAfterEnterEnum.MoveDown;
        public ExposeCellModeEnum ExposeCellMode { get; set; }
        public FlatModeEnum FlatStyle { get; set; }
        public TabActionEnum TabAction { get; set; } = TabActionEnum.ControlNavigation;
        public Image PictureAddnewRow { get; set; }
        public Image PictureCurrentRow { get; set; }
        public Image PictureFilterBar { get; set; }
        public Image PictureFooterRow { get; set; }
        public Image PictureHeaderRow { get; set; }
        public Image PictureModifiedRow { get; set; }
        public Image PictureStandardRow { get; set; }
        public List<Image> Images { get; } = new List<Image>();
        public PreviewInfo PreviewInfo { get; } = new PreviewInfo();
        public PrintInfo PrintInfo { get; } = new PrintInfo();
        public GridLines RowDivider { get; } = new GridLines();

        /// <summary>Whether a check box flip or drop-down choice in a data cell is allowed.</summary>
        public bool AllowUpdate
        {
            get { return _allowUpdate; }
            set { _allowUpdate = value; _body.Invalidate(); }
        }

        /// <summary>A click on a column heading sorts the rows by that bound column.</summary>
        public bool AllowSort
        {
            get { return _allowSort; }
            set { _allowSort = value; OnColumnLayoutChanged(); }
        }

        /// <summary>A click on a record selector selects the whole row.</summary>
        public bool AllowRowSelect
        {
            get { return _allowRowSelect; }
            set { _allowRowSelect = value; ApplyChrome(); }
        }

        public RowSizingEnum AllowRowSizing
        {
            get { return _allowRowSizing; }
            set { _allowRowSizing = value; ApplyChrome(); }
        }

        public bool AlternatingRows
        {
            get { return _alternatingRows; }
            set { _alternatingRows = value; ApplyChrome(); }
        }

        public bool ColumnHeaders
        {
            get { return _columnHeaders; }
            set { _columnHeaders = value; ApplyChrome(); }
        }

        /// <summary>Shows the filter bar row under the column headings.</summary>
        public bool FilterBar
        {
            get { return _filterBar; }
            set { _filterBar = value; ApplyChrome(); }
        }

        public bool RecordSelectors
        {
            get { return _recordSelectors; }
            set { _recordSelectors = value; ApplyChrome(); }
        }

        public MarqueeEnum MarqueeStyle
        {
            get { return _marqueeStyle; }
            set { _marqueeStyle = value; ApplyChrome(); }
        }

        /// <summary>Text of the caption bar above the grid; empty hides the bar.</summary>
        public string Caption
        {
            get { return _caption; }
            set { _caption = value ?? string.Empty; ApplyChrome(); }
        }

        public int CaptionHeight
        {
            get { return _captionHeight; }
            set { _captionHeight = value; ApplyChrome(); }
        }

        public int RowHeight
        {
            get { return _rowHeight; }
            set { _rowHeight = value; ApplyChrome(); _rowsDirty = true; RequestSync(); }
        }

        public int RecordSelectorWidth
        {
            get { return _recordSelectorWidth; }
            set { _recordSelectorWidth = value; ApplyChrome(); }
        }

        /// <summary>Width of new columns; 0 or less means 100 pixels.</summary>
        public int DefColWidth
        {
            get { return _defColWidth; }
            set { _defColWidth = value; }
        }

        #endregion

        #region ISupportInitialize

        public void BeginInit()
        {
            _initDepth++;
        }

        public void EndInit()
        {
            if (_initDepth > 0) _initDepth--;
            if (_initDepth == 0)
            {
                ApplyChrome();
                RequestSync();
            }
        }

        #endregion

        #region Internals used by the column classes

        internal List<C1DisplayColumn> DisplayColumnList { get; }

        internal int NewColumnWidth => _defColWidth > 0 ? _defColWidth : 100;

        internal int DataRowCount => _view?.Count ?? 0;

        internal void OnColumnLayoutChanged()
        {
            _layoutDirty = true;
            RequestSync();
        }

        internal void OnColumnCaptionChanged(C1DataColumn column)
        {
            int i = _columns.IndexOf(column);
            if (!InSync(i)) return;
            _header.Columns[i].HeaderText = column.Caption;
            _body.Columns[i].HeaderText = column.Caption;
        }

        internal void OnColumnDataChanged(C1DataColumn column)
        {
            int i = _columns.IndexOf(column);
            if (InSync(i)) UpdateFilterCell(i);
            _body.Invalidate();
        }

        internal void OnDisplayColumnChanged(C1DisplayColumn display)
        {
            int i = DisplayColumnList.IndexOf(display);
            if (!InSync(i) || _eventDepth > 0)
            {
                OnColumnLayoutChanged();
                return;
            }
            _syncing = true;
            try
            {
                foreach (GridView view in new[] { _header, _body })
                {
                    view.Columns[i].Width = Math.Max(view.Columns[i].MinimumWidth, display.Width);
                    view.Columns[i].Visible = display.Visible;
                }
            }
            finally
            {
                _syncing = false;
            }
        }

        internal void OnFilterTextChanged(C1DataColumn column)
        {
            if (_typing) return;
            int i = _columns.IndexOf(column);
            if (InSync(i)) UpdateFilterCell(i);
        }

        internal object GetCurrentValue(C1DataColumn column)
        {
            if (ReferenceEquals(column, _pendingColumn)) return _pendingValue;
            int i = _columns.IndexOf(column);
            int row = Bookmark;
            if (i < 0 || row < 0) return null;
            object value = GetCellValue(row, i);
            return value is DBNull ? null : value;
        }

        internal void ApplyChrome()
        {
            _captionLabel.Text = _caption;
            _captionLabel.Height = Math.Max(1, _captionHeight);
            _captionLabel.Visible = _caption.Length > 0;

            int headingHeight = Math.Max(4, Math.Min(32768, _split.ColumnCaptionHeight));
            int rowHeight = Math.Max(3, Math.Min(65536, _rowHeight));
            _header.Visible = _filterBar;
            _header.ColumnHeadersHeight = headingHeight;
            _body.ColumnHeadersHeight = headingHeight;
            _header.ColumnHeadersVisible = _columnHeaders;
            bool bodyHeadings = _columnHeaders && !_filterBar;
            if (_body.ColumnHeadersVisible != bodyHeadings)
            {
                _body.ColumnHeadersVisible = bodyHeadings;
                _rowsDirty = true;
                RequestSync();
            }
            _header.RowTemplate.Height = rowHeight;
            if (_header.Rows.Count > 0) _header.Rows[0].Height = FirstRowHeight(_header, rowHeight);
            _header.Height = (_columnHeaders ? headingHeight : 0) + FirstRowHeight(_header, rowHeight) + 1;

            _header.RowHeadersVisible = _recordSelectors;
            _body.RowHeadersVisible = _recordSelectors;
            int selectorWidth = Math.Max(4, _recordSelectorWidth);
            _header.RowHeadersWidth = selectorWidth;
            _body.RowHeadersWidth = selectorWidth;

            _body.AlternatingRowsDefaultCellStyle.BackColor = _alternatingRows ? Color.FromArgb(238, 243, 250) : Color.Empty;
            _body.AllowUserToResizeRows = _allowRowSizing != RowSizingEnum.None;
            _body.SelectionMode = _marqueeStyle == MarqueeEnum.HighlightRow ? DataGridViewSelectionMode.FullRowSelect
                : _allowRowSelect ? DataGridViewSelectionMode.RowHeaderSelect : DataGridViewSelectionMode.CellSelect;
        }

        #endregion

        #region Control overrides

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (_layoutDirty || _rowsDirty) RequestSync();
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            _body.BackgroundColor = BackColor;
            _header.BackgroundColor = BackColor;
        }

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (ActiveControl == null) ActiveControl = _body;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (_view != null) _view.ListChanged -= View_ListChanged;
                _dropDown.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Cell values and texts

        private static DataView ViewOf(object source)
        {
            switch (source)
            {
                case null: return null;
                case DataView view: return view;
                case DataTable table: return table.DefaultView;
                case DataSet set: return set.Tables.Count > 0 ? set.Tables[0].DefaultView : null;
                default: throw new ArgumentException("The grid binds a DataTable, DataView or DataSet.", nameof(source));
            }
        }

        private void GenerateColumns()
        {
            _columns.Clear();
            foreach (DataColumn field in _view.Table.Columns)
            {
                var column = new C1DataColumn { Caption = field.ColumnName, DataField = field.ColumnName };
                if (field.DataType == typeof(bool)) column.ValueItems.Presentation = PresentationEnum.CheckBox;
                _columns.InsertCore(_columns.Count, column, true);
            }
        }

        private bool IsBound(C1DataColumn column)
        {
            return column.DataField.Length > 0 && _view != null && _view.Table.Columns.Contains(column.DataField);
        }

        private object GetCellValue(int row, int col)
        {
            if (_view == null || row < 0 || row >= _view.Count) throw new ArgumentOutOfRangeException(nameof(row));
            C1DataColumn column = _columns[col];
            DataRowView rowView = _view[row];
            if (IsBound(column)) return rowView[column.DataField];

            var key = (rowView.Row, column);
            if (!_unboundValues.TryGetValue(key, out object value))
                value = column.DefaultValue.Length > 0 ? column.DefaultValue : null;
            if (UnboundColumnFetch == null || !_fetching.Add(key)) return value;
            try
            {
                var e = new UnboundColumnFetchEventArgs(row, value);
                UnboundColumnFetch(this, e);
                return e.Value;
            }
            finally
            {
                _fetching.Remove(key);
            }
        }

        private void SetCellValue(int row, int col, object value)
        {
            if (_view == null || row < 0 || row >= _view.Count) throw new ArgumentOutOfRangeException(nameof(row));
            C1DataColumn column = _columns[col];
            DataRow dataRow = _view[row].Row;
            if (!IsBound(column))
            {
                _unboundValues[(dataRow, column)] = value;
                return;
            }
            DataColumn field = _view.Table.Columns[column.DataField];
            if (value == null || value is DBNull) dataRow[field] = DBNull.Value;
            else if (field.DataType.IsInstanceOfType(value)) dataRow[field] = value;
            else if (field.DataType == typeof(bool)) dataRow[field] = IsTrue(Convert.ToString(value, CultureInfo.InvariantCulture));
            else dataRow[field] = Convert.ChangeType(value, field.DataType, CultureInfo.CurrentCulture);
        }

        /// <summary>The text a data cell shows (check box columns: "1" or "0").</summary>
        private string CellText(int row, int col)
        {
            if (_view == null || row < 0 || row >= _view.Count || col < 0 || col >= _columns.Count) return string.Empty;
            C1DataColumn column = _columns[col];
            object shown = GetCellValue(row, col);
            if (column.ValueItems.Translate)
            {
                ValueItem item = column.ValueItems.Find(shown);
                if (item != null) shown = item.DisplayValue;
            }

            string text;
            if (shown == null || shown is DBNull || (shown is string s && s.Length == 0))
            {
                text = string.Empty; // an empty cell stays empty: FormatText is not asked
            }
            else if (column.NumberFormat == FormatTextEventFormat)
            {
                var e = new FormatTextEventArgs(column, Convert.ToString(shown, CultureInfo.CurrentCulture));
                FormatText?.Invoke(this, e);
                text = e.Value ?? string.Empty;
            }
            else
            {
                text = Format(shown, column.NumberFormat);
            }

            if (column.ValueItems.Presentation == PresentationEnum.CheckBox) return IsTrue(text) ? "1" : "0";
            return text;
        }

        private static readonly Dictionary<string, string> NamedFormats = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "Short Date", "d" }, { "Long Date", "D" }, { "General Date", "G" }, { "Medium Date", "dd-MMM-yy" },
            { "Short Time", "t" }, { "Long Time", "T" }, { "Medium Time", "hh:mm tt" },
            { "General Number", "G" }, { "Currency", "C" }, { "Fixed", "F2" }, { "Standard", "N2" },
            { "Percent", "P2" }, { "Scientific", "E2" },
        };

        private static string Format(object value, string format)
        {
            CultureInfo culture = CultureInfo.CurrentCulture;
            if (format.Length == 0) return value is IFormattable plain ? plain.ToString(null, culture) : value.ToString();

            if (NamedFormats.TryGetValue(format, out string mapped)) format = mapped;
            if (value is string s)
            {
                if (IsDateFormat(format) && (DateTime.TryParse(s, culture, DateTimeStyles.None, out DateTime date)
                                             || DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out date)))
                    value = date;
                else if (decimal.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out decimal number))
                    value = number;
            }
            if (value is IFormattable formattable)
            {
                try { return formattable.ToString(format, culture); }
                catch (FormatException) { }
            }
            return value.ToString();
        }

        private static bool IsDateFormat(string format)
        {
            if (format.Length == 1) return "dDfFgGtTMmYysuU".IndexOf(format[0]) >= 0;
            return format.Contains("yy") || format.Contains("dd") || format.Contains("MM") || format.Contains("HH") || format.Contains("hh");
        }

        private static bool IsTrue(string text)
        {
            switch ((text ?? string.Empty).Trim().ToLowerInvariant())
            {
                case "1": case "-1": case "true": case "j": case "ja": case "y": case "yes": case "on": return true;
                default: return false;
            }
        }

        private object CheckValue(C1DataColumn column, bool isChecked)
        {
            if (IsBound(column))
            {
                Type type = _view.Table.Columns[column.DataField].DataType;
                if (type == typeof(bool)) return isChecked;
                if ((type.IsPrimitive && type != typeof(char)) || type == typeof(decimal)) return Convert.ChangeType(isChecked ? 1 : 0, type, CultureInfo.InvariantCulture);
            }
            return isChecked ? "1" : "0";
        }

        #endregion

        #region Synchronising the two views with the columns and rows

        private bool InSync(int index)
        {
            return index >= 0 && !_layoutDirty && index < _body.Columns.Count && index < _header.Columns.Count;
        }

        private void RequestSync()
        {
            if (_initDepth > 0 || _eventDepth > 0 || _syncPosted || !IsHandleCreated) return;
            _syncPosted = true;
            BeginInvoke(new MethodInvoker(SyncNow));
        }

        private void EnsureSynced()
        {
            if (_eventDepth == 0 && _initDepth == 0) SyncNow();
        }

        private void SyncNow()
        {
            _syncPosted = false;
            if (_initDepth > 0 || _syncing || (!_layoutDirty && !_rowsDirty)) return;
            if (_eventDepth > 0) return; // picked up again when the running event ends
            _syncing = true;
            try
            {
                bool rebuild = _layoutDirty;
                _layoutDirty = false;
                _rowsDirty = false;
                if (rebuild) RebuildColumns();
                SyncRows(rebuild);
                RestoreCurrentCells();
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            finally
            {
                _syncing = false;
            }
        }

        private void RebuildColumns()
        {
            if (_header.IsCurrentCellInEditMode) _header.EndEdit();
            _header.Rows.Clear();
            _body.Rows.Clear();
            _header.Columns.Clear();
            _body.Columns.Clear();

            string sortField = SortedField(out bool descending);
            for (int i = 0; i < _columns.Count; i++)
            {
                C1DataColumn column = _columns[i];
                C1DisplayColumn display = DisplayColumnList[i];
                FilterCellKind kind = KindOf(column, display);
                foreach (GridView view in new[] { _header, _body })
                {
                    var dgvColumn = new DataGridViewTextBoxColumn
                    {
                        Tag = column,
                        HeaderText = column.Caption,
                        MinimumWidth = 2,
                        SortMode = _allowSort && IsBound(column) ? DataGridViewColumnSortMode.Programmatic : DataGridViewColumnSortMode.NotSortable,
                        ReadOnly = view == _body || kind != FilterCellKind.Text,
                    };
                    dgvColumn.Width = Math.Max(2, display.Width);
                    dgvColumn.Visible = display.Visible;
                    view.Columns.Add(dgvColumn);
                    if (sortField != null && IsBound(column) && string.Equals(column.DataField, sortField, StringComparison.OrdinalIgnoreCase))
                        dgvColumn.HeaderCell.SortGlyphDirection = descending ? SortOrder.Descending : SortOrder.Ascending;
                }
            }
            if (_columns.Count > 0)
            {
                _header.Rows.Add();
                for (int i = 0; i < _columns.Count; i++) UpdateFilterCell(i);
            }
            ApplyChrome();
        }

        private void SyncRows(bool force)
        {
            int count = _body.Columns.Count == 0 ? 0 : DataRowCount;
            int rowHeight = Math.Max(3, Math.Min(65536, _rowHeight));
            if (force || _body.Rows.Count != count || _body.RowTemplate.Height != rowHeight)
            {
                int first = _body.Rows.Count > 0 ? _body.FirstDisplayedScrollingRowIndex : -1;
                _body.Rows.Clear();
                _body.RowTemplate.Height = rowHeight;
                if (count > 0)
                {
                    _body.Rows.Add(count);
                    if (first > 0 && first < count) _body.FirstDisplayedScrollingRowIndex = first;
                }
            }
            if (count > 0 && _body.Rows[0].Height != FirstRowHeight(_body, rowHeight)) _body.Rows[0].Height = FirstRowHeight(_body, rowHeight);
            _body.Invalidate();
        }

        /// <summary>
        /// Without headings the first row also draws a top border; Mono then leaves out the text of
        /// a low first row, so that row gets two pixels more.
        /// </summary>
        private static int FirstRowHeight(DataGridView view, int rowHeight)
        {
            return view.ColumnHeadersVisible ? rowHeight : rowHeight + 2;
        }

        private void RestoreCurrentCells()
        {
            int count = DataRowCount;
            _row = count == 0 ? -1 : Math.Max(0, Math.Min(_row, count - 1));
            if (_columns.Count > 0) _col = Math.Max(0, Math.Min(_col, _columns.Count - 1));
            if (_row >= 0 && _row < _body.Rows.Count) MoveBodyCurrentCell();
            if (_filterActive && _header.Rows.Count > 0)
            {
                int c = VisibleColumnNear(_header, _col);
                if (c >= 0) _header.CurrentCell = _header.Rows[0].Cells[c];
            }
        }

        private void MoveBodyCurrentCell()
        {
            if (_row < 0 || _row >= _body.Rows.Count) return;
            int c = _body.CurrentCell != null && _body.CurrentCell.Visible ? _body.CurrentCell.ColumnIndex : VisibleColumnNear(_body, _col);
            if (c < 0) return;
            DataGridViewCell cell = _body.Rows[_row].Cells[c];
            if (_body.CurrentCell != cell) _body.CurrentCell = cell;
        }

        private static int VisibleColumnNear(DataGridView view, int col)
        {
            if (col >= 0 && col < view.Columns.Count && view.Columns[col].Visible) return col;
            DataGridViewColumn first = view.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
            return first?.Index ?? -1;
        }

        private void View_ListChanged(object sender, ListChangedEventArgs e)
        {
            _rowsDirty = true;
            _body.Invalidate();
            RequestSync();
        }

        private string SortedField(out bool descending)
        {
            descending = false;
            string sort = _view?.Sort;
            if (string.IsNullOrEmpty(sort) || sort.Contains(",")) return null;
            sort = sort.Trim();
            if (sort.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase)) { descending = true; sort = sort.Substring(0, sort.Length - 5); }
            else if (sort.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase)) sort = sort.Substring(0, sort.Length - 4);
            return sort.Trim().TrimStart('[').TrimEnd(']').Replace("\\]", "]");
        }

        private void SyncHorizontalScroll(DataGridView from, DataGridView to)
        {
            if (_scrollSyncing || !_header.Visible) return;
            _scrollSyncing = true;
            try
            {
                if (to.HorizontalScrollingOffset != from.HorizontalScrollingOffset)
                    to.HorizontalScrollingOffset = from.HorizontalScrollingOffset;
            }
            catch (Exception)
            {
                try
                {
                    if (from.FirstDisplayedScrollingColumnIndex >= 0) to.FirstDisplayedScrollingColumnIndex = from.FirstDisplayedScrollingColumnIndex;
                }
                catch (Exception ex) { Trace.WriteLine(ex); }
            }
            finally
            {
                _scrollSyncing = false;
            }
        }

        private void View_ColumnWidthChanged(GridView source, DataGridViewColumnEventArgs e)
        {
            if (_syncing) return;
            var column = e.Column.Tag as C1DataColumn;
            int i = _columns.IndexOf(column);
            if (!InSync(i)) return;
            DisplayColumnList[i].SetWidthSilently(e.Column.Width);
            GridView other = source == _header ? _body : _header;
            _syncing = true;
            try { other.Columns[i].Width = e.Column.Width; }
            finally { _syncing = false; }
        }

        #endregion

        #region Event plumbing

        /// <summary>
        /// Runs a reaction to a view event. Column or row changes asked for meanwhile are applied
        /// after the event (a DataGridView must not be rebuilt from inside its own events).
        /// </summary>
        private void Guarded(Action action)
        {
            _eventDepth++;
            try
            {
                action();
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            finally
            {
                _eventDepth--;
                if (_eventDepth == 0 && (_layoutDirty || _rowsDirty)) RequestSync();
            }
        }

        private bool GuardedKey(Func<bool> action)
        {
            bool result = false;
            Guarded(() => { result = action(); });
            return result;
        }

        private MouseEventArgs Shift(MouseEventArgs e, Control from)
        {
            return new MouseEventArgs(e.Button, e.Clicks, e.X + from.Left, e.Y + from.Top, e.Delta);
        }

        private int ColumnIndexOf(DataGridView view, int viewColumn)
        {
            if (viewColumn < 0 || viewColumn >= view.Columns.Count) return -1;
            return _columns.IndexOf(view.Columns[viewColumn].Tag as C1DataColumn);
        }

        private C1DisplayColumn DisplayOf(int index) => DisplayColumnList[index];

        private void View_CurrentCellChanged(GridView view)
        {
            if (_syncing || view.CurrentCell == null) return;
            if (view == _body) _row = view.CurrentCell.RowIndex;
            else SyncHorizontalScroll(_header, _body);
            bool active = view == _header ? _filterActive : !_filterActive;
            if (active) _col = view.CurrentCell.ColumnIndex;
            RowColChange?.Invoke(this, new RowColChangeEventArgs());
        }

        private bool View_DialogKey(GridView view, Keys keyData)
        {
            Keys key = keyData & Keys.KeyCode;
            if ((keyData & (Keys.Control | Keys.Alt)) != 0) return false;

            if (key == Keys.Enter)
            {
                if (view == _header) _header.EndEdit();
                OnKeyPress(new KeyPressEventArgs('\r'));
                if (view == _body && _row >= 0)
                {
                    if (DirectionAfterEnter == DirectionAfterEnterEnum.MoveDown && _row + 1 < DataRowCount) Bookmark = _row + 1;
                    else if (DirectionAfterEnter == DirectionAfterEnterEnum.MoveRight) MoveToNextColumn(view, false);
                }
                return true;
            }

            if (key == Keys.Tab)
            {
                bool back = (keyData & Keys.Shift) != 0;
                int before = _col;
                var e = new KeyPressEventArgs('\t');
                OnKeyPress(e);
                if (e.Handled || _col != before) return true;
                if (TabAction == TabActionEnum.ColumnNavigation && MoveToNextColumn(view, back)) return true;
                Parent?.SelectNextControl(this, !back, true, true, true);
                return true;
            }
            return false;
        }

        private bool MoveToNextColumn(GridView view, bool back)
        {
            if (view.CurrentCell == null) return false;
            int row = view.CurrentCell.RowIndex;
            for (int c = view.CurrentCell.ColumnIndex + (back ? -1 : 1); c >= 0 && c < view.Columns.Count; c += back ? -1 : 1)
            {
                if (!view.Columns[c].Visible) continue;
                view.CurrentCell = view.Rows[row].Cells[c];
                return true;
            }
            return false;
        }

        private void View_ColumnHeaderMouseClick(GridView source, DataGridViewCellMouseEventArgs e)
        {
            if (!_allowSort || e.Button != MouseButtons.Left || _view == null) return;
            int i = ColumnIndexOf(source, e.ColumnIndex);
            if (i < 0 || !IsBound(_columns[i])) return;
            string field = _columns[i].DataField;
            string sorted = SortedField(out bool descending);
            bool nowDescending = string.Equals(sorted, field, StringComparison.OrdinalIgnoreCase) && !descending;
            _view.Sort = "[" + field.Replace("]", "\\]") + "]" + (nowDescending ? " DESC" : " ASC");
            foreach (GridView view in new[] { _header, _body })
                for (int c = 0; c < view.Columns.Count; c++)
                    view.Columns[c].HeaderCell.SortGlyphDirection = c == e.ColumnIndex
                        ? (nowDescending ? SortOrder.Descending : SortOrder.Ascending) : SortOrder.None;
            _body.Invalidate();
        }

        private void ShowDropDown(GridView view, int viewColumn, int row, C1DataColumn column, Action<ValueItem> target)
        {
            _dropDown.Items.Clear();
            foreach (ValueItem item in column.ValueItems.Values.Items)
            {
                ValueItem chosen = item;
                string text = column.ValueItems.Translate || item.DisplayValue != null ? item.Text : Convert.ToString(item.Value);
                var menuItem = new ToolStripMenuItem(text.Length == 0 ? " " : text) { Tag = item };
                menuItem.Click += (s, e) => Guarded(() => target(chosen));
                _dropDown.Items.Add(menuItem);
            }
            if (_dropDown.Items.Count == 0) return;
            Rectangle cell = view.GetCellDisplayRectangle(viewColumn, row, false);
            _dropDown.MinimumSize = new Size(cell.Width, 0);
            _dropDown.Show(view, new Point(cell.Left, cell.Bottom));
        }

        #endregion

        #region Data rows

        private void Body_CellFormatting(DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            int i = ColumnIndexOf(_body, e.ColumnIndex);
            e.Value = i < 0 ? string.Empty : CellText(e.RowIndex, i);
            e.FormattingApplied = true;
        }

        private void Body_CellPainting(DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            int i = ColumnIndexOf(_body, e.ColumnIndex);
            if (i < 0) return;
            PresentationEnum presentation = _columns[i].ValueItems.Presentation;
            bool selected = (e.State & DataGridViewElementStates.Selected) != 0;

            if (presentation == PresentationEnum.CheckBox)
            {
                string text = e.FormattedValue as string ?? CellText(e.RowIndex, i);
                e.PaintBackground(e.ClipBounds, selected);
                ControlPaint.DrawCheckBox(e.Graphics, CenteredBox(e.CellBounds, 13),
                    ButtonState.Flat | (text == "1" ? ButtonState.Checked : ButtonState.Normal) | (_allowUpdate ? ButtonState.Normal : ButtonState.Inactive));
                e.Handled = true;
            }
            else if (presentation == PresentationEnum.ComboBox && _allowUpdate && _body.CurrentCell != null
                     && _body.CurrentCell.RowIndex == e.RowIndex && _body.CurrentCell.ColumnIndex == e.ColumnIndex)
            {
                e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                ControlPaint.DrawComboButton(e.Graphics, DropButtonBox(e.CellBounds), ButtonState.Flat);
                e.Handled = true;
            }
        }

        private void Body_CellClick(DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || !_allowUpdate) return;
            int i = ColumnIndexOf(_body, e.ColumnIndex);
            if (i < 0 || e.RowIndex >= DataRowCount) return;
            C1DataColumn column = _columns[i];
            int row = e.RowIndex;
            if (column.ValueItems.Presentation == PresentationEnum.CheckBox)
            {
                FlipCheckBox(row, i);
            }
            else if (column.ValueItems.Presentation == PresentationEnum.ComboBox)
            {
                ShowDropDown(_body, e.ColumnIndex, row, column, item =>
                {
                    if (_columns.IndexOf(column) != i || row >= DataRowCount) return;
                    _row = row;
                    _pendingColumn = column;
                    _pendingValue = item.Value;
                    try
                    {
                        ComboSelect?.Invoke(this, new ColEventArgs(i, DisplayOf(i)));
                        StoreEdit(row, i, item.Value);
                    }
                    finally
                    {
                        _pendingColumn = null;
                        _pendingValue = null;
                    }
                });
            }
        }

        private void Body_KeyDown(KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Space || e.Modifiers != Keys.None || !_allowUpdate || _body.CurrentCell == null) return;
            int i = ColumnIndexOf(_body, _body.CurrentCell.ColumnIndex);
            if (i < 0 || _columns[i].ValueItems.Presentation != PresentationEnum.CheckBox) return;
            FlipCheckBox(_body.CurrentCell.RowIndex, i);
            e.Handled = true;
        }

        private void FlipCheckBox(int row, int col)
        {
            bool isChecked = CellText(row, col) == "1";
            _row = row;
            object value = CheckValue(_columns[col], !isChecked);
            _pendingColumn = _columns[col];
            _pendingValue = value;
            try { StoreEdit(row, col, value); }
            finally
            {
                _pendingColumn = null;
                _pendingValue = null;
            }
        }

        /// <summary>BeforeColUpdate, then (unless cancelled) store and AfterColUpdate.</summary>
        private void StoreEdit(int row, int col, object value)
        {
            C1DisplayColumn display = DisplayOf(col);
            var before = new BeforeColUpdateEventArgs(col, display);
            BeforeColUpdate?.Invoke(this, before);
            if (!before.Cancel && row < DataRowCount && col < _columns.Count)
            {
                SetCellValue(row, col, value);
                AfterColUpdate?.Invoke(this, new ColEventArgs(col, display));
            }
            _body.Invalidate();
        }

        #endregion

        #region Filter bar

        private static FilterCellKind KindOf(C1DataColumn column, C1DisplayColumn display)
        {
            PresentationEnum presentation = column.ValueItems.Presentation;
            if (display.FilterButton) return presentation == PresentationEnum.ComboBox ? FilterCellKind.Combo : FilterCellKind.Button;
            return presentation == PresentationEnum.CheckBox ? FilterCellKind.Check : FilterCellKind.Text;
        }

        private void UpdateFilterCell(int i)
        {
            if (_header.Rows.Count == 0 || i >= _header.Columns.Count) return;
            C1DataColumn column = _columns[i];
            FilterCellKind kind = KindOf(column, DisplayOf(i));
            string shown = string.Empty;
            if (kind == FilterCellKind.Text) shown = column.FilterText;
            else if (kind == FilterCellKind.Combo) shown = column.FilterText.Length > 0 ? column.FilterText : DefaultItemText(column);

            DataGridViewCell cell = _header.Rows[0].Cells[i];
            if (_header.IsCurrentCellInEditMode && _header.CurrentCell == cell && _header.EditingControl != null
                && _header.EditingControl.Text != shown)
            {
                _typing = true;
                try { _header.EditingControl.Text = shown; }
                finally { _typing = false; }
            }
            if (!Equals(cell.Value, shown)) cell.Value = shown;
            _header.InvalidateCell(cell);
        }

        private static string DefaultItemText(C1DataColumn column)
        {
            List<ValueItem> items = column.ValueItems.Values.Items;
            int index = column.ValueItems.DefaultItem;
            return index >= 0 && index < items.Count ? items[index].Text : string.Empty;
        }

        private void Header_CellPainting(DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex == 0 && e.ColumnIndex < 0)
            {
                // The filter bar's record selector shows no current-row mark.
                e.Paint(e.ClipBounds, DataGridViewPaintParts.Background | DataGridViewPaintParts.Border);
                e.Handled = true;
                return;
            }
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            int i = ColumnIndexOf(_header, e.ColumnIndex);
            if (i < 0) return;
            C1DataColumn column = _columns[i];
            switch (KindOf(column, DisplayOf(i)))
            {
                case FilterCellKind.Check:
                    e.PaintBackground(e.ClipBounds, false);
                    ButtonState state = column.FilterText.Length == 0 ? ButtonState.Inactive
                        : IsTrue(column.FilterText) ? ButtonState.Checked : ButtonState.Normal;
                    ControlPaint.DrawCheckBox(e.Graphics, CenteredBox(e.CellBounds, 13), ButtonState.Flat | state);
                    e.Handled = true;
                    break;
                case FilterCellKind.Combo:
                    e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
                    ControlPaint.DrawComboButton(e.Graphics, DropButtonBox(e.CellBounds), ButtonState.Normal);
                    e.Handled = true;
                    break;
                case FilterCellKind.Button:
                    e.PaintBackground(e.ClipBounds, false);
                    Rectangle face = Rectangle.Inflate(e.CellBounds, -1, -1);
                    face.Width -= 1;
                    face.Height -= 1;
                    if (face.Width > 2 && face.Height > 2)
                    {
                        ControlPaint.DrawButton(e.Graphics, face, ButtonState.Normal);
                        Image picture = column.FilterButtonPicture;
                        if (picture != null)
                        {
                            Rectangle box = CenteredBox(face, Math.Min(Math.Min(face.Width, face.Height) - 2, Math.Max(picture.Width, picture.Height)));
                            e.Graphics.DrawImage(picture, box);
                        }
                        else
                        {
                            TextRenderer.DrawText(e.Graphics, "...", Font, face, SystemColors.ControlText,
                                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                        }
                    }
                    e.Handled = true;
                    break;
            }
        }

        private void Header_CellClick(DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            int i = ColumnIndexOf(_header, e.ColumnIndex);
            if (i < 0) return;
            _filterActive = true;
            C1DataColumn column = _columns[i];
            switch (KindOf(column, DisplayOf(i)))
            {
                case FilterCellKind.Check:
                    CycleCheckFilter(column);
                    break;
                case FilterCellKind.Combo:
                    ShowDropDown(_header, e.ColumnIndex, 0, column, item =>
                    {
                        int index = _columns.IndexOf(column);
                        if (index < 0) return;
                        column.FilterText = item.Text;
                        ComboSelect?.Invoke(this, new ColEventArgs(index, DisplayOf(index)));
                    });
                    break;
                case FilterCellKind.Button:
                    FilterButtonClick?.Invoke(this, new ColEventArgs(i, DisplayOf(i)));
                    break;
            }
        }

        private void Header_KeyDown(KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Space || e.Modifiers != Keys.None || _header.CurrentCell == null) return;
            int i = ColumnIndexOf(_header, _header.CurrentCell.ColumnIndex);
            if (i < 0 || KindOf(_columns[i], DisplayOf(i)) != FilterCellKind.Check) return;
            CycleCheckFilter(_columns[i]);
            e.Handled = true;
        }

        /// <summary>"" -> "True" -> "False" -> "".</summary>
        private void CycleCheckFilter(C1DataColumn column)
        {
            string text = column.FilterText;
            column.FilterText = text.Length == 0 ? "True" : IsTrue(text) ? "False" : string.Empty;
            FilterChange?.Invoke(this, EventArgs.Empty);
        }

        private void Header_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (!(e.Control is TextBox box)) return;
            box.TextChanged -= FilterBox_TextChanged;
            box.TextChanged += FilterBox_TextChanged;
            box.KeyPress -= FilterBox_KeyPress;
            box.KeyPress += FilterBox_KeyPress;
        }

        private void FilterBox_TextChanged(object sender, EventArgs e)
        {
            if (_typing || _syncing || _header.CurrentCell == null || !_header.IsCurrentCellInEditMode) return;
            string text = ((Control)sender).Text;
            Guarded(() => TakeFilterText(_header.CurrentCell.ColumnIndex, text));
        }

        private void FilterBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            Guarded(() => RaiseTypedKey(e));
        }

        /// <summary>
        /// Raises KeyPress for a typed character once, although a view may pass on its editing
        /// control's key press too. Enter and Tab are raised from the dialog-key handling only.
        /// </summary>
        private void RaiseTypedKey(KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r' || e.KeyChar == '\t' || ReferenceEquals(e, _lastTypedKey)) return;
            _lastTypedKey = e;
            OnKeyPress(e);
        }

        private void Header_CellEndEdit(DataGridViewCellEventArgs e)
        {
            if (_syncing || e.RowIndex != 0) return;
            TakeFilterText(e.ColumnIndex, Convert.ToString(_header.Rows[0].Cells[e.ColumnIndex].Value) ?? string.Empty);
        }

        private void TakeFilterText(int viewColumn, string text)
        {
            int i = ColumnIndexOf(_header, viewColumn);
            if (i < 0 || KindOf(_columns[i], DisplayOf(i)) != FilterCellKind.Text || _columns[i].FilterText == text) return;
            _typing = true;
            try { _columns[i].FilterText = text; }
            finally { _typing = false; }
            FilterChange?.Invoke(this, EventArgs.Empty);
        }

        private static Rectangle CenteredBox(Rectangle cell, int size)
        {
            size = Math.Max(1, Math.Min(size, Math.Min(cell.Width, cell.Height) - 2));
            return new Rectangle(cell.Left + (cell.Width - size) / 2, cell.Top + (cell.Height - size) / 2, size, size);
        }

        private static Rectangle DropButtonBox(Rectangle cell)
        {
            int width = Math.Min(16, Math.Max(1, cell.Width - 2));
            return new Rectangle(cell.Right - width - 1, cell.Top + 1, width, Math.Max(1, cell.Height - 3));
        }

        #endregion

        /// <summary>A DataGridView that lets the grid see Enter and Tab before the view acts on them.</summary>
        private sealed class GridView : DataGridView
        {
            public GridView()
            {
                DoubleBuffered = true;
            }

            private Keys? _handledKey;

            internal Func<Keys, bool> DialogKey { get; set; }

            protected override bool ProcessDialogKey(Keys keyData)
            {
                _handledKey = null;
                if (DialogKey != null && DialogKey(keyData))
                {
                    _handledKey = keyData;
                    return true;
                }
                return base.ProcessDialogKey(keyData);
            }

            protected override bool ProcessDataGridViewKey(KeyEventArgs e)
            {
                Keys key = e.KeyData & Keys.KeyCode;
                if (key == Keys.Enter || key == Keys.Tab)
                {
                    // Mono also delivers a key here that ProcessDialogKey already handled.
                    if (_handledKey == e.KeyData)
                    {
                        _handledKey = null;
                        return true;
                    }
                    if (DialogKey != null && DialogKey(e.KeyData)) return true;
                }
                return base.ProcessDataGridViewKey(e);
            }

            protected override void OnKeyUp(KeyEventArgs e)
            {
                _handledKey = null;
                base.OnKeyUp(e);
            }
        }

        private static void SetUpView(DataGridView view)
        {
            view.AllowUserToAddRows = false;
            view.AllowUserToDeleteRows = false;
            view.AllowUserToOrderColumns = false;
            view.AllowUserToResizeRows = false;
            view.AutoGenerateColumns = false;
            view.BorderStyle = BorderStyle.None;
            view.MultiSelect = false;
            view.StandardTab = false;
            view.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            view.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            view.BackgroundColor = SystemColors.Window;
            view.DataError += (s, e) => e.ThrowException = false;
        }
    }
}
