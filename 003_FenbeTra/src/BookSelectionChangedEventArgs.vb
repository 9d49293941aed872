''' <summary>
''' Event data holding a book key and a height change, which the constructor computes as an item
''' count times a per-item height.
''' </summary>
Public Class BookSelectionChangedEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' The constructor overwrites this default, so passing Nothing leaves it Nothing.
    ''' </summary>
    Public BookKey As String = String.Empty
    Public DropDownWidth As Integer
    Public HeightDifference As Integer
    Public Sub New(ByVal sBookKey As String, ByVal iDropDownHeight As Integer, ByVal iTotalAddedOrRemoved As Integer)
        BookKey = sBookKey
        DropDownWidth = iDropDownHeight
        ' Count times item height, e.g. 3 items at height 20 gives 60.
        HeightDifference = iTotalAddedOrRemoved * iDropDownHeight
    End Sub
End Class
