Imports System.Collections.Generic
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The grid of the related items (the grid stand-in's filter bar and check boxes), worked as a
''' user would.
''' </summary>
Friend Class RelItemGrid
    Private Shared Function Member(ByVal oGrid As Object, ByVal sName As String) As MemberInfo
        Return oGrid.GetType().GetMember(sName, BindingFlags.NonPublic Or BindingFlags.Instance)(0)
    End Function

    ''' <summary>Types the text into the filter cell of the field and presses Enter.</summary>
    Public Shared Sub Filter(ByVal oGrid As Object, ByVal sField As String, ByVal sText As String)
        For i As Integer = 0 To oGrid.Columns.Count - 1
            If oGrid.Columns(i).DataField = sField Then oGrid.Columns(i).FilterText = sText
        Next
        CType(Member(oGrid, "_filterActive"), FieldInfo).SetValue(oGrid, True)
        OdmaUser.Raise(CType(oGrid, Control), "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        CType(Member(oGrid, "_filterActive"), FieldInfo).SetValue(oGrid, False)
    End Sub

    ''' <summary>The ITEM_KEYs of the rows listed.</summary>
    Public Shared Function Rows(ByVal oGrid As Object) As List(Of String)
        Dim oKeys As New List(Of String)
        For i As Integer = 0 To oGrid.Splits(0).Rows.Count - 1
            oKeys.Add(CStr(oGrid.Item(i, "ITEM_KEY")).Trim())
        Next
        Return oKeys
    End Function

    ''' <summary>Clicks the check box of the row of that key.</summary>
    Public Shared Sub Tick(ByVal oGrid As Object, ByVal sKey As String)
        CType(Member(oGrid, "FlipCheckBox"), MethodInfo).Invoke(oGrid, New Object() {Rows(oGrid).IndexOf(sKey), 0})
    End Sub
End Class
