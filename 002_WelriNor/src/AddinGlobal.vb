Imports System.Drawing
Imports System.Globalization
Imports System.Resources

''' <summary>
''' What the host add-ins share: whether the add-in is on for a program and how its ribbon looks
''' (settings of the client's "DornenoDirect" key), and the ribbon texts and images.
''' </summary>
Public Class AddinGlobal

    Private Shared ReadOnly m_rmStrings As New ResourceManager("WelriNor.AddinStrings", GetType(AddinGlobal).Assembly)

    ''' <summary>
    ''' On unless the client is disabled (no environment) or the program's own switch, a value
    ''' named after its executable (e.g. "EXCEL.EXE"), is "0".
    ''' </summary>
    Public Function IsEnabled(ByVal sExe As String) As Boolean
        Return JoinNow.Common.Environments.Count > 0 AndAlso JoinNow.Common.LoadReg(sExe, "1") <> "0"
    End Function

    ''' <summary>The buttons on a tab of their own ("UseSeparateMenu", default on), else on the Home tab.</summary>
    Public ReadOnly Property UseSeparateMenu() As Boolean
        Get
            Return JoinNow.Common.LoadReg("UseSeparateMenu", "1") = "1"
        End Get
    End Property

    ''' <summary>Whether the buttons show in every PowerPoint ("UseDornenoButtons", default on).</summary>
    Public Function UseDornenoButtons() As Boolean
        Return JoinNow.Common.LoadReg("UseDornenoButtons", "1") = "1"
    End Function

    ''' <summary>Office 2013 (version 15) or later.</summary>
    Public Function IsOffice2013(ByVal app As Object) As Boolean
        Try
            Return Val(app.Version) >= 15
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks in the settings ("DornenoButtonActive") that a dialog was opened from an add-in
    ''' button, for the dialogs that run in the program without the add-in.
    ''' </summary>
    Public Sub SetDornenoButtonActive(ByVal bActive As Boolean)
        JoinNow.Common.SaveReg("DornenoButtonActive", If(bActive, "1", "0"))
    End Sub

    ''' <summary>
    ''' The ribbon text of that key in the program's user-interface language (English when the
    ''' program names none); empty when there is none.
    ''' </summary>
    Public Function LoadString(ByVal app As Object, ByVal sKey As String) As String
        Dim oCulture As CultureInfo = CultureInfo.CurrentUICulture
        Try
            oCulture = New CultureInfo(CInt(app.LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)))
        Catch
        End Try
        Return If(m_rmStrings.GetString(sKey, oCulture), String.Empty)
    End Function

    ''' <summary>The ribbon image of the button, Nothing when it has none.</summary>
    Public Function GetImage(ByVal sControlId As String) As Object
        Dim oStream As IO.Stream = GetType(AddinGlobal).Assembly.GetManifestResourceStream("WelriNor." & sControlId & ".png")
        If oStream Is Nothing Then Return Nothing
        Return New Bitmap(oStream)
    End Function

End Class
