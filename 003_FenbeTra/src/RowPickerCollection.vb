' Keeps RowPicker objects under string keys in a HybridDictionary, which stays a small list for
' few entries and switches to a hash table as it grows. Most members wrap the dictionary call in
' Try/Catch, pass the exception and the member's name to LogError, then fall back to a default
' result. Add replaces any existing entry for its key, and a lookup by key gives Nothing when the
' key is absent. Rows copies all values into an array.
Option Strict Off

#Region " Imports "

Imports System
Imports System.Collections
Imports System.Security.Permissions
Imports System.Collections.Specialized

#End Region

Public Class RowPickerCollection
    Implements ICollection

#Region " Class members "

    ''' <summary>
    ''' Sole storage for the collection; every member reads or writes it.
    ''' </summary>
    Private innerList As HybridDictionary

#End Region

#Region " New "

    Public Sub New()
        innerList = New HybridDictionary
    End Sub

    ''' <summary>
    ''' iSize is passed to the dictionary as its initial capacity.
    ''' </summary>
    Public Sub New(ByVal iSize As Integer)
        innerList = New HybridDictionary(iSize)
    End Sub

#End Region

#Region " ICollection support "

    ''' <summary>
    ''' Fills the array with DictionaryEntry items holding key and value, not bare RowPicker
    ''' objects; errors here are not caught.
    ''' </summary>
    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        innerList.CopyTo(array, index)
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Try
                ' If the call fails, Count keeps the Integer default and returns 0.
                Count = innerList.Count
            Catch ex As Exception
                LogError(ex, "Count")
            End Try
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            IsSynchronized = False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            SyncRoot = innerList.SyncRoot
        End Get
    End Property

#End Region

#Region " Implementation details "

    ''' <summary>
    ''' Enumerates DictionaryEntry items, so callers read .Value to get each RowPicker.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return innerList.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns True only when the key was present and removed; a missing key returns False without
    ''' raising an error.
    ''' </summary>
    Public Function RemoveByKey(ByVal sKey As String) As Boolean
        RemoveByKey = False
        Try
            If innerList.Contains(sKey) Then
                innerList.Remove(sKey)
                RemoveByKey = True
            End If
        Catch ex As Exception
            LogError(ex, "RemoveByKey")
        End Try
    End Function

    Public Sub Clear()
        Try
            innerList.Clear()
        Catch ex As Exception
            LogError(ex, "Clear")
        End Try
    End Sub

    Public Function Contains(ByVal sKey As String) As Boolean
        Try
            ' On failure the result keeps its Boolean default, False.
            Contains = innerList.Contains(sKey)
        Catch ex As Exception
            LogError(ex, "Contains")
        End Try
    End Function

    Public Sub Add(ByVal sKey As String, ByVal rpValue As RowPicker)
        Try
            ' Removing first lets a repeated key overwrite the old RowPicker instead of raising
            ' the duplicate-key error from Add.
            If innerList.Contains(sKey) Then
                innerList.Remove(sKey)
            End If
            innerList.Add(sKey, rpValue)
        Catch ex As Exception
            LogError(ex, "Add")
        End Try
    End Sub

#End Region

#Region " Properties "

    Default Public ReadOnly Property Row(ByVal sKey As String) As RowPicker
        Get
            Try
                If innerList.Contains(sKey) Then
                    Row = CType(innerList.Item(sKey), RowPicker)
                Else
                    Row = Nothing
                End If
            Catch ex As Exception
                LogError(ex, "Row")
                Row = Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Rows() As RowPicker()
        Get
            Try
                Dim iIndex As Integer = 0
                Dim dEntry As DictionaryEntry

                ' With no entries nothing is assigned, so Exit Property returns Nothing rather
                ' than an empty array.
                If innerList.Count > 0 Then
                    ' For three entries this declares indices 0 to 2, one slot per value, filled
                    ' in the dictionary's enumeration order.
                    Dim rpList(innerList.Count - 1) As RowPicker
                    For Each dEntry In innerList
                        rpList(iIndex) = CType(dEntry.Value, RowPicker)
                        iIndex += 1
                    Next
                    Rows = rpList
                End If
                Exit Property
            Catch ex As Exception
                LogError(ex, "Rows")
            End Try

            ' Reached only after an exception, so failures also return Nothing.
            Rows = Nothing
        End Get
    End Property

#End Region

End Class
