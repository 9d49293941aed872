''' <summary>
''' The DMS server as the forms of this part see it. It wraps a JoinNow ServerConn: what that
''' class offers is handed on to it, everything else is called on the same SOAP proxy, so the
''' address, the AuthHeader, the cookie jar and the timeout are the ones ServerConn set.
''' </summary>
Public Class clsServerConn

    ''' <summary>
    ''' Every member goes through this connection, either by handing the call on or through its
    ''' Proxy. It is set only in the constructors, so one wrapper stays tied to one ServerConn for
    ''' its life. clsEnvironment.ServerObject compares this reference with the base's connection and
    ''' builds a new wrapper when they differ, which also starts that wrapper with empty caches.
    ''' </summary>
    Private m_oServerConn As Global.ServerConn

    'per instance caches: options by name, root item types, index fields, column width
    Private m_htOptions As New Hashtable
    ''' <summary>
    ''' Nothing means not asked yet. Once a value from the server is stored here, RootItemTypes does
    ''' not ask again for this instance, even when that value is empty.
    ''' </summary>
    Private m_sRootItemTypes As String = Nothing
    ''' <summary>
    ''' Same rule as m_sRootItemTypes: Nothing until IndexFieldList gets an answer, then kept for
    ''' the life of this instance.
    ''' </summary>
    Private m_sIndexFieldList As String = Nothing
    ''' <summary>
    ''' -1 means not asked yet. Any answer of 0 or more is kept. A negative answer leaves the field
    ''' below 0, so the next read of MaxListColumnWidth asks the server again.
    ''' </summary>
    Private m_iMaxListColumnWidth As Integer = -1

    ''' <summary>
    ''' Wraps a connection that already exists and makes no call to the server.
    ''' clsEnvironment.ServerObject uses it for a connection that JoinNow's code placed on the base.
    ''' The caches start empty, so options are asked again even when this ServerConn was wrapped
    ''' before.
    ''' </summary>
    Public Sub New(ByVal oServerConn As Global.ServerConn)
        m_oServerConn = oServerConn
    End Sub

    ''' <summary>
    ''' Builds a fresh ServerConn from the same arguments. Whether that connects or shows any window
    ''' is decided by ServerConn. clsEnvironment.NewServerConnection passes False for both window
    ''' flags, an empty process name, and the user name (empty before the login).
    ''' </summary>
    Public Sub New(ByVal bShowInitWindow As Boolean, ByVal sUser As String, ByVal sLanguage As String, _
                   ByVal bShowErrorMessage As Boolean, ByVal oEnvironment As clsEnvironment, ByVal sCurrentProcessName As String)
        m_oServerConn = New Global.ServerConn(bShowInitWindow, sUser, sLanguage, bShowErrorMessage, oEnvironment, sCurrentProcessName)
    End Sub

    ''' <summary>
    ''' clsEnvironment reads this to store the connection in the base's ServerObject, and compares
    ''' it by reference to tell whether the base's connection has changed.
    ''' </summary>
    Public ReadOnly Property ServerConn() As Global.ServerConn
        Get
            Return m_oServerConn
        End Get
    End Property

    ''' <summary>
    ''' The SOAP proxy of the wrapped ServerConn; Nothing after TearDown.
    ''' </summary>
    Private ReadOnly Property Proxy() As JoinNow.JoinNowServer.Server
        Get
            ' Read again on each use and never kept here, so each call uses whatever proxy the
            ' wrapped ServerConn holds at that moment. Every caller in this class tests
            ' Connected() before it touches the proxy.
            Return m_oServerConn.Proxy
        End Get
    End Property

#Region "Session"
    ''' <summary>
    ''' Only this member passes bNoErrorMessage on. The guarded calls below use ServerConn's
    ''' Connected() without arguments.
    ''' </summary>
    Public Function Connected(ByVal bNoErrorMessage As Boolean) As Boolean
        Return m_oServerConn.Connected(bNoErrorMessage)
    End Function

    Public ReadOnly Property URL() As String
        Get
            Return m_oServerConn.URL
        End Get
    End Property

    Public ReadOnly Property DownloadUrl() As String
        Get
            Return m_oServerConn.DownloadUrl
        End Get
    End Property

    ''' <summary>
    ''' Compared with the DornenoDbType values (0 Access, 1 SQL Server, 2 Oracle). Filters depend on
    ''' it for their date literals and upper-casing.
    ''' </summary>
    Public ReadOnly Property DatabaseType() As Integer
        Get
            Return m_oServerConn.DatabaseType
        End Get
    End Property

    ''' <summary>
    ''' The code ServerConn returns is passed back unchanged, and its meaning is set there. Like
    ''' every handed-on member, this has no Try, so an exception from ServerConn reaches the caller.
    ''' </summary>
    Public Function Login(ByVal sUser As String, ByVal sPassWord As String) As Integer
        Return m_oServerConn.Login(sUser, sPassWord)
    End Function

    Public Sub SetUser(ByVal sNewUser As String)
        m_oServerConn.SetUser(sNewUser)
    End Sub

    Public Function IsDornenoDirectUser(ByVal sUser As String) As Boolean
        Return m_oServerConn.IsDornenoDirectUser(sUser)
    End Function

    Public Function UseSingleLogon(ByVal sDomain As String) As Boolean
        Return m_oServerConn.UseSingleLogon(sDomain)
    End Function

    Public ReadOnly Property TruncateUserNamesForSingleLogon() As Boolean
        Get
            Return m_oServerConn.TruncateUserNamesForSingleLogon
        End Get
    End Property

    ''' <summary>
    ''' False when the server no longer accepts the session, or cannot be asked.
    ''' </summary>
    Public Function ValidateToken() As Boolean
        ' Both an exception from the server and a missing connection give False. A caller
        ' therefore cannot tell an expired session from a failed call, and the exception appears
        ' only in the log.
        Try
            If m_oServerConn.Connected() Then Return Proxy.ValidateToken()
        Catch ex As Exception
            LogError(ex, "clsServerConn.ValidateToken")
        End Try
        Return False
    End Function

    Public Sub TearDown()
        m_oServerConn.TearDown()
    End Sub

    Public Function GetServerVersion() As String
        Return m_oServerConn.GetServerVersion()
    End Function

    ''' <summary>
    ''' The full version (all four parts) with True, else major.minor.
    ''' </summary>
    Public Function GetClientVersion(ByVal bFullVersion As Boolean) As String
        ' Only the short form is cut down from the full version string.
        Dim sVersion As String = m_oServerConn.GetClientVersion()
        ' An empty version, or a request for the full one, returns the string as ServerConn gave
        ' it.
        If bFullVersion OrElse sVersion.Length = 0 Then Return sVersion
        Dim aParts() As String = sVersion.Split("."c)
        ' A version string without a dot has a single part and is returned unchanged. For example,
        ' "7" gives "7".
        If aParts.Length < 2 Then Return sVersion
        Return aParts(0) & "." & aParts(1)
    End Function

    Public Function IsMethodAvailable(ByVal sMethodName As String) As Boolean
        Return m_oServerConn.IsMethodAvailable(sMethodName)
    End Function

    ''' <summary>
    ''' These shared values come from ServerConn's shared properties, so every instance and
    ''' environment reads the same numbers.
    ''' </summary>
    Public Shared ReadOnly Property ClientTimeOffSet() As Integer
        Get
            Return Global.ServerConn.ClientTimeOffSet
        End Get
    End Property

    Public Shared ReadOnly Property MinStrictFilterLength() As Integer
        Get
            Return Global.ServerConn.MinStrictFilterLength
        End Get
    End Property

    Public Shared ReadOnly Property DisableCompression() As Integer
        Get
            Return Global.ServerConn.DisableCompression
        End Get
    End Property
#End Region

#Region "Options and configuration"
    ''' <summary>
    ''' A server option, asked once per instance. Not cached while there is no connection or
    ''' when the call fails; then False.
    ''' </summary>
    Private Function GetCachedOption(ByVal sOption As String) As Boolean
        ' The cache key is the option name exactly as the server takes it, so each property below
        ' must pass that name unchanged. All of those properties share this one table.
        Try
            If Not m_htOptions.ContainsKey(sOption) Then
                ' No connection gives False without storing anything, so a read after the
                ' connection comes up asks the server.
                If Not m_oServerConn.Connected() Then Return False
                ' The server's answer is stored as it comes and converted only on each read. If
                ' GetOption throws, nothing is stored, and the next read asks again.
                m_htOptions(sOption) = Proxy.GetOption(sOption)
            End If
            ' CBool runs on every read. If the stored value cannot convert, the Catch logs it and
            ' gives False, and the same happens on each later read.
            Return CBool(m_htOptions(sOption))
        Catch ex As Exception
            ' The log names the option, for example "clsServerConn.ShowFolderBooks", so a failing
            ' option can be found.
            LogError(ex, "clsServerConn." & sOption)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Each property in this group is one call to GetCachedOption. A new option needs its server
    ''' name passed here in the same way.
    ''' </summary>
    Public ReadOnly Property CustomItemTypeAllowed() As Boolean
        Get
            Return GetCachedOption("CustomItemTypeAllowed")
        End Get
    End Property

    Public ReadOnly Property ShowFolderBooks() As Boolean
        Get
            Return GetCachedOption("ShowFolderBooks")
        End Get
    End Property

    Public ReadOnly Property SkipTemplateSelection() As Boolean
        Get
            Return GetCachedOption("SkipTemplateSelection")
        End Get
    End Property

    Public ReadOnly Property MarkMailAsEmail() As Boolean
        Get
            Return GetCachedOption("MarkMailAsEmail")
        End Get
    End Property

    Public ReadOnly Property HideFolderTabsInLinkScreen() As Boolean
        Get
            Return GetCachedOption("HideFolderTabsInLinkScreen")
        End Get
    End Property

    Public ReadOnly Property USLocale() As Boolean
        Get
            Return GetCachedOption("USLocale")
        End Get
    End Property

    Public ReadOnly Property PostCodeEnabled() As Boolean
        Get
            Return GetCachedOption("PostCodeEnabled")
        End Get
    End Property

    Public ReadOnly Property PostcodeBAG() As Boolean
        Get
            Return GetCachedOption("PostcodeBAG")
        End Get
    End Property

    Public ReadOnly Property PostalCodeDontOverwriteStreetNames() As Boolean
        Get
            Return GetCachedOption("PostalCodeDontOverwriteStreetNames")
        End Get
    End Property

    Public ReadOnly Property MaxOneAddressSelection() As Boolean
        Get
            Return GetCachedOption("MaxOneAddressSelection")
        End Get
    End Property

    Public ReadOnly Property FilterAsXML() As Boolean
        Get
            ' FilterAsXML, and the two properties that follow, are neither cached nor guarded
            ' here. Their value and any exception come from ServerConn.
            Return m_oServerConn.FilterAsXML
        End Get
    End Property

    Public ReadOnly Property AppendFileDescriptionToAttachmentNames() As Boolean
        Get
            Return m_oServerConn.AppendFileDescriptionToAttachmentNames
        End Get
    End Property

    Public ReadOnly Property ExternalBookList() As String
        Get
            Return m_oServerConn.ExternalBookList
        End Get
    End Property

    ''' <summary>
    ''' The item types that head a tree of books, as "|DOCUMENT|FOLDER|...|". Asked once per
    ''' instance; "" while the server cannot be asked.
    ''' </summary>
    Public ReadOnly Property RootItemTypes() As String
        Get
            Try
                ' Both the not-asked test and the connection test must hold. A failed or
                ' unconnected read leaves the field Nothing, so the next read tries again.
                If m_sRootItemTypes Is Nothing AndAlso m_oServerConn.Connected() Then
                    m_sRootItemTypes = ConvertNull(Proxy.GetRootItemTypes())
                End If
            Catch ex As Exception
                LogError(ex, "clsServerConn.RootItemTypes")
            End Try
            ' ConvertNull again here, because the field is still Nothing when the server could not
            ' be asked.
            Return ConvertNull(m_sRootItemTypes)
        End Get
    End Property

    ''' <summary>
    ''' The fields a strict filter applies to. Asked once per instance.
    ''' </summary>
    Public ReadOnly Property IndexFieldList() As String
        Get
            Try
                ' Same pattern as RootItemTypes: asked only while the field is Nothing and the
                ' connection is up, and retried after a failure.
                If m_sIndexFieldList Is Nothing AndAlso m_oServerConn.Connected() Then
                    m_sIndexFieldList = ConvertNull(Proxy.GetIndexFieldList())
                End If
            Catch ex As Exception
                LogError(ex, "clsServerConn.IndexFieldList")
            End Try
            Return ConvertNull(m_sIndexFieldList)
        End Get
    End Property

    ''' <summary>
    ''' Width in characters of wide text boxes. Asked once per instance; 0 while the server
    ''' cannot be asked.
    ''' </summary>
    Public ReadOnly Property MaxListColumnWidth() As Integer
        Get
            Try
                If m_iMaxListColumnWidth < 0 AndAlso m_oServerConn.Connected() Then
                    ' The answer is stored even when it is negative. That leaves the field below 0
                    ' and causes a fresh request on the next read.
                    m_iMaxListColumnWidth = Proxy.GetMaxListColumnWidth()
                End If
            Catch ex As Exception
                LogError(ex, "clsServerConn.MaxListColumnWidth")
            End Try
            ' Clamps to 0 for callers. For example, before any answer the field is -1 and the
            ' result is 0; after an answer of 80 the result stays 80.
            Return Math.Max(m_iMaxListColumnWidth, 0)
        End Get
    End Property
#End Region

#Region "Books"
    Public Function GetBooks(ByVal sParentKey As String, ByVal sItemTypeKey As String, ByVal sNeededRights As String) As DataSet
        ' The books, profiles, lists and files that ServerConn offers are handed on without a Try.
        ' Their errors reach the caller, unlike the members that call the proxy directly.
        Return m_oServerConn.GetBooks(sParentKey, sItemTypeKey, sNeededRights)
    End Function

    Public Function GetItemParent(ByVal sItemKey As String) As String
        ' The name differs from ServerConn's: this is its GetParentDocument.
        Return m_oServerConn.GetParentDocument(sItemKey)
    End Function

    Public Function HasPersonalBooks() As Boolean
        Try
            ' The proxy-based members all follow this pattern: test the connection, call the
            ' proxy, log any exception, and return the type's empty value (False, Nothing or "").
            ' Failures therefore look the same as an empty answer.
            If m_oServerConn.Connected() Then Return Proxy.HasPersonalBooks()
        Catch ex As Exception
            LogError(ex, "clsServerConn.HasPersonalBooks")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Table ITEM_KEY, DESCRIPTION of the root item types the user may see.
    ''' </summary>
    Public Function GetValidRootItemTypesAsDataTable(Optional ByVal bIncludeFolder As Boolean = False) As DataTable
        Try
            ' Only the first table of the server's DataSet reaches the caller. Nothing comes back
            ' when the set is Nothing or has no tables.
            If m_oServerConn.Connected() Then Return FirstTable(Proxy.GetValidRootItemTypes(bIncludeFolder))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetValidRootItemTypesAsDataTable")
        End Try
        Return Nothing
    End Function

    Public Function GetItemTypeImageAsBytes(ByVal sItemTypeKey As String) As Byte()
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetItemTypeImageAsBytes(sItemTypeKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetItemTypeImageAsBytes")
        End Try
        Return Nothing
    End Function

    Public Function GetWordListKeyFromBookKey(ByVal sBookKey As String) As String
        Try
            ' ConvertNull gives callers "" rather than Nothing when the server answers with no
            ' key.
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetWordListKeyFromBookKey(sBookKey))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetWordListKeyFromBookKey")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Table ITEM_KEY, SINGULAR, PLURAL.
    ''' </summary>
    Public Function GetCustomItemTypes() As DataTable
        Try
            If m_oServerConn.Connected() Then Return FirstTable(Proxy.GetCustomItemTypes())
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetCustomItemTypes")
        End Try
        Return Nothing
    End Function

    Public Function GetAddressBooks() As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetAddressBooks())
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetAddressBooks")
        End Try
        Return String.Empty
    End Function

    Public Function GetFolderBooks() As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetFolderBooks())
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetFolderBooks")
        End Try
        Return String.Empty
    End Function

    Public Function GetBooksAsXML(ByVal sItemTypeKey As String, ByVal sNeededRights As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetBooksAsXML(sItemTypeKey, sNeededRights))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetBooksAsXML")
        End Try
        Return String.Empty
    End Function

    Public Function GetSubBooks(ByVal sParentKey As String, ByVal sExclusiveFolderKey As String) As DataSet
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetSubBooks(sParentKey, sExclusiveFolderKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetSubBooks")
        End Try
        Return Nothing
    End Function

    Public Function SearchSubBooks(ByVal sBookKey As String, ByVal sFilter As String, ByVal iLevel As Integer, ByVal iMaxResults As Integer) As DataSet
        Try
            ' The level and the result limit go to the server as given. No check or trimming is
            ' done here.
            If m_oServerConn.Connected() Then Return Proxy.SearchSubBooks(sBookKey, sFilter, iLevel, iMaxResults)
        Catch ex As Exception
            LogError(ex, "clsServerConn.SearchSubBooks")
        End Try
        Return Nothing
    End Function

    Public Function GetDefaultFolderBookKey(ByVal sBookKey As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetDefaultFolderBookKey(sBookKey))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetDefaultFolderBookKey")
        End Try
        Return String.Empty
    End Function

    Public Function IsLargeBook(ByVal sBookKey As String) As Boolean
        Try
            If m_oServerConn.Connected() Then Return Proxy.IsLargeBook(sBookKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.IsLargeBook")
        End Try
        Return False
    End Function

    Public Function AreHandledItemReadOnly(ByVal sBookKey As String) As Boolean
        Try
            If m_oServerConn.Connected() Then Return Proxy.AreHandledItemReadOnly(sBookKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.AreHandledItemReadOnly")
        End Try
        Return False
    End Function
#End Region

#Region "Profiles and lists"
    Public Function GetItemProfile(ByVal sBookKey As String, ByVal bListView As Boolean, ByVal bFormView As Boolean) As DataSet
        ' Handed on without a Try, so exceptions from ServerConn reach the caller.
        Return m_oServerConn.GetItemProfile(sBookKey, bListView, bFormView)
    End Function

    ''' <summary>
    ''' The profile rows (FIELD, MANDATORY, ...) of one item profile.
    ''' </summary>
    Public Function GetItemProfileByKey(ByVal sProfileKey As String, ByVal bListView As Boolean, ByVal bFormView As Boolean) As DataTable
        Try
            ' Only the first table is returned; any further tables in the server's answer are
            ' dropped.
            If m_oServerConn.Connected() Then Return FirstTable(Proxy.GetItemProfileByKey(sProfileKey, bListView, bFormView))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetItemProfileByKey")
        End Try
        Return Nothing
    End Function

    Public Function GetAddressContactProfile(ByVal sBookKey As String) As DataSet
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetAddressContactProfile(sBookKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetAddressContactProfile")
        End Try
        Return Nothing
    End Function

    Public Function GetRelatedItemProfile(ByVal sItemKey As String, ByVal sItemTypeKey As String) As DataSet
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetRelatedItemProfile(sItemKey, sItemTypeKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetRelatedItemProfile")
        End Try
        Return Nothing
    End Function

    Public Function GetRelatedItems(ByVal sItemKey As String, ByVal sItemTypeKey As String) As DataSet
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetRelatedItems(sItemKey, sItemTypeKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetRelatedItems")
        End Try
        Return Nothing
    End Function

    Public Function GetListItems(ByVal sFields As String, ByVal sFilter As String, ByVal sProcessName As String, ByVal bIsSaveForm As Boolean) As DataSet
        Return m_oServerConn.GetListItems(sFields, sFilter, sProcessName, bIsSaveForm)
    End Function

    ''' <summary>
    ''' The list of a book with the filter given as XML (see FilterAsXML).
    ''' </summary>
    Public Function GetFilteredListItems(ByVal sFields As String, ByVal sFilterXml As String, ByVal sProcessName As String, _
                                         ByVal bHideProcessed As Boolean, ByVal sPrefix As String, ByVal sBookKey As String) As DataSet
        Try
            ' The proxy method is GetFilteredListItemsInBook. The name differs here, and the
            ' argument order is kept as given.
            If m_oServerConn.Connected() Then Return Proxy.GetFilteredListItemsInBook(sFields, sFilterXml, sProcessName, bHideProcessed, sPrefix, sBookKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetFilteredListItems")
        End Try
        Return Nothing
    End Function

    Public Function GetHierarchicalBookListItems(ByVal sBookKey As String, ByVal bDeepestLevel As Boolean, ByVal saColumns() As String, _
                                                 ByVal saFilters() As String, ByVal sFields As String, ByVal sFilter As String, _
                                                 ByVal sProcessName As String, ByVal sPrefix As String, ByVal bHideProcessed As Boolean) As DataSet
        Try
            ' The column and filter arrays go to the server as they are. Matching their lengths is
            ' left to the caller and the server.
            If m_oServerConn.Connected() Then Return Proxy.GetHierarchicalBookListItems(sBookKey, bDeepestLevel, saColumns, saFilters, sFields, sFilter, sProcessName, sPrefix, bHideProcessed)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetHierarchicalBookListItems")
        End Try
        Return Nothing
    End Function

    Public Function GetFolderTabs(ByVal sFolderKey As String) As DataSet
        Try
            If m_oServerConn.Connected() Then Return Proxy.GetFolderTabs(sFolderKey)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetFolderTabs")
        End Try
        Return Nothing
    End Function

    Public Function GetTable(ByVal sTableKey As String, ByVal sTableChildType As String, ByVal sText As String, ByVal bLargeTable As Boolean, _
                             ByVal iTableLevel As Integer, ByVal htPrevValues As Hashtable, ByVal sParentKey As String, ByVal bFindFromHierarchy As Boolean) As DataSet
        ' Handed on. The previous values in htPrevValues go to ServerConn unchanged.
        Return m_oServerConn.GetTable(sTableKey, sTableChildType, sText, bLargeTable, iTableLevel, htPrevValues, sParentKey, bFindFromHierarchy)
    End Function

    ''' <summary>
    ''' The three overloads each add one parameter and go to the ServerConn overload with the same
    ''' parameters. They add no defaults of their own.
    ''' </summary>
    Public Function GetRelItemFieldValues(ByVal sRelItemTypeKey As String, ByVal sRelItemKey As String, ByVal sDocumentBookKey As String) As String
        Return m_oServerConn.GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey)
    End Function

    Public Function GetRelItemFieldValues(ByVal sRelItemTypeKey As String, ByVal sRelItemKey As String, ByVal sDocumentBookKey As String, ByVal sFolderTabValue As String) As String
        Return m_oServerConn.GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey, sFolderTabValue)
    End Function

    Public Function GetRelItemFieldValues(ByVal sRelItemTypeKey As String, ByVal sRelItemKey As String, ByVal sDocumentBookKey As String, ByVal sFolderTabValue As String, ByVal sTableBookKey As String) As String
        Return m_oServerConn.GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey, sFolderTabValue, sTableBookKey)
    End Function

    Public Function GetMergeFieldMacros() As String()
        Try
            ' Gives Nothing, not an empty array, when there is no connection or the call fails, so
            ' callers must test for Nothing.
            If m_oServerConn.Connected() Then Return Proxy.GetMergeFieldMacros()
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetMergeFieldMacros")
        End Try
        Return Nothing
    End Function

    Public Function GetTemplatesForProcess(ByVal sBookKey As String, ByVal sProcessName As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetTemplatesForProcess(sBookKey, sProcessName))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetTemplatesForProcess")
        End Try
        Return String.Empty
    End Function

    Public Function GetEmailRelatedData(ByVal sEmailAddress As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetEmailRelatedData(sEmailAddress))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetEmailRelatedData")
        End Try
        Return String.Empty
    End Function

    Public Function FindPostCode(ByVal sLow As String, ByVal sHigh As String, ByVal lHouseNumber As Long, ByVal sPostCode As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.FindPostCode(sLow, sHigh, lHouseNumber, sPostCode))
        Catch ex As Exception
            LogError(ex, "clsServerConn.FindPostCode")
        End Try
        Return String.Empty
    End Function

    Public Function AddresseeIsAlive(ByVal sAddressItemKey As String) As Boolean
        Return m_oServerConn.AddresseeIsAlive(sAddressItemKey)
    End Function
#End Region

#Region "Items and check-out"
    ''' <summary>
    ''' Lets the server check the items XML. sWarningMessage gets "warnings||errors" or "".
    ''' </summary>
    Public Function ValidateItem(ByVal sItemsXml As String, ByRef sWarningMessage As String) As Boolean
        Dim bValid As Boolean = False
        Try
            ' The server fills sWarningMessage through ByRef. Without a connection, the caller's
            ' own value stays in it.
            If m_oServerConn.Connected() Then bValid = Proxy.ValidateItem(sItemsXml, sWarningMessage)
        Catch ex As Exception
            LogError(ex, "clsServerConn.ValidateItem")
            ' After an exception, sWarningMessage may still hold the caller's value or a partial
            ' one. Only the ConvertNull below is sure to run.
            bValid = False
        End Try
        ' Runs on every path, so the caller never gets Nothing back in sWarningMessage.
        sWarningMessage = ConvertNull(sWarningMessage)
        Return bValid
    End Function

    Public Sub InsertItem(ByVal sXML As String, ByVal sExtension As String)
        m_oServerConn.InsertItem(sXML, sExtension)
    End Sub

    Public Function MayCheckInOutItem(ByVal sDocKey As String) As CheckInOutStatus
        ' The integer from ServerConn is cast without any check, so a value outside
        ' CheckInOutStatus passes through as a bare number.
        Return CType(m_oServerConn.MayCheckInOutItem(sDocKey), CheckInOutStatus)
    End Function

    Public Function GetCheckOutAlert(ByVal sDocKey As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetCheckOutAlert(sDocKey))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetCheckOutAlert")
        End Try
        Return String.Empty
    End Function

    Public Sub CheckOutDocument(ByVal sDocKey As String)
        m_oServerConn.CheckOutDocument(sDocKey)
    End Sub

    Public Sub CheckInDocument(ByVal sDocKey As String)
        m_oServerConn.CheckInDocument(sDocKey)
    End Sub

    Public Function GetDocumentName(ByVal sOdmaKey As String) As String
        Return m_oServerConn.GetDocumentName(sOdmaKey)
    End Function

    Public Function GetAuthor(ByVal sOdmaKey As String) As String
        Return m_oServerConn.GetAuthor(sOdmaKey)
    End Function

    Public Function GetPDFFileName(ByVal sItemKey As String) As String
        Try
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetPDFFileName(sItemKey))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetPDFFileName")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' "1" when the item is visible, "0" when hidden.
    ''' </summary>
    Public Function GetItemVisible(ByVal sItemKey As String) As String
        Try
            ' Besides "1" and "0", the result can be "" when there is no connection or the call
            ' fails. Callers must compare with "1" or "0" explicitly rather than treat anything
            ' else as one of them.
            If m_oServerConn.Connected() Then Return ConvertNull(Proxy.GetItemVisible(sItemKey))
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetItemVisible")
        End Try
        Return String.Empty
    End Function

    Public Sub SetItemVisible(ByVal sItemKey As String, ByVal sVisible As String)
        Try
            ' Without a connection this does nothing, and a failure is only logged, so the caller
            ' is not told the visibility stayed unchanged.
            If m_oServerConn.Connected() Then Proxy.SetItemVisible(sItemKey, sVisible)
        Catch ex As Exception
            LogError(ex, "clsServerConn.SetItemVisible")
        End Try
    End Sub

    Public Function GetBlobItems(ByVal sDocumentKey As String, ByVal sProcessName As String) As String
        Return m_oServerConn.GetBlobItems(sDocumentKey, sProcessName)
    End Function

    ''' <summary>
    ''' Table LINKED_ITEMS plus one table of files per linked item.
    ''' </summary>
    Public Function GetFolderBlobItems(ByVal sItemKey As String, ByVal sProcessName As String) As DataSet
        Try
            ' The whole DataSet is returned, because the linked-items table and the file tables
            ' belong together. FirstTable is not used here.
            If m_oServerConn.Connected() Then Return Proxy.GetFolderBlobItems(sItemKey, sProcessName)
        Catch ex As Exception
            LogError(ex, "clsServerConn.GetFolderBlobItems")
        End Try
        Return Nothing
    End Function
#End Region

#Region "Files"
    Public Function GetExtension(ByVal sItemKey As String) As String
        ' Handed on without a Try. The extension's form is set by ServerConn.
        Return m_oServerConn.GetExtension(sItemKey)
    End Function

    Public Function SetExtension(ByVal sItemKey As String, ByVal sNewExtension As String) As Boolean
        ' As DornenoOoxmlDocType documents, the extension given here is upper case without a dot,
        ' for example "DOCM".
        Return m_oServerConn.SetExtension(sItemKey, sNewExtension)
    End Function

    Public Function IsReadOnly(ByVal sItemKey As String) As Boolean
        Return m_oServerConn.IsReadOnly(sItemKey)
    End Function

    Public Function HasAccess(ByVal sItemKey As String) As Boolean
        Return m_oServerConn.HasAccess(sItemKey)
    End Function

    Public Function GetFileProperties(ByVal sItemKey As String) As String
        Return m_oServerConn.GetFileProperties(sItemKey)
    End Function

    Public Sub SetFileSubject(ByVal sItemKey As String, ByVal sSubject As String)
        m_oServerConn.SetFileSubject(sItemKey, sSubject)
    End Sub

    Public Function FileLockedBy(ByVal sBlobKey As String) As String
        Return m_oServerConn.FileLockedBy(sBlobKey)
    End Function

    Public Function LockFile(ByVal sBlobKey As String) As Boolean
        ' This class keeps no record of locks. Matching each LockFile with an UnlockFile is left
        ' to the caller.
        Return m_oServerConn.LockFile(sBlobKey)
    End Function

    Public Function UnlockFile(ByVal sBlobKey As String) As Boolean
        Return m_oServerConn.UnlockFile(sBlobKey)
    End Function

    Public Sub MergeRTFFile(ByVal sDocumentItemKey As String, ByVal sBlobItemKey As String, ByVal sTemplate As String)
        m_oServerConn.MergeRTFFile(sDocumentItemKey, sBlobItemKey, sTemplate)
    End Sub

    Public Function GetDotMergeFile(ByVal sBlobItemKey As String, ByVal sTemplate As String, ByRef lFileSize As Long) As String
        Return m_oServerConn.GetDotMergeFile(sBlobItemKey, sTemplate, lFileSize)
    End Function

    Public Function DownloadFile(ByVal sItemKey As String, ByRef lFileSize As Long) As String
        ' lFileSize is filled through ByRef by ServerConn. No download state is kept here between
        ' DownloadFile and EndFileDownload.
        Return m_oServerConn.DownloadFile(sItemKey, lFileSize)
    End Function

    Public Sub EndFileDownload(ByVal sItemKey As String, ByVal sFile As String)
        m_oServerConn.EndFileDownload(sItemKey, sFile)
    End Sub

    Public Function StartFileUpload(ByVal sItemKey As String) As String
        ' No upload state is kept here. The caller carries the item key and the file name returned
        ' by StartFileUpload through SetFilePart and EndFileUpload.
        Return m_oServerConn.StartFileUpload(sItemKey)
    End Function

    Public Function SetFilePart(ByVal sItemKey As String, ByVal sFile As String, ByVal btFilePart() As Byte, ByVal lOffset As Long) As Boolean
        ' Each part goes at the offset the caller gives. Offsets are neither tracked nor checked
        ' here.
        Return m_oServerConn.SetFilePart(sItemKey, sFile, btFilePart, lOffset)
    End Function

    Public Function EndFileUpload(ByVal sItemKey As String, ByVal sTempFile As String, ByVal bCreateFileVersion As Boolean) As Boolean
        Return m_oServerConn.EndFileUpload(sItemKey, sTempFile, bCreateFileVersion)
    End Function
#End Region

    Private Shared Function FirstTable(ByVal ds As DataSet) As DataTable
        ' Example: a DataSet with no tables gives Nothing, the same as a missing DataSet. With
        ' three tables, only the first is returned.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Nothing
        Return ds.Tables(0)
    End Function

End Class
