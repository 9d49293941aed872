Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' The client's shared state and helpers: the environments, the string table, the key
''' conversions, window look-ups and the small text helpers of the forms. Where JoinNow.Common
''' has the same member, it is handed on to it, so both assemblies share one current environment
''' and one string table.
''' </summary>
Public Module mdlGlobal

    ''' <summary>
    ''' Settings of an environment that clsEnvironment.DornenoConfig reads; the name is the stored
    ''' value's name in the environment's Config settings. The numbers are fixed: the PowerPoint
    ''' add-in asks for 2, the folder in which new files are saved.
    ''' </summary>
    Public Enum RegSettingKey
        WorkDir = 0
        rsDownLoadPacketSize = 1
        rsTempDirectory = 2
        rsDatabaseUrl = 3
    End Enum

    ''' <summary>
    ''' What the server's MayCheckInOutItem says of a document (ServerConn hands the number on).
    ''' The parts use several names for the same state. 0 has no name: no connection, or check-in
    ''' and check-out do not apply to the item.
    ''' </summary>
    Public Enum CheckInOutStatus
        ''' <summary>Not checked out; the user may check it out.</summary>
        Checkoutable = 1
        NotCheckedOutAndShouldBeCheckedOut = 1
        ''' <summary>Checked out by this user.</summary>
        OwnerCheckedOut = 2
        AlreadyCheckedOutByMe = 2
        ''' <summary>Checked out by another user.</summary>
        CheckedOut = 3
        checkedOutByOther = 3
    End Enum

    ''' <summary>
    ''' GroupWise globals: set by the GroupWise integration when it saves without a window handle.
    ''' With no client window either of them makes the save dialog work in GroupWise mode.
    ''' </summary>
    Public ws_mail_allusers_subscribe As Boolean = False
    Public m_bGroupwiseNoHwnd As Boolean = False

    ''' <summary>
    ''' The key of the customer word list of the book last chosen in the save dialog;
    ''' mdlWordList.ReplaceCustomNames uses that list besides the general one.
    ''' </summary>
    Public WordListKey As String = String.Empty

    Private m_lstEnvironments As List(Of clsEnvironment)
    Private ReadOnly m_oEnvironmentsLock As New Object

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Private Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Private Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    End Function

#Region "Environments"

    ''' <summary>
    ''' The environments in the user's settings (JoinNow.Common.Environments), each as one
    ''' clsEnvironment object for the life of the process, so that its user and connection stay
    ''' when another environment is chosen and chosen back.
    ''' </summary>
    Public ReadOnly Property Environments() As List(Of clsEnvironment)
        Get
            SyncLock m_oEnvironmentsLock
                If m_lstEnvironments Is Nothing Then LoadEnvironments()
                Return m_lstEnvironments
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Reads the environments from the settings again. An environment known already keeps its
    ''' object (compared by EnvironmentKey, without case); new ones are added, removed ones go.
    ''' </summary>
    Private Sub LoadEnvironments()
        Dim lstEnvironments As New List(Of clsEnvironment)
        Try
            For Each oSetting As JoinNowEnvironment In JoinNow.Common.Environments
                Dim oEnvironment As clsEnvironment = FindEnvironment(m_lstEnvironments, oSetting.EnvironmentKey)
                If oEnvironment Is Nothing Then oEnvironment = New clsEnvironment(oSetting.EnvironmentDescription, oSetting.EnvironmentKey)
                lstEnvironments.Add(oEnvironment)
            Next
        Catch ex As Exception
            LogError(ex, "mdlGlobal.LoadEnvironments")
        End Try
        m_lstEnvironments = lstEnvironments
    End Sub

    Private Function FindEnvironment(ByVal lstEnvironments As List(Of clsEnvironment), ByVal sEnvironmentKey As String) As clsEnvironment
        If lstEnvironments IsNot Nothing Then
            For Each oEnvironment As clsEnvironment In lstEnvironments
                If String.Compare(oEnvironment.EnvironmentKey, sEnvironmentKey, True) = 0 Then Return oEnvironment
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The environment in use. It is the one JoinNow.Common.CurrentEnvironment holds (the first
    ''' environment of the settings until another is set), so both assemblies work in the same
    ''' environment. When JoinNow itself set a plain JoinNowEnvironment there, it is replaced by
    ''' the clsEnvironment of the same key, which takes over its connection and user if it has
    ''' none. Nothing when no environment is configured.
    ''' </summary>
    Public Property CurrentEnvironment() As clsEnvironment
        Get
            Dim oSetting As JoinNowEnvironment = JoinNow.Common.CurrentEnvironment
            If oSetting Is Nothing OrElse TypeOf oSetting Is clsEnvironment Then Return oSetting

            Dim oEnvironment As clsEnvironment
            SyncLock m_oEnvironmentsLock
                If m_lstEnvironments Is Nothing Then LoadEnvironments()
                oEnvironment = FindEnvironment(m_lstEnvironments, oSetting.EnvironmentKey)
                If oEnvironment Is Nothing Then
                    oEnvironment = New clsEnvironment(oSetting.EnvironmentDescription, oSetting.EnvironmentKey)
                    m_lstEnvironments.Add(oEnvironment)
                End If
            End SyncLock

            ' Through the base type, so the JoinNow connection and user are taken as they are.
            Dim oBase As JoinNowEnvironment = oEnvironment
            If oBase.ServerObject Is Nothing Then oBase.ServerObject = oSetting.ServerObject
            If oBase.User Is Nothing Then oBase.User = oSetting.User
            JoinNow.Common.CurrentEnvironment = oEnvironment
            Return oEnvironment
        End Get
        Set(ByVal Value As clsEnvironment)
            JoinNow.Common.CurrentEnvironment = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the environments from the settings again and lists them in the combo box, the
    ''' current one selected. Combo box and label show only when there is more than one.
    ''' </summary>
    Public Sub AddEnvironmentsFromRegistry(ByVal cmbEnvironments As ComboBox, ByVal lblEnvironment As Label)
        Try
            SyncLock m_oEnvironmentsLock
                LoadEnvironments()
            End SyncLock
            Dim oCurrent As clsEnvironment = CurrentEnvironment

            cmbEnvironments.Items.Clear()
            For Each oEnvironment As clsEnvironment In Environments
                cmbEnvironments.Items.Add(oEnvironment)
                If oCurrent IsNot Nothing AndAlso String.Compare(oEnvironment.EnvironmentKey, oCurrent.EnvironmentKey, True) = 0 Then
                    cmbEnvironments.SelectedItem = oEnvironment
                End If
            Next

            cmbEnvironments.Visible = cmbEnvironments.Items.Count > 1
            lblEnvironment.Visible = cmbEnvironments.Visible
        Catch ex As Exception
            LogError(ex, "mdlGlobal.AddEnvironmentsFromRegistry")
        End Try
    End Sub

    ''' <summary>
    ''' The environment whose ODMA prefix (e.g. "::ODMA\DECOSDOC2\") is given, compared without
    ''' case; Nothing when none has it.
    ''' </summary>
    Public Function GetEnvironmentFromOdmaPrefix(ByVal sOdmaPrefix As String) As clsEnvironment
        Try
            For Each oEnvironment As clsEnvironment In Environments
                If String.Compare(oEnvironment.ODMAPrefix, sOdmaPrefix, True) = 0 Then Return oEnvironment
            Next
        Catch ex As Exception
            LogError(ex, "mdlGlobal.GetEnvironmentFromOdmaPrefix")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A setting of the current environment (see clsEnvironment.DornenoConfig); empty when no
    ''' environment is configured.
    ''' </summary>
    Public Function DornenoConfig(ByVal rkSetting As RegSettingKey) As String
        Dim oEnvironment As clsEnvironment = CurrentEnvironment
        If oEnvironment Is Nothing Then Return String.Empty
        Return oEnvironment.DornenoConfig(rkSetting)
    End Function

    ''' <summary>
    ''' A value of the current environment's Config settings, or the default when it has none.
    ''' </summary>
    Public Function DornenoConfig(ByVal sSetting As String, ByVal sDefault As String) As String
        Dim oEnvironment As clsEnvironment = CurrentEnvironment
        If oEnvironment Is Nothing Then Return sDefault
        Return oEnvironment.DornenoConfig(sSetting, sDefault)
    End Function

#End Region

#Region "Errors, strings and values"

    Public Sub LogError(ByVal ex As Exception, ByVal sWhere As String)
        JoinNow.Common.LogError(ex, sWhere)
    End Sub

    ''' <summary>
    ''' A text of the shared string table (JoinNow's Strings) in the user's language; empty when
    ''' the table has none, so that callers can fall back (frmSelectFile uses "document" then).
    ''' </summary>
    Public Function LoadString(ByVal sId As String) As String
        Return If(JoinNow.Common.FindString(sId), String.Empty)
    End Function

    ''' <summary>Nothing and DBNull give an empty string, anything else its text.</summary>
    Public Function ConvertNull(ByVal oValue As Object) As String
        Return JoinNow.Common.ConvertNull(oValue)
    End Function

    ''' <summary>The text with its first character in upper case.</summary>
    Public Function FirstUpper(ByVal sText As String) As String
        If String.IsNullOrEmpty(sText) Then Return String.Empty
        Return Char.ToUpper(sText.Chars(0)) & sText.Substring(1)
    End Function

    ''' <summary>The text with &amp;, &lt;, &gt;, quotes and apostrophes as XML entities.</summary>
    Public Function XMLEncode(ByVal sText As String) As String
        If String.IsNullOrEmpty(sText) Then Return String.Empty
        Return sText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
    End Function

    ''' <summary>
    ''' The text as the server puts it into an SQL string literal: apostrophes doubled. The same
    ''' for every database type.
    ''' </summary>
    Public Function SQLEncode(ByVal sText As String, ByVal dbType As DornenoDbType) As String
        If String.IsNullOrEmpty(sText) Then Return String.Empty
        Return sText.Replace("'", "''")
    End Function

    ''' <summary>
    ''' The text of the child element (or else the attribute) of the node with that name; empty
    ''' when it has neither.
    ''' </summary>
    Public Function GetXmlNodeValue(ByVal xmlNode As XmlNode, ByVal sName As String) As String
        If xmlNode Is Nothing Then Return String.Empty
        Dim xmlChild As XmlNode = xmlNode.Item(sName)
        If xmlChild IsNot Nothing Then Return xmlChild.InnerText
        If xmlNode.Attributes IsNot Nothing AndAlso xmlNode.Attributes(sName) IsNot Nothing Then Return xmlNode.Attributes(sName).Value
        Return String.Empty
    End Function

    ''' <summary>The upper bound of the array, -1 for Nothing.</summary>
    Public Function GetUbound(ByVal arr As Array) As Integer
        If arr Is Nothing Then Return -1
        Return arr.GetUpperBound(0)
    End Function

    Public Function Date2Timestamp(ByVal dtDate As Date) As String
        Return JoinNow.Common.Date2Timestamp(dtDate)
    End Function

    ''' <summary>
    ''' The date of a "yyyyMMddHHmmss..." timestamp, with or without its time; Nothing
    ''' (Date.MinValue) when the text is no timestamp.
    ''' </summary>
    Public Function Timestamp2Date(ByVal sTimestamp As String, ByVal bIncludeTime As Boolean) As Date
        Try
            Dim dtDate As Date = JoinNow.Common.Timestamp2Date(sTimestamp)
            Return If(bIncludeTime, dtDate, dtDate.Date)
        Catch
            Return Date.MinValue
        End Try
    End Function

#End Region

#Region "Keys and files"

    ''' <summary>A new 32-character item key.</summary>
    Public Function DornenoGetUID() As String
        Return JoinNow.Common.DornenoGetUID()
    End Function

    ''' <summary>The item key in an ODMA id; a plain key comes back as it is.</summary>
    Public Function Odma2Dorneno(ByVal sOdmaKey As String, Optional ByVal oEnvironment As clsEnvironment = Nothing) As String
        Return JoinNow.Common.Odma2Dorneno(sOdmaKey, If(oEnvironment, CurrentEnvironment))
    End Function

    ''' <summary>
    ''' The ODMA id of the key in the environment (the current one for Nothing): its ODMA prefix,
    ''' the key, "$" and the name where one is given, and the extension, to which a missing dot is added. An ODMA id given as key is
    ''' rebuilt for the environment.
    ''' </summary>
    Public Function Dorneno2Odma(ByVal sKey As String, ByVal sName As String, ByVal sExtension As String, ByVal oEnvironment As clsEnvironment) As String
        Return JoinNow.Common.Dorneno2Odma(Odma2Dorneno(sKey), If(oEnvironment, CurrentEnvironment), sName, If(sExtension = "" OrElse sExtension.StartsWith("."), sExtension, "." & sExtension))
    End Function

    ''' <summary>Unpacks a Dz container (a download) into the target file.</summary>
    Public Function Extract(ByVal sSourceFile As String, ByVal sTargetFile As String) As Boolean
        Return Dorneno.DornenoSec.ExtractFile(sSourceFile, sTargetFile)
    End Function

    ''' <summary>Packs the file into a Dz container for an upload.</summary>
    Public Function Compress(ByVal sSourceFile As String, ByVal sTargetFile As String) As Boolean
        Return JoinNow.Common.Compress(sSourceFile, sTargetFile)
    End Function

    ''' <summary>mdlFormsGlobal.SetBlobItemKey, for the callers that name it through mdlGlobal.</summary>
    Public Function SetBlobItemKey(ByVal doc As Object, ByVal bNewKey As Boolean, Optional ByVal bSaveAsUI As Boolean = False) As String
        Return mdlFormsGlobal.SetBlobItemKey(doc, bNewKey, bSaveAsUI)
    End Function

#End Region

#Region "Windows of the host program"

    ''' <summary>Whether the window belongs to Word.</summary>
    Public Function IsWordHwnd(ByVal iHwnd As Integer) As Boolean
        Return JoinNow.Common.IsWordHwnd(iHwnd)
    End Function

    ''' <summary>Whether the window is Visio's main window (window class "VISIOA").</summary>
    Public Function IsVisioHwnd(ByVal iHwnd As Integer) As Boolean
        If iHwnd = 0 Then Return False
        Try
            Dim sbClassName As New StringBuilder(256)
            GetClassName(New IntPtr(iHwnd), sbClassName, sbClassName.Capacity)
            Return String.Compare(sbClassName.ToString(), "VISIOA", True) = 0
        Catch ex As Exception
            Trace.WriteLine(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The program file name (e.g. "OUTLOOK.EXE") of the process that owns the window; empty for
    ''' 0 or when it cannot be found out.
    ''' </summary>
    Public Function DornenoGetHwndProcessName(ByVal iHwnd As Integer) As String
        If iHwnd = 0 Then Return String.Empty
        Try
            Dim iProcessId As Integer
            GetWindowThreadProcessId(New IntPtr(iHwnd), iProcessId)
            If iProcessId = 0 Then Return String.Empty
            Dim oProcess As Process = Process.GetProcessById(iProcessId)
            Try
                Return oProcess.MainModule.ModuleName
            Catch
                Return oProcess.ProcessName.ToUpper() & ".EXE"
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex)
            Return String.Empty
        End Try
    End Function

#End Region

#Region "Input masks"

    ''' <summary>
    ''' The empty template of an input mask, as AddInputMaskToValue lays values out: each input
    ''' position shows sPrompt, a literal ("\" and the character after it) shows itself, "~"
    ''' shows nothing. htPos gets, per template position of an input, the mask character there.
    ''' Mask "99\-99" gives "__-__" with positions 0, 1, 3 and 4.
    ''' </summary>
    Public Function GetDefaultInputMaskValue(ByVal sInputMask As String, ByVal htPos As Hashtable, ByVal sPrompt As String) As String
        Dim sbTemplate As New StringBuilder
        Dim bLiteral As Boolean = False
        Try
            If htPos IsNot Nothing Then htPos.Clear()
            For Each cMaskChar As Char In sInputMask
                If bLiteral Then
                    sbTemplate.Append(cMaskChar)
                    bLiteral = False
                ElseIf cMaskChar = "\"c Then
                    bLiteral = True
                ElseIf cMaskChar <> "~"c Then
                    If htPos IsNot Nothing Then htPos(sbTemplate.Length) = cMaskChar
                    sbTemplate.Append(sPrompt)
                End If
            Next
        Catch ex As Exception
            LogError(ex, "mdlGlobal.GetDefaultInputMaskValue")
        End Try
        Return sbTemplate.ToString()
    End Function

    ''' <summary>
    ''' Handles a key in a text box with an input mask (the template from
    ''' GetDefaultInputMaskValue and its positions): a character goes into the next input position
    ''' from the caret if the mask character there allows it (0 9 # digits, L ? letters, A a
    ''' letters or digits, anything else any character); Backspace clears the input position
    ''' before the caret, "Delete" the one at it (or all in the selection). Returns True when the
    ''' key was handled here; False without a mask, for other control keys, or when sender is no
    ''' text box.
    ''' </summary>
    Public Function HandleMaskTextChange(ByVal sender As Object, ByVal sInputMask As String, ByVal sDisplayValueMask As String, ByVal sKey As String, ByVal htPos As Hashtable) As Boolean
        Try
            Dim txtBox As TextBoxBase = TryCast(sender, TextBoxBase)
            If txtBox Is Nothing OrElse String.IsNullOrEmpty(sInputMask) OrElse String.IsNullOrEmpty(sDisplayValueMask) _
                OrElse htPos Is Nothing OrElse htPos.Count = 0 OrElse String.IsNullOrEmpty(sKey) Then Return False

            Dim bDelete As Boolean = String.Compare(sKey, Keys.Delete.ToString(), True) = 0
            Dim bBack As Boolean = sKey = ControlChars.Back
            If Not bDelete AndAlso Not bBack AndAlso (sKey.Length <> 1 OrElse Char.IsControl(sKey.Chars(0))) Then Return False

            Dim acText As Char() = txtBox.Text.ToCharArray()
            If acText.Length <> sDisplayValueMask.Length Then acText = sDisplayValueMask.ToCharArray()
            Dim iPos As Integer = Math.Min(txtBox.SelectionStart, acText.Length)

            If bDelete OrElse bBack Then
                If txtBox.SelectionLength > 0 Then
                    For i As Integer = iPos To Math.Min(iPos + txtBox.SelectionLength, acText.Length) - 1
                        If htPos.ContainsKey(i) Then acText(i) = sDisplayValueMask.Chars(i)
                    Next
                ElseIf bDelete Then
                    If htPos.ContainsKey(iPos) Then acText(iPos) = sDisplayValueMask.Chars(iPos)
                Else
                    iPos -= 1
                    Do While iPos >= 0 AndAlso Not htPos.ContainsKey(iPos)
                        iPos -= 1
                    Loop
                    If iPos < 0 Then iPos = 0 Else acText(iPos) = sDisplayValueMask.Chars(iPos)
                End If
            Else
                Do While iPos < acText.Length AndAlso Not htPos.ContainsKey(iPos)
                    iPos += 1
                Loop
                If iPos < acText.Length AndAlso MaskAllows(CChar(htPos(iPos)), sKey.Chars(0)) Then
                    acText(iPos) = sKey.Chars(0)
                    iPos += 1
                    Do While iPos < acText.Length AndAlso Not htPos.ContainsKey(iPos)
                        iPos += 1
                    Loop
                Else
                    Return True
                End If
            End If

            txtBox.Text = New String(acText)
            txtBox.SelectionStart = Math.Max(0, Math.Min(iPos, acText.Length))
            txtBox.SelectionLength = 0
            Return True
        Catch ex As Exception
            LogError(ex, "mdlGlobal.HandleMaskTextChange")
        End Try
        Return False
    End Function

    Private Function MaskAllows(ByVal cMaskChar As Char, ByVal cInput As Char) As Boolean
        Select Case cMaskChar
            Case "0"c, "9"c, "#"c
                Return Char.IsDigit(cInput)
            Case "L"c, "?"c
                Return Char.IsLetter(cInput)
            Case "A"c, "a"c
                Return Char.IsLetterOrDigit(cInput)
            Case Else
                Return True
        End Select
    End Function

#End Region

End Module
