// Plain stand-in for the commercial grid C1.Win.C1TrueDBGrid (no vendor code): the split, styles and
// the print/preview/divider settings. Styles and print/preview settings only keep their values.
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.C1TrueDBGrid
{
    /// <summary>The grid's one split (the stand-in never splits the view).</summary>
    public class Split
    {
        private readonly C1TrueDBGrid _grid;
        private int _columnCaptionHeight = 20;

        internal Split(C1TrueDBGrid grid, List<C1DisplayColumn> displayColumns)
        {
            _grid = grid;
            DisplayColumns = new C1DisplayColumnCollection(displayColumns);
            Rows = new SplitRowCollection(grid);
        }

        /// <summary>Height of the column headings in pixels.</summary>
        public int ColumnCaptionHeight
        {
            get { return _columnCaptionHeight; }
            set { _columnCaptionHeight = value; _grid.ApplyChrome(); }
        }

        public C1DisplayColumnCollection DisplayColumns { get; }

        public SplitRowCollection Rows { get; }
    }

    public class SplitCollection
    {
        private readonly Split _split;

        internal SplitCollection(Split split)
        {
            _split = split;
        }

        /// <summary>Split 0 (the only one).</summary>
        public Split this[int index]
        {
            get
            {
                if (index != 0) throw new System.ArgumentOutOfRangeException(nameof(index), "The grid has one split.");
                return _split;
            }
        }
    }

    /// <summary>The data rows the split shows.</summary>
    public class SplitRowCollection
    {
        private readonly C1TrueDBGrid _grid;

        internal SplitRowCollection(C1TrueDBGrid grid)
        {
            _grid = grid;
        }

        public int Count => _grid.DataRowCount;
    }

    /// <summary>A named cell style of the grid; the stand-in keeps it but draws with its own look.</summary>
    public class Style
    {
        internal Style() { }
    }

    /// <summary>The grid's styles; any index is available.</summary>
    public class GridStyleCollection
    {
        private readonly List<Style> _list = new List<Style>();

        internal GridStyleCollection()
        {
            while (_list.Count < 14) _list.Add(new Style());
        }

        public Style this[int index]
        {
            get
            {
                if (index < 0) throw new System.ArgumentOutOfRangeException(nameof(index));
                while (_list.Count <= index) _list.Add(new Style());
                return _list[index];
            }
        }
    }

    /// <summary>Print-preview settings (kept only).</summary>
    public class PreviewInfo
    {
        internal PreviewInfo() { }

        public bool AllowSizing { get; set; }
        public string Caption { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public bool ToolBars { get; set; }
        public UIStrings UIStrings { get; } = new UIStrings();
        public double ZoomFactor { get; set; }
    }

    /// <summary>Texts of the print-preview window (kept only).</summary>
    public class UIStrings
    {
        internal UIStrings() { }

        public string[] Content { get; set; }
    }

    /// <summary>Print settings (kept only).</summary>
    public class PrintInfo
    {
        internal PrintInfo() { }

        public int MaxRowHeight { get; set; }
        public bool OwnerDrawPageFooter { get; set; }
        public bool OwnerDrawPageHeader { get; set; }
        public string PageFooter { get; set; }
        public int PageFooterHeight { get; set; }
        public string PageHeader { get; set; }
        public int PageHeaderHeight { get; set; }
        public bool PrintHorizontalSplits { get; set; }
        public string ProgressCaption { get; set; }
        public bool RepeatColumnFooters { get; set; }
        public bool RepeatColumnHeaders { get; set; }
        public bool RepeatGridHeader { get; set; }
        public bool RepeatSplitHeaders { get; set; }
        public bool ShowOptionsDialog { get; set; }
        public bool ShowProgressForm { get; set; }
        public bool ShowSelection { get; set; }
        public bool UseGridColors { get; set; }
    }

    /// <summary>Row divider line (kept only).</summary>
    public class GridLines
    {
        internal GridLines() { }

        public Color Color { get; set; }
        public LineStyleEnum Style { get; set; }
    }
}
