Option Explicit On

Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' The customer's word list: the customer's own words for terms of the product ("document",
''' "folder", ...) in texts shown to the user. The list is kept in the current environment's
''' settings: the values of "&lt;EnvironmentKey&gt;\WordList" (value name = the word in the text,
''' value = the customer's word) hold for every book; those of "WordList\&lt;WordListKey&gt;" (the
''' list of the book last chosen, mdlGlobal.WordListKey) come on top.
''' </summary>
Public Module mdlWordList

    Private Const SETTINGSROOT As String = "Software\VB and VBA Program Settings"

    ''' <summary>Puts the customer's words into the texts of the control and of all controls on it.</summary>
    Public Sub ReplaceCustomNames(ByVal oControl As Control)
        Try
            Dim dictWords As Dictionary(Of String, String) = LoadWordList()
            If dictWords.Count > 0 Then ReplaceInControl(oControl, dictWords)
        Catch ex As Exception
            LogError(ex, "mdlWordList.ReplaceCustomNames")
        End Try
    End Sub

    ''' <summary>The text with the customer's words put in.</summary>
    Public Function ReplaceCustomNames(ByVal sText As String) As String
        Try
            Return ReplaceWords(sText, LoadWordList())
        Catch ex As Exception
            LogError(ex, "mdlWordList.ReplaceCustomNames")
        End Try
        Return sText
    End Function

    Private Sub ReplaceInControl(ByVal oControl As Control, ByVal dictWords As Dictionary(Of String, String))
        If oControl Is Nothing Then Return
        Dim sText As String = ReplaceWords(oControl.Text, dictWords)
        If sText <> oControl.Text Then oControl.Text = sText
        For Each oChild As Control In oControl.Controls
            ReplaceInControl(oChild, dictWords)
        Next
    End Sub

    ''' <summary>
    ''' Replaces whole words without regard to case; a word that starts with a capital gets the
    ''' customer's word with a capital too.
    ''' </summary>
    Private Function ReplaceWords(ByVal sText As String, ByVal dictWords As Dictionary(Of String, String)) As String
        If String.IsNullOrEmpty(sText) Then Return sText
        For Each kvWord As KeyValuePair(Of String, String) In dictWords
            Dim sCustomWord As String = kvWord.Value
            sText = Regex.Replace(sText, "\b" & Regex.Escape(kvWord.Key) & "\b",
                                  Function(m As Match) If(Char.IsUpper(m.Value.Chars(0)), FirstUpper(sCustomWord), sCustomWord),
                                  RegexOptions.IgnoreCase)
        Next
        Return sText
    End Function

    Private Function LoadWordList() As Dictionary(Of String, String)
        Dim dictWords As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim oEnvironment As clsEnvironment = CurrentEnvironment
        If oEnvironment Is Nothing Then Return dictWords

        Dim sListKey As String = SETTINGSROOT & "\" & oEnvironment.EnvironmentKey & "\WordList"
        AddWords(sListKey, dictWords)
        If Not String.IsNullOrEmpty(WordListKey) Then AddWords(sListKey & "\" & WordListKey, dictWords)
        Return dictWords
    End Function

    Private Sub AddWords(ByVal sKey As String, ByVal dictWords As Dictionary(Of String, String))
        Using oKey As RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, False)
            If oKey Is Nothing Then Return
            For Each sWord As String In oKey.GetValueNames()
                Dim sCustomWord As String = Convert.ToString(oKey.GetValue(sWord, String.Empty))
                If sWord.Length > 0 AndAlso sCustomWord.Length > 0 Then dictWords(sWord) = sCustomWord
            Next
        End Using
    End Sub

End Module
