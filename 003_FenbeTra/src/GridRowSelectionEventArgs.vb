''' <summary>
''' Event data holding selected keys; the constructor stores the caller's ArrayList itself in place
''' of the initial empty one.
''' </summary>
Public Class GridRowSelectionEventArgs
    Inherits System.EventArgs
    Public SelectedKeys As New ArrayList
    Public Sub New(ByVal SelectedKeys As ArrayList)
        Me.SelectedKeys = SelectedKeys
    End Sub
End Class
