// Plain stand-in for the commercial grid C1.Win.C1TrueDBGrid (no vendor code): the enumerations the
// suite's code and designer files assign.
namespace C1.Win.C1TrueDBGrid
{
    /// <summary>How a column shows its values: text, a check box, or a drop-down list of value items.</summary>
    public enum PresentationEnum { Normal, CheckBox, ComboBox }

    /// <summary>What Tab does: leave the grid, or move to the next column.</summary>
    public enum TabActionEnum { ControlNavigation, ColumnNavigation }

    /// <summary>Whether the user may drag row heights.</summary>
    public enum RowSizingEnum { None, AllRows }

    /// <summary>Where the current cell goes after Enter in the data rows.</summary>
    public enum DirectionAfterEnterEnum { MoveNone, MoveRight, MoveDown }

    /// <summary>How the current cell or row is marked. HighlightRow selects whole rows.</summary>
    public enum MarqueeEnum { DottedCellBorder, HighlightCell, HighlightRow }

    /// <summary>Kept only; the stand-in always scrolls the current cell into view.</summary>
    public enum ExposeCellModeEnum { ScrollOnSelect, ScrollOnEdit, ScrollNever }

    /// <summary>Kept only; the stand-in always draws standard cells.</summary>
    public enum FlatModeEnum { Standard, Flat, Popup, System }

    /// <summary>Kept only (row divider line style).</summary>
    public enum LineStyleEnum { None, Single, Double }
}
