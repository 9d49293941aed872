Option Strict Off
Option Explicit On

Imports System.Environment

Public Class frmLogin
    Inherits System.Windows.Forms.Form

    Public User As String
    Public SessionId As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mdlWordList.ReplaceCustomNames(Me)
    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click

        Dim sCryptedPassword As String
        Dim sUName As String

        Dim ReturnID As Integer
        Dim sReturnError As String

        sCryptedPassword = DornenoEncrypt(txtPassWord.Text, Nothing)
        sUName = cmbUserName.Text

        Try
            ReturnID = CurrentEnvironment.ServerObject.Login(sUName, sCryptedPassword)
            If ReturnID = 1 Then
                User = sUName
                SessionId = sCryptedPassword

                SetMruUsers(sUName)
                ' Save the password, but only if the user has checked the "AutomaticLogin"-checkbox
                SaveAutomaticSetting(IIf(chkAutomaticLogin.Checked, sUName, ""), CurrentEnvironment.ServerObject.URL)

                ' Ends ShowDialog as Hide does; under Mono a dialog ended by Hide leaves the window
                ' behind it disabled.
                Me.DialogResult = DialogResult.OK
            Else
                Select Case ReturnID
                    Case 2
                        sReturnError = "nodecosdirectuser" ' Geen geldige DornenoDirect-gebruiker
                    Case 3
                        sReturnError = "connectionfail" ' Verbinding met het ODMA-object is mislukt
                    Case 5
                        sReturnError = "passwordexpired"
                    Case Else
                        sReturnError = "wrongusernameorpassword" ' Verkeerde gebruikersnaam/wachtwoord
                End Select
                MsgBox(LoadString(sReturnError), MsgBoxStyle.Exclamation, Text)
                User = ""
            End If
        Catch ex As Exception
            MsgBox(LoadString("connectionerror") & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try

    End Sub

    ' Get the MRU- (Most Recently Used-) (user)names
    ' Create an array of the names.
    Private Function GetMruUsers() As String()

        Dim sLastLogins As String = CurrentEnvironment.LastLogins
        If sLastLogins <> "" Then
            Return sLastLogins.Split("|".ToCharArray)
        Else
            ReDim GetMruUsers(0)
        End If

    End Function

    Private Sub SetMruUsers(ByVal sNewUser As String)

        ' Get the MRU- (Most Recently Used-) (user)names, if any
        Dim sLastLogins As String = CurrentEnvironment.LastLogins

        Dim aOldList() As String
        Dim aNewList() As String
        If sLastLogins <> "" Then
            aOldList = sLastLogins.Split("|".ToCharArray)
            ReDim aNewList(UBound(aOldList) + 1)
            aNewList(0) = sNewUser
            For i As Integer = 1 To UBound(aNewList)
                If aOldList(i - 1) <> "" And aOldList(i - 1) <> sNewUser Then aNewList(i) = aOldList(i - 1)
            Next
        Else
            ReDim aNewList(0)
            aNewList(0) = sNewUser
        End If

        Dim sNewList As String
        Dim iCount As Integer = 0
        For iPtr As Integer = 0 To UBound(aNewList)
            If iCount < 6 AndAlso aNewList(iPtr) <> "" Then
                If sNewList <> "" Then sNewList = sNewList & "|"
                sNewList = sNewList & aNewList(iPtr)
                iCount += 1
            End If
        Next

        CurrentEnvironment.LastLogins = sNewList

    End Sub

    Private Shared Function GetDomainName() As String
        Try
            Return UserDomainName.ToUpper
        Catch ex As Exception
            LogError(ex, "frmLogin.GetDomainName")
        End Try
    End Function

    ' For automatic login (eg by an administrator)
    ' Log in when the password is automatically stored (encrypted) for the (last) logged in user
    '''/// <MODIFIED name="AutomaticLogin">
    '''// Date:     20-03-2013
    '''// Required: specify if the login action is 'automatic'
    '''// Version:  10.4.342
    '''/// </MODIFIED>

    Public Shared Function DoAutomaticLogin() As String
        Dim sAutoLogin As String
        Dim sUsername As String
        Dim sDomainName As String
        Dim sTmpString As String = String.Empty

        Try

            ' This method can be called early in the initialization 
            ' True: will disable GUI functions
            If CurrentEnvironment.ServerObject Is Nothing Then
                CurrentEnvironment.ServerObject = New clsServerConn(False, "", "", True, Nothing, "")
            End If

            ' Attempt automatic log in (using the current user)
            sAutoLogin = CurrentEnvironment.AutomaticLogin

            If sAutoLogin.Length >= 32 Then
                ' Got something: 32 characters passphrase, reasonably short username
                sTmpString = DornenoDecrypt(sAutoLogin.Substring(0, 32))

                If sAutoLogin.Length >= 64 Then
                    ' A longer password with the username in it, decrypt the whole string
                    sTmpString = sTmpString & DornenoDecrypt(sAutoLogin.Substring(32, 32))

                    ' Check the server url
                    If sTmpString.IndexOf("|") > 0 Then
                        ' Get the server in the username.
                        Dim sArray() As String
                        Dim ichsvr As Integer

                        sArray = sTmpString.Split("|".ToCharArray)
                        ichsvr = Convert.ToInt32(sArray(1))
                        sTmpString = sArray(0)

                        If ichsvr <> DornenoCrc32(CurrentEnvironment.ServerObject.URL) Then
                            sTmpString = String.Empty
                        End If

                    Else
                        ' No URL key information supplied
                        sTmpString = String.Empty
                    End If
                Else
                    ' Use backup password (later)
                    SaveAutomaticSetting(sTmpString, CurrentEnvironment.ServerObject.URL)
                End If

            Else
                ' Is there a Novell user?
                sTmpString = GetNovellUser.Trim
                If CBool(sTmpString.Length) = False Then
                    ' No Novell user therefore try the domain
                    sDomainName = GetDomainName()
                Else
                    sDomainName = "NOVELL"
                End If

                If CurrentEnvironment.ServerObject.UseSingleLogon(sDomainName) Then
                    If CBool(sTmpString.Length) = False Then
                        ' Use .Net to determine the WinUser
                        sTmpString = UserName
                    End If
                Else
                    ' No single logon
                    sTmpString = String.Empty
                End If
            End If

            ' Check against user list
            If sTmpString.Length > 0 Then
                If sTmpString.Length > 16 AndAlso CurrentEnvironment.ServerObject.TruncateUserNamesForSingleLogon Then
                    sTmpString = sTmpString.Substring(0, 16)
                End If
                If CurrentEnvironment.ServerObject.IsDornenoDirectUser(sTmpString) Then
                    sUsername = sTmpString
                End If
            End If

        Catch ex As Exception
            LogError(ex, "frmLogin.DoAutomaticLogon")
        End Try

        DoAutomaticLogin = sUsername

    End Function

    Public Shared Function GetNovellUser() As String
        Try
            Dim nv As New clsNovellAPINET
            GetNovellUser = nv.WhoAmI
        Catch
            GetNovellUser = ""
        End Try
    End Function

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim aLoginNames() As String
        Dim i As Integer

        ' Get the MRU- (Most Recently Used-) (user)names
        aLoginNames = GetMruUsers()

        ' Fill the combo box with names, the last used (first name) will become the default
        cmbUserName.Items.Clear()
        If UBound(aLoginNames) > 0 Or aLoginNames(0) <> "" Then
            For i = 0 To UBound(aLoginNames)
                cmbUserName.Items.Add(aLoginNames(i))
                If i = 0 Then
                    cmbUserName.Text = aLoginNames(i)
                End If
            Next
        End If

    End Sub

End Class
