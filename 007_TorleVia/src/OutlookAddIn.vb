' Adds an Outlook toolbar with a save button to the main explorer window, and adds Send&Save and
' Attach buttons to the Standard bar of mail windows. The constructor starts tracing and hooks the
' Inspectors collection, so every window Outlook opens later raises NewInspector. Initialize
' creates the explorer toolbar, either at once or from a background thread that polls until an
' explorer exists. Each new window is filtered by its caption and by registry settings, and the
' shared m_SendButton and m_AttachButton fields are rebound to whichever window was opened last.
' The click handlers wrap the current or sent item in OutlookItem, which does the saving or
' attaching.
Option Explicit On 
Imports System.Windows.Forms
Imports System.Threading
Imports FenbeTra

Partial Public Class OutlookAddIn

    Private m_Application As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Bound with WithEvents so m_Button_Click fires; it is reassigned whenever the toolbar is
    ''' rebuilt or an existing button is reused.
    ''' </summary>
    Private WithEvents m_Button As Microsoft.Office.Core.CommandBarButton
    ''' <summary>
    ''' Shared by all inspector windows; FindButtons and NewInspector repoint it to the buttons of
    ''' the window opened most recently.
    ''' </summary>
    Private WithEvents m_SendButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents m_AttachButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents m_Inspectors As Microsoft.Office.Interop.Outlook.Inspectors
    ''' <summary>
    ''' Late-bound toolbar object that DeleteToolbar deletes first, before it sweeps the collection
    ''' for leftover bars with the same name.
    ''' </summary>
    Private m_oAddedToolbar As Object = Nothing
    Private m_oCommandBarCollection As Object = Nothing
    Private m_bInspectorEventAttached As Boolean = False
    ''' <summary>
    ''' Created lazily by LoadString on its first call and reused afterwards.
    ''' </summary>
    Private ResMgr As System.Resources.ResourceManager

#Region "Initialise AddIn Library"
    ''' <summary>
    ''' Failures here are only traced, so m_Application or m_Inspectors can stay Nothing and later
    ''' calls will then fail inside their own handlers.
    ''' </summary>
    Public Sub New(ByRef Application As Object)
        Try
            InstantiateTracing()
            Me.m_Application = CType(Application, Microsoft.Office.Interop.Outlook.Application)
            ' Assigning the WithEvents field is what subscribes m_Inspectors_NewInspector.
            m_Inspectors = Me.m_Application.Inspectors
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    Public Sub Initialize()

        ' When no explorer is open yet and the per-user PalmPresent setting equals "1", no toolbar
        ' is created at this point at all.
        If Me.m_Application.ActiveExplorer Is Nothing Then
            WriteTrace("ActiveExplorer is nothing")
            If GetSetting("DornenoDirect", "Config", "PalmPresent", "0") <> "1" Then
                ' The thread runs the parameterless overload, which passes False so AddButtons
                ' polls for an explorer instead of giving up.
                Dim tdButtons As New System.Threading.Thread(AddressOf AddButtons)
                tdButtons.Start()
            End If
        Else
            WriteTrace("Start adding buttons directly")
            AddButtons(True)
        End If

    End Sub

    Private Sub AddButtons()
        AddButtons(False)
    End Sub

    Public Sub WriteTrace(ByVal sMessage As String)
        ' Flushing after every message keeps the trace output complete even if Outlook ends the
        ' process abruptly.
        Trace.WriteLine(sMessage)
        Trace.Flush()
    End Sub

    Private Sub InstantiateTracing()
        'Initialize tracing to file
        DornenoTraceListener.AddTraceListener()
    End Sub
#End Region

    ''' <summary>
    ''' bMainThread True rebuilds the toolbar with its image. False waits for an explorer and then
    ''' reuses an existing "Dorneno" bar, or creates a new bar without an image.
    ''' </summary>
    Private Sub AddButtons(ByVal bMainThread As Boolean)
        Try
            InstantiateTracing()

            If Not Me.IsDisabled Then
                If Me.m_Application.ActiveExplorer Is Nothing And bMainThread = False Then
                    ' Checks every 2.5 seconds with no upper limit, so the thread lives until an
                    ' explorer appears.
                    Do Until Me.m_Application.ActiveExplorer IsNot Nothing
                        Thread.Sleep(2500)
                    Loop
                    WriteTrace("ActiveExplorer found")
                End If

                If Not Me.m_Application.ActiveExplorer Is Nothing Then
                    Me.AddInspectorEvent()

                    If bMainThread Then
                        WriteTrace("Deleting and adding buttons")
                        Me.AddToolbar(True)
                    Else
                        If Me.ToolbarExists Then
                            ' The existing button must have the caption "Save with JOIN Now". If
                            ' it has none, the cast or lookup throws and the outer handler traces
                            ' the error.
                            Me.m_Button = DirectCast(Me.m_Application.ActiveExplorer.CommandBars.Item("Dorneno").Controls.Item("Save with JOIN Now"), Microsoft.Office.Core.CommandBarButton)
                            WriteTrace("Existing button reused")
                        Else
                            Me.AddToolbar(False)
                            WriteTrace("Toolbar without image added")
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    Private Function IsDisabled() As Boolean
        Return FenbeTra.mdlIsDisabled.IsDisabled
    End Function

    ''' <summary>
    ''' Returns True only when the lookup returns a bar. A missing name that makes Item throw is
    ''' caught and returns False.
    ''' </summary>
    Private Function ToolbarExists() As Boolean
        Try
            If Me.m_Application.ActiveExplorer.CommandBars.Item("Dorneno") IsNot Nothing Then
                Return True
            End If
        Catch ex As Exception
            Trace.Write(ex)
            Return False
        End Try
        Return False
    End Function

#Region "Pluggable interface to the Add-In"
    ''' <summary>
    ''' Deletes any earlier bar first, so repeated calls leave a single "Dorneno" bar docked beside
    ''' the Standard bar.
    ''' </summary>
    Private Sub AddToolbar(ByVal bShowImage As Boolean)
        Try
            If Not Me.IsDisabled Then
                WriteTrace("Creating Command bar")
                Me.m_oCommandBarCollection = Me.m_Application.ActiveExplorer.CommandBars
                ' Cleared before DeleteToolbar runs, so only the name-based sweep removes old bars
                ' here; the field is set again only after every step below has succeeded.
                Me.m_oAddedToolbar = Nothing

                Me.DeleteToolbar()
                ' Arguments are name, position 1 (msoBarTop), not a menu bar, and temporary, so
                ' Office does not keep the bar after Outlook closes.
                Dim oToolbar As Microsoft.Office.Core.CommandBar = CType(Me.m_oCommandBarCollection.Add("Dorneno", 1, False, True), Microsoft.Office.Core.CommandBar)

                WriteTrace("Setting left")
                ' Places the new bar 2 pixels to the right of the Standard bar, on the same row as
                ' set below.
                oToolbar.Left = m_oCommandBarCollection("Standard").Width + 2

                WriteTrace("Setting rowindex")
                oToolbar.RowIndex = m_oCommandBarCollection("Standard").RowIndex
                WriteTrace("Setting visibility")
                oToolbar.Visible = True

                WriteTrace("Adding button")
                m_Button = DirectCast(oToolbar.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value), Microsoft.Office.Core.CommandBarButton)
                WriteTrace("Setting caption")
                ' LoadString returns an empty string on any resource failure, so the button may
                ' end up with no caption.
                m_Button.Caption = CType(Me.LoadString("save"), String)

                WriteTrace("Setting image")
                If bShowImage Then
                    Me.SetPicture(Me.m_Button, "TorleVia.ButtonIcon.bmp", "TorleVia.ButtonMask.bmp")
                End If

                Me.m_oAddedToolbar = oToolbar

            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The image and the mask come from resources embedded in this assembly. If either one is
    ''' missing, the first Try fails and the button's style falls back to text only.
    ''' </summary>
    Private Sub SetPicture(ByVal oButton As Microsoft.Office.Core.CommandBarButton, ByVal sResourceName As String, ByVal sMaskResourcename As String)
        Try
            ' Load the image from the resource
            Using oPictureStream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream(sResourceName), oMaskStream As System.IO.Stream = Me.GetType().Assembly.GetManifestResourceStream(sMaskResourcename)
                Using oPicture As System.Drawing.Bitmap = CType(System.Drawing.Image.FromStream(oPictureStream), System.Drawing.Bitmap)
                    ' Picture and Mask must be set through the library's IPictureDisp conversion;
                    ' a plain Bitmap is not accepted by the Office control.
                    oButton.Picture = FenbeTra.DornenoOfficeImages.BitmapToIPictureDisp(oPicture)
                End Using
                Using oMask As System.Drawing.Bitmap = CType(System.Drawing.Image.FromStream(oMaskStream), System.Drawing.Bitmap)
                    oButton.Mask = FenbeTra.DornenoOfficeImages.BitmapToIPictureDisp(oMask)
                End Using
            End Using
        Catch ex As Exception
            Trace.Write(ex)
        End Try

        Try
            'If we don't have a picture set the button to text only
            If oButton.Picture Is Nothing Then
                oButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption
            Else
                oButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' First removes the bar this instance tracks, then deletes bars by name until none is left. It
    ''' stops after 10 deletions, so duplicates left over from earlier sessions are cleared without
    ''' risk of an endless loop.
    ''' </summary>
    Private Sub DeleteToolbar()
        Try
            If Not Me.m_oAddedToolbar Is Nothing Then
                Me.m_oAddedToolbar.Delete()
            End If
            If Not Me.m_oCommandBarCollection Is Nothing Then
                Dim nIndex As Integer = 0
                ' "And" is not short-circuiting, so the collection lookup runs even when nIndex
                ' has reached 10; an exception from the lookup ends the sweep in the Catch.
                While Me.m_oCommandBarCollection("Dorneno") IsNot Nothing And nIndex < 10
                    Me.m_oCommandBarCollection("Dorneno").Delete()
                    nIndex = nIndex + 1
                End While
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the explorer toolbar; any error is ignored so that shutdown can go on.
    ''' </summary>
    Public Sub TearDown()
        'Clean up
        Try
            DeleteToolbar()
        Catch
        End Try
    End Sub

    Private Sub m_Button_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles m_Button.Click
        Try
            ' Acts only on the first selected item; with nothing selected the click does nothing.
            Dim bItemSelected As Boolean = Me.m_Application.ActiveExplorer.Selection.Count > 0
            If bItemSelected Then
                Me.WriteTrace("Button Clicked")
                Dim oOutlookItem As New OutlookItem(Me.m_Application.ActiveExplorer.Selection.Item(1), Me.m_Application)
                oOutlookItem.Save(False)
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub
#End Region

#Region "Inspector events"

    ''' <summary>
    ''' Three paths run here. When the add-in is disabled, buttons left from an earlier window are
    ''' removed. When the caption fails IsValidItem, buttons are removed unless the window is a
    ''' note, and the method returns early. Otherwise the buttons are added or removed depending on
    ''' whether the item is still unsent.
    ''' </summary>
    Private Sub m_Inspectors_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles m_Inspectors.NewInspector
        ' Default insert positions, used when FindButtons finds none of its anchor controls on the
        ' bar.
        Dim nSendIndex As Integer = 1
        Dim nAttachIndex As Integer = 2
        Dim oStandard As Object

        Dim bButtonsAdded As Boolean

        Dim oMailItem As Object = Nothing
        Dim bMailItemFound As Boolean

        Dim oToolstrip As Microsoft.Office.Core.CommandBar

        Try
            If Not Me.IsDisabled Then
                ' Caption filtering happens before anything else, so windows whose types are not
                ' allowed never reach the version check or the add logic.
                If Not Me.IsValidItem(Inspector.Caption) Then
                    If Not Me.IsNoteItem(Inspector.Caption) Then
                        oStandard = Inspector.CommandBars.Item("Standard")

                        Me.FindButtons(oStandard, nSendIndex, nAttachIndex, bButtonsAdded)

                        If bButtonsAdded Then
                            Me.m_SendButton.Delete(True)
                            Me.m_AttachButton.Delete(True)
                        End If
                    End If
                    ' ReleaseComObject is skipped when DisableComRelease returns True, which
                    ' happens when the registry value DisableComRelease equals 1.
                    If Not Me.DisableComRelease Then
                        Runtime.InteropServices.Marshal.ReleaseComObject(Inspector)
                    End If
                    Inspector = Nothing
                    Exit Sub
                End If

                oStandard = Inspector.CommandBars.Item("Standard")

                Me.FindButtons(oStandard, nSendIndex, nAttachIndex, bButtonsAdded)

                ' Takes the major version from the text before the first dot. For example, a
                ' version starting "11." gives 11.
                Dim nVersion As Integer = CInt(Val(Me.m_Application.Version.Substring(0, Me.m_Application.Version.IndexOf("."))))
                ' Word as the editor at version 11 or below gets an information message at most
                ' once, and no buttons are added.
                If nVersion <= 11 And Inspector.EditorType = Microsoft.Office.Interop.Outlook.OlEditorType.olEditorWord Then
                    If Me.ShouldShowMessage Then
                        MsgBox(Me.LoadString("wordinfomessage"), MsgBoxStyle.Information, "JOIN Now")
                        ' Writes "1" through the property setter so the message is not shown
                        ' again.
                        Me.ShouldShowMessage = False
                    End If
                    If Not Me.DisableComRelease Then
                        Runtime.InteropServices.Marshal.ReleaseComObject(Inspector)
                    End If
                    Inspector = Nothing
                    Exit Sub
                End If

                oToolstrip = Inspector.CommandBars.Item("Standard")
                bMailItemFound = False
                Try
                    oMailItem = Inspector.CurrentItem
                    ' A sent item, or an item without a Sent property, counts as not found; the
                    ' button logic below then removes any existing buttons.
                    bMailItemFound = CBool(Not oMailItem.Sent)
                Catch
                End Try

                If Not bButtonsAdded And bMailItemFound Then
                    'Send&Save button
                    m_SendButton = DirectCast(oToolstrip.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, Reflection.Missing.Value, Reflection.Missing.Value, nSendIndex, False), Microsoft.Office.Core.CommandBarButton)
                    m_SendButton.Caption = CType(Me.LoadString("sendandsave"), String)
                    Me.SetPicture(Me.m_SendButton, "TorleVia.SendAndSaveIcon.bmp", "TorleVia.SendAndSaveMask.bmp")
                    ' The Tag prefix "Dorneno" is how FindButtons recognises these buttons; the
                    ' full Tag text decides which field is rebound.
                    m_SendButton.Tag = "Dorneno Send"

                    'Attach button
                    m_AttachButton = DirectCast(oToolstrip.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, Reflection.Missing.Value, Reflection.Missing.Value, nAttachIndex, False), Microsoft.Office.Core.CommandBarButton)
                    m_AttachButton.Caption = CType(Me.LoadString("attach"), String)
                    Me.SetPicture(Me.m_AttachButton, "TorleVia.AttachIcon.bmp", "TorleVia.AttachMask.bmp")
                    m_AttachButton.Tag = "Dorneno Attach"

                ElseIf bButtonsAdded And Not bMailItemFound Then
                    'Remove buttons
                    Me.m_SendButton.Delete(True)
                    Me.m_AttachButton.Delete(True)
                End If

            Else
                oStandard = Inspector.CommandBars.Item("Standard")

                Me.FindButtons(oStandard, nSendIndex, nAttachIndex, bButtonsAdded)

                If bButtonsAdded Then
                    Me.m_SendButton.Delete(True)
                    Me.m_AttachButton.Delete(True)
                End If
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try

        ' The mail item is released here whatever path was taken above. This release ignores
        ' DisableComRelease, unlike the release of the inspector.
        If Not oMailItem Is Nothing Then
            Try
                Runtime.InteropServices.Marshal.ReleaseComObject(oMailItem)
                oMailItem = Nothing
            Catch
            End Try
        End If
        Try
            If Not Me.DisableComRelease Then
                Runtime.InteropServices.Marshal.ReleaseComObject(Inspector)
            End If
            Inspector = Nothing
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Scans the visible buttons once. Tagged buttons set bButtonsAdded and rebind the shared
    ''' fields. Buttons with certain Ids set the insert positions: Send goes right after the first
    ''' pair, Attach two positions after the second pair.
    ''' </summary>
    Private Sub FindButtons(ByRef cmbStandard As Object, ByRef iSendIndex As Integer, ByRef iAttachIndex As Integer, ByRef bButtonsAdded As Boolean)
        Try
            For Each cmd As Microsoft.Office.Core.CommandBarControl In cmbStandard.Controls
                If cmd.Type = Microsoft.Office.Core.MsoControlType.msoControlButton And cmd.Visible Then
                    'Start round up your own
                    If cmd.Tag.StartsWith("Dorneno") Then
                        bButtonsAdded = True
                        Select Case cmd.Tag
                            Case "Dorneno Send"
                                Me.m_SendButton = DirectCast(cmd, Microsoft.Office.Core.CommandBarButton)
                            Case "Dorneno Attach"
                                Me.m_AttachButton = DirectCast(cmd, Microsoft.Office.Core.CommandBarButton)
                        End Select
                    End If

                    'Find indices for new buttons
                    Select Case cmd.Id
                        Case 2617, 3037
                            iSendIndex = cmd.Index + 1
                        Case 777, 1079
                            iAttachIndex = cmd.Index + 2
                    End Select
                End If
            Next
        Catch ex As Exception
            Trace.Write(ex)
        End Try

    End Sub

    ''' <summary>
    ''' An empty caption counts as valid. When the key exists but has no AllowedInspectorItems
    ''' value, the result is "All", so every caption is accepted. When the key is missing, the
    ''' built-in list is used.
    ''' </summary>
    Private Function IsValidItem(ByVal sCaption As String) As Boolean
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim sAllowedTypes As String = "Message|Bericht|Nachricht"
        Dim sParseCaption As String
        Try
            If sCaption.Length = 0 Then
                Return True
            End If

            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DornenoDirect", False)
            If Not oKey Is Nothing Then
                ' An empty string stored in the registry keeps the built-in list instead of
                ' replacing it.
                Dim sValue As String = CStr(oKey.GetValue("AllowedInspectorItems", "All"))
                If sValue.Length > 0 Then
                    sAllowedTypes = sValue
                End If
                oKey.Close()
            End If

            If String.Compare(sAllowedTypes, "All", True) = 0 Then
                Return True
            End If

            sParseCaption = sCaption
            ' Only the text after the last hyphen is compared. For example, "Untitled - Message"
            ' becomes "MESSAGE", which contains "MESSAGE" from the list, so the result is True.
            If sParseCaption.IndexOf("-") >= 0 Then
                sParseCaption = sParseCaption.Substring(sParseCaption.LastIndexOf("-") + 1).Trim
            End If

            sParseCaption = sParseCaption.ToUpper

            If sAllowedTypes.Length > 0 Then
                For Each sType As String In sAllowedTypes.ToUpper.Split("|"c)
                    ' A substring match is enough, so a list entry contained anywhere in the
                    ' caption's last segment matches.
                    If sParseCaption.IndexOf(sType) >= 0 Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same parsing as IsValidItem, with the opposite default for an empty caption (False). "All"
    ''' marks every window as a note, which stops button removal for filtered windows.
    ''' </summary>
    Private Function IsNoteItem(ByVal sCaption As String) As Boolean
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim sNoteCaption As String = "Notitie|Note|Notiz"
        Dim sParseCaption As String

        Try
            If sCaption.Length = 0 Then
                Return False
            End If

            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DornenoDirect", False)
            If Not oKey Is Nothing Then
                ' Here an empty registry value replaces the default list, and the Length check
                ' further down then returns False.
                sNoteCaption = CStr(oKey.GetValue("NoteCaption", sNoteCaption))
                oKey.Close()
            End If

            If String.Compare(sNoteCaption, "All", True) = 0 Then
                Return True
            End If

            sParseCaption = sCaption
            If sParseCaption.IndexOf("-") >= 0 Then
                sParseCaption = sParseCaption.Substring(sParseCaption.LastIndexOf("-") + 1).Trim
            End If

            sParseCaption = sParseCaption.ToUpper

            If sNoteCaption.Length > 0 Then
                For Each sType As String In sNoteCaption.ToUpper.Split("|"c)
                    If sParseCaption.IndexOf(sType) >= 0 Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads the setting again on every call, so a change in the registry takes effect without
    ''' restarting Outlook. Only the value 1 disables the release.
    ''' </summary>
    Private Function DisableComRelease() As Boolean
        Dim oKey As Microsoft.Win32.RegistryKey
        Dim nValue As Integer = 0
        Try
            oKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DornenoDirect", False)
            If Not oKey Is Nothing Then
                nValue = CInt(oKey.GetValue("DisableComRelease", 0))
                oKey.Close()
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try

        Return (nValue = 1)
    End Function

    ''' <summary>
    ''' Reads LastModificationTime first, so an item whose SentTime throws still returns a usable
    ''' date rather than Date.MinValue.
    ''' </summary>
    Private Function GetSentTime(ByRef oMailItem As Object) As Date
        Dim dtOut As Date = Date.MinValue
        Try
            dtOut = CType(oMailItem.LastModificationTime, Date)
            dtOut = CType(oMailItem.SentTime, Date)
        Catch
        End Try
        Return dtOut
    End Function

    ''' <summary>
    ''' Saves and sends the open item, waits for the Sent Items count to change, then finds the sent
    ''' copy by comparing its time with the pre-send modification time and saves it through
    ''' OutlookItem.
    ''' </summary>
    Private Sub m_SendButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles m_SendButton.Click
        Dim oOutlookItem As Object
        Dim oSentFolder As Object
        Dim nCount As Integer
        Dim dtDateBefore As Date

        Dim nTryCount As Integer

        Dim dtSentAfter, dtLastSent As Date
        Dim oSentItem As Object


        Try
            oSentFolder = Me.m_Application.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail)
            oOutlookItem = Me.m_Application.ActiveInspector.CurrentItem

            oOutlookItem.Save()

            ' Reference time: a sent copy is accepted only if its time is not earlier than this.
            dtDateBefore = CDate(oOutlookItem.LastModificationTime)

            ' Counted before Send so the loop below can detect the arrival of the new copy.
            nCount = oSentFolder.Items.Count

            oOutlookItem.Send()

            ' Waits at most 120 × 250 ms = 30 seconds. DoEvents keeps Outlook processing messages
            ' while the loop waits for the copy.
            Do While nCount = oSentFolder.Items.Count And nTryCount < 120
                Application.DoEvents()
                Thread.Sleep(250)
                nTryCount += 1
            Loop

            dtSentAfter = Date.MinValue
            Try
                oSentItem = oSentFolder.Items.GetFirst
                dtSentAfter = Me.GetSentTime(oSentItem)
            Catch
            End Try

            ' Tries the first item, then the last one, because the folder's item order is not
            ' fixed. If neither is new enough, nothing is saved.
            If dtSentAfter < dtDateBefore Then
                oSentItem = oSentFolder.Items.GetLast
                dtLastSent = Me.GetSentTime(oSentItem)

                If dtLastSent < dtDateBefore Then
                    Me.WriteTrace("Send&Save: The message that was just sent could not be found")
                    Exit Sub
                End If
            End If

            Dim oOutlookMsgItem As New OutlookItem(oSentItem, Me.m_Application)
            oOutlookMsgItem.Save(True)

        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the open item to OutlookItem, which adds the attachment.
    ''' </summary>
    Private Sub m_AttachButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles m_AttachButton.Click
        Dim oOutlookItem As Object = Me.m_Application.ActiveInspector.CurrentItem

        Dim oOutlookMsgItem As New OutlookItem(oOutlookItem, Me.m_Application)
        oOutlookMsgItem.AddAttachment()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Looks strings up in the culture matching Office's UI language. If that language cannot be
    ''' read, it falls back to ID 1043. Any resource failure returns an empty string.
    ''' </summary>
    Private Function LoadString(ByVal sId As String) As Object
        Dim oRetval As Object
        Try
            If ResMgr Is Nothing Then
                ResMgr = New System.Resources.ResourceManager("TorleVia.TorleVia", Me.GetType().Assembly)
            End If

            Dim nLanguageId As Integer
            Try
                nLanguageId = Me.m_Application.LanguageSettings.LanguageID(Microsoft.Office.Core.MsoAppLanguageID.msoLanguageIDUI)
            Catch ex As Exception
                nLanguageId = 1043
            End Try
            oRetval = ResMgr.GetString(sId, New System.Globalization.CultureInfo(nLanguageId))
        Catch
            oRetval = ""
        End Try

        Return oRetval
    End Function

    ''' <summary>
    ''' The message counts as already shown if WordMessageShown is "1" in either the per-user
    ''' settings or the machine-wide key. The setter writes only the per-user value.
    ''' </summary>
    Private Property ShouldShowMessage() As Boolean
        Get
            If GetSetting("DornenoDirect", "Config", "WordMessageShown", "0") = "1" Then
                Return False
            End If

            Try
                Dim oKey As Microsoft.Win32.RegistryKey
                oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Dorneno\DornenoDirect\Config")
                If oKey IsNot Nothing Then
                    If oKey.GetValue("WordMessageShown", "0") = "1" Then
                        oKey.Close()
                        Return False
                    Else
                        oKey.Close()
                    End If
                End If
            Catch ex As Exception
            End Try

            Return True
        End Get

        Set(ByVal bShowMessage As Boolean)
            ' Inverted on purpose: setting False stores "1", so the getter then returns False.
            SaveSetting("DornenoDirect", "Config", "WordMessageShown", IIf(bShowMessage, "0", "1"))
        End Set
    End Property
#End Region

End Class
