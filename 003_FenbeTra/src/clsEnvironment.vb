Option Explicit On

Imports System.IO

''' <summary>
''' One configured environment (a "DornenoDirect*" settings key): JoinNow's environment, with the
''' connection and user of this part and the few settings only this part reads. Connection and
''' user live in the base's properties, so JoinNow's code sees the same ones.
''' </summary>
Public Class clsEnvironment
    Inherits JoinNowEnvironment

    Public Sub New(ByVal sDescription As String, ByVal sKey As String)
        MyBase.New(sDescription, sKey)
    End Sub

    Private m_oServerObject As clsServerConn

    ''' <summary>
    ''' The server connection of this environment. The wrapped JoinNow connection is kept in the
    ''' base's ServerObject, so JoinNow's code uses the same one; a connection that JoinNow's own
    ''' code set there is wrapped for this part when it is read here.
    ''' </summary>
    Public Shadows Property ServerObject() As clsServerConn
        Get
            Dim oServerConn As ServerConn = MyBase.ServerObject
            If oServerConn Is Nothing Then
                m_oServerObject = Nothing
            ElseIf m_oServerObject Is Nothing OrElse m_oServerObject.ServerConn IsNot oServerConn Then
                m_oServerObject = New clsServerConn(oServerConn)
            End If
            Return m_oServerObject
        End Get
        Set(ByVal Value As clsServerConn)
            m_oServerObject = Value
            MyBase.ServerObject = If(Value Is Nothing, Nothing, Value.ServerConn)
        End Set
    End Property

    ''' <summary>
    ''' The logged-in user of this environment. A JoinNow user set by JoinNow's own code is taken
    ''' over as a clsUser of this environment the first time it is read here.
    ''' </summary>
    Public Shadows Property User() As clsUser
        Get
            Dim oUser As JoinNow.User = MyBase.User
            If oUser IsNot Nothing AndAlso Not TypeOf oUser Is clsUser Then
                oUser = New clsUser(oUser, Me)
                MyBase.User = oUser
            End If
            Return CType(oUser, clsUser)
        End Get
        Set(ByVal Value As clsUser)
            MyBase.User = Value
        End Set
    End Property

    ''' <summary>
    ''' An extension that the next SaveAs uses instead of the host program's one, e.g. ".docx"
    ''' (mdlFormsGlobal.CorrectDefaultExtension sets it, DornenoOdmaClass.SaveAs uses and clears
    ''' it); empty when there is none. Config setting "OverruleExtension".
    ''' </summary>
    Public Property OverruleExtension() As String
        Get
            Return Interaction.GetSetting(EnvironmentKey, "Config", "OverruleExtension", String.Empty)
        End Get
        Set(ByVal Value As String)
            Interaction.SaveSetting(EnvironmentKey, "Config", "OverruleExtension", If(Value, String.Empty))
        End Set
    End Property

    ''' <summary>
    ''' What closing a checked-out document does when the user has no "AutoCheckIn" setting of
    ''' his own: "0" asks, "1" checks in without asking, "2" never checks in. Config setting
    ''' "CheckInByDefault", "0" when not set.
    ''' </summary>
    Public ReadOnly Property CheckInByDefault() As String
        Get
            Return Interaction.GetSetting(EnvironmentKey, "Config", "CheckInByDefault", "0")
        End Get
    End Property

    ''' <summary>
    ''' A new connection to the server of this environment for its user (none before the login),
    ''' in the environment's language; Nothing when it cannot be made.
    ''' </summary>
    Public Overloads Function NewServerConnection() As clsServerConn
        Try
            Dim sUser As String = String.Empty
            If User IsNot Nothing Then sUser = User.UserName
            Return New clsServerConn(False, sUser, Language, False, Me, String.Empty)
        Catch ex As Exception
            LogError(ex, "clsEnvironment.NewServerConnection")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A setting of this environment: the Config value of that name. Without one the temporary
    ''' and work folder is "&lt;temp&gt;\&lt;EnvironmentKey&gt;" (made when missing), the download
    ''' packet size 524288 bytes and the database URL the environment's DornenoWebLocation.
    ''' </summary>
    Public Overloads Function DornenoConfig(ByVal rkSetting As RegSettingKey) As String
        Dim sValue As String = String.Empty
        Try
            sValue = DornenoConfig(rkSetting.ToString(), String.Empty)
            If sValue.Length = 0 Then
                Select Case rkSetting
                    Case RegSettingKey.rsTempDirectory, RegSettingKey.WorkDir
                        sValue = Path.Combine(Path.GetTempPath(), EnvironmentKey)
                        If Not Directory.Exists(sValue) Then Directory.CreateDirectory(sValue)
                    Case RegSettingKey.rsDownLoadPacketSize
                        sValue = "524288"
                    Case RegSettingKey.rsDatabaseUrl
                        sValue = DornenoWebLocation
                End Select
            End If
        Catch ex As Exception
            LogError(ex, "clsEnvironment.DornenoConfig")
        End Try
        Return sValue
    End Function

End Class
