' Formats each grid cell for display: DBNull becomes an empty string, and pipe-delimited text
' loses its outer pipes, is trimmed and lowercased, and shows inner pipes as semicolons.
Imports System.Windows.Forms

Public Class CustomGridColumn
    Inherits DataGridTextBoxColumn

    Protected Overrides Function GetColumnValueAtRow(ByVal cm As CurrencyManager, ByVal RowNum As Integer) As Object

        Dim GetColumnValueObject As Object
        Dim ColumnValue As Object
        Dim ColumnValueString As String
        GetColumnValueObject = MyBase.GetColumnValueAtRow(cm, RowNum)
        ' DBNull is returned as an empty string before the String cast below.
        If GetColumnValueObject.GetType Is GetType(System.DBNull) Then
            Return ""
        End If
        ColumnValue = GetColumnValueObject

        ColumnValueString = CType(ColumnValue, String)

        ' Example: "|A|B |" becomes "A|B |", then "A|B ", then "a;b".
        If ColumnValueString.StartsWith("|") Then ColumnValueString = ColumnValueString.Substring(1)
        If ColumnValueString.EndsWith("|") Then ColumnValueString = ColumnValueString.Substring(0, ColumnValueString.Length - 1)
        ColumnValueString = ColumnValueString.Trim().ToLower.Replace("|", ";")
        Return ColumnValueString

    End Function

End Class
