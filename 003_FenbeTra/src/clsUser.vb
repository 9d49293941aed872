Option Explicit On

Imports Microsoft.Win32

''' <summary>
''' The logged-in user of an environment: JoinNow's user (name, culture, language) with the
''' user's own settings, the documents he checked out in this session and the fields of his user
''' record on the server.
''' </summary>
Public Class clsUser
    Inherits JoinNow.User

    Private Const SETTINGSROOT As String = "Software\VB and VBA Program Settings"

    Private ReadOnly m_oEnvironment As clsEnvironment
    Private ReadOnly m_lstCheckedOutItems As New List(Of String)
    Private m_xmlUserRecord As XmlDocument
    Private m_bUserRecordRead As Boolean = False

    ''' <summary>The user of that name in the environment, in the environment's language.</summary>
    Public Sub New(ByVal sUserName As String, ByVal oEnvironment As clsEnvironment)
        MyBase.New(sUserName, If(oEnvironment Is Nothing, String.Empty, oEnvironment.Language))
        m_oEnvironment = oEnvironment
    End Sub

    ''' <summary>JoinNow's user (its name, culture and mail setting) as a user of the environment.</summary>
    Public Sub New(ByVal oUser As JoinNow.User, ByVal oEnvironment As clsEnvironment)
        MyBase.New(oUser.UserName, oUser.Culture.Name)
        Culture = oUser.Culture
        DeleteEmail = oUser.DeleteEmail
        m_oEnvironment = oEnvironment
    End Sub

    Public ReadOnly Property Environment() As clsEnvironment
        Get
            Return m_oEnvironment
        End Get
    End Property

    ''' <summary>The name the user logged in with.</summary>
    Public ReadOnly Property LoginName() As String
        Get
            Return UserName
        End Get
    End Property

#Region "Settings"

    ''' <summary>
    ''' A setting of this user in this environment (the last book chosen, whether mails are
    ''' deleted after filing, ...), kept in the user's registry settings under
    ''' "&lt;EnvironmentKey&gt;\Users\&lt;UserName&gt;"; empty when not set.
    ''' </summary>
    Public Property UserSetting(ByVal sName As String) As String
        Get
            Try
                Using oKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SettingsKey, False)
                    If oKey IsNot Nothing Then Return Convert.ToString(oKey.GetValue(sName, String.Empty))
                End Using
            Catch ex As Exception
                LogError(ex, "clsUser.UserSetting")
            End Try
            Return String.Empty
        End Get
        Set(ByVal Value As String)
            Try
                Using oKey As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
                    oKey.SetValue(sName, If(Value, String.Empty))
                End Using
            Catch ex As Exception
                LogError(ex, "clsUser.UserSetting")
            End Try
        End Set
    End Property

    Private ReadOnly Property SettingsKey() As String
        Get
            Dim sEnvironmentKey As String = If(m_oEnvironment Is Nothing, "DornenoDirect", m_oEnvironment.EnvironmentKey)
            Return SETTINGSROOT & "\" & sEnvironmentKey & "\Users\" & ConvertNull(UserName).Replace("\", "_")
        End Get
    End Property

    ''' <summary>
    ''' Whether the check-out box starts ticked: the user's last choice ("DoCheckOut"), else the
    ''' environment's "CheckOutByDefault" setting.
    ''' </summary>
    Public ReadOnly Property CheckOutByDefault() As Boolean
        Get
            Dim sDoCheckOut As String = UserSetting("DoCheckOut")
            If sDoCheckOut.Length = 0 AndAlso m_oEnvironment IsNot Nothing Then sDoCheckOut = m_oEnvironment.DornenoConfig("CheckOutByDefault", "0")
            Return sDoCheckOut = "1"
        End Get
    End Property

#End Region

#Region "Check-out list"

    ''' <summary>Notes that the user checked the item out in this session.</summary>
    Public Sub AddToCheckOutList(ByVal sItemKey As String)
        SyncLock m_lstCheckedOutItems
            If Not String.IsNullOrEmpty(sItemKey) AndAlso Not HasCheckedOutItem(sItemKey) Then m_lstCheckedOutItems.Add(sItemKey)
        End SyncLock
    End Sub

    Public Sub RemoveFromCheckOutList(ByVal sItemKey As String)
        SyncLock m_lstCheckedOutItems
            m_lstCheckedOutItems.RemoveAll(Function(sKey) String.Compare(sKey, sItemKey, True) = 0)
        End SyncLock
    End Sub

    ''' <summary>Whether the item is on the session's check-out list (keys compared without case).</summary>
    Public Function HasCheckedOutItem(ByVal sItemKey As String) As Boolean
        SyncLock m_lstCheckedOutItems
            Return m_lstCheckedOutItems.Exists(Function(sKey) String.Compare(sKey, sItemKey, True) = 0)
        End SyncLock
    End Function

#End Region

#Region "User record"

    ''' <summary>
    ''' A field of the user's record as the environment's server returns it for GetUser (XML: the
    ''' first element of that name, without case, else an attribute of the root); empty when the
    ''' record has no such field or there is no connection. The record is read once.
    ''' </summary>
    Public Function GetUserFieldValue(ByVal sField As String) As String
        Try
            Dim xmlRecord As XmlDocument = UserRecord
            If xmlRecord Is Nothing OrElse xmlRecord.DocumentElement Is Nothing Then Return String.Empty
            For Each xmlElement As XmlElement In xmlRecord.GetElementsByTagName("*")
                If String.Compare(xmlElement.LocalName, sField, True) = 0 Then Return xmlElement.InnerText
            Next
            For Each xmlAttribute As XmlAttribute In xmlRecord.DocumentElement.Attributes
                If String.Compare(xmlAttribute.LocalName, sField, True) = 0 Then Return xmlAttribute.Value
            Next
        Catch ex As Exception
            LogError(ex, "clsUser.GetUserFieldValue")
        End Try
        Return String.Empty
    End Function

    Private ReadOnly Property UserRecord() As XmlDocument
        Get
            If Not m_bUserRecordRead AndAlso m_oEnvironment IsNot Nothing AndAlso m_oEnvironment.ServerObject IsNot Nothing Then
                m_bUserRecordRead = True
                Try
                    Dim sRecord As String = m_oEnvironment.ServerObject.ServerConn.GetUser(UserName)
                    If sRecord.TrimStart().StartsWith("<") Then
                        m_xmlUserRecord = New XmlDocument
                        m_xmlUserRecord.LoadXml(sRecord)
                    End If
                Catch ex As Exception
                    m_xmlUserRecord = Nothing
                    LogError(ex, "clsUser.UserRecord")
                End Try
            End If
            Return m_xmlUserRecord
        End Get
    End Property

    ''' <summary>The user's full name (record field FULLNAME), else the user name.</summary>
    Public ReadOnly Property FullName() As String
        Get
            Dim sFullName As String = GetUserFieldValue("FULLNAME")
            Return If(sFullName.Length > 0, sFullName, UserName)
        End Get
    End Property

    Public ReadOnly Property Phone() As String
        Get
            Return GetUserFieldValue("PHONE")
        End Get
    End Property

    Public ReadOnly Property Fax() As String
        Get
            Return GetUserFieldValue("FAX")
        End Get
    End Property

    Public ReadOnly Property Location() As String
        Get
            Return GetUserFieldValue("LOCATION")
        End Get
    End Property

    ''' <summary>
    ''' Whether the user may check documents in and out at all (record field MAYCHECKINOUT, "0"
    ''' = no); True without it, the server's MayCheckInOutItem decides per document.
    ''' </summary>
    Public ReadOnly Property MayCheckInOut() As Boolean
        Get
            Return GetUserFieldValue("MAYCHECKINOUT") <> "0"
        End Get
    End Property

    ''' <summary>
    ''' Whether the user may edit processed items of books whose processed items are read-only
    ''' (record field MAYEDITPROCESSEDITEM, "1" = yes); False without it.
    ''' </summary>
    Public ReadOnly Property MayEditProcessedItem() As Boolean
        Get
            Return GetUserFieldValue("MAYEDITPROCESSEDITEM") = "1"
        End Get
    End Property

#End Region

End Class
