' Moves one server-held document between the server and a local temp file. The constructor
' resolves the key, the optional server connection and the local Path. DownloadFile fetches the
' prepared file, extracts it to Path, then marks it read-only or locks it on the server.
' UploadFileInternally snapshots Path, compresses it and sends it back in offset-numbered parts
' before committing. Path, Key and Server are shared by most members, so server calls only work
' when the constructor was asked for a connection, and UploadFile tears that connection down when
' it finishes. A per-key registry marker keeps two local processes from uploading the same
' document at once.
Imports System.Windows.Forms

Public Class clsFileTransfer

    'public fields and constants
    Public Path As String
    ''' <summary>
    ''' Server-side key converted from the ODMA key in the constructor; every server call uses it,
    ''' and its last path segment names the local file.
    ''' </summary>
    Friend Key As String
    ''' <summary>
    ''' Assigned only when the constructor is asked for a connection and cleared by UploadFile and
    ''' TearDown; calls through it fail once it is Nothing.
    ''' </summary>
    Private Server As clsServerConn
    ''' <summary>
    ''' Handed to the server together with the final commit of an upload.
    ''' </summary>
    Public CreateVersion As Boolean = False
    Public Connected As Boolean = False
    ''' <summary>
    ''' When not empty, DownloadFile asks the server for a merge file built from this template
    ''' instead of the stored document.
    ''' </summary>
    Public Template As String = ""
    ''' <summary>
    ''' When True, UploadFile calls Thread.Abort on the calling thread before returning, so callers
    ''' that need the Boolean result must set it False.
    ''' </summary>
    Public KillThread As Boolean = True
    ''' <summary>
    ''' Controls whether a clsFileTransferProgress window is created and updated during downloads
    ''' and uploads.
    ''' </summary>
    Public ShowProgress As Boolean = True
    ''' <summary>
    ''' Metadata filled by GetFileInfo from the local path, the converted ODMA key and the server's
    ''' property XML.
    ''' </summary>
    Public Structure DornenoAttributes
        Dim Author As String
        Dim LocalPath As String
        Dim ServerPath As String
        Dim Subject As String
        Dim DocumentDate As String
        Dim OdmaKey As String
        Dim Url As String
        Dim ItemLocation As String
    End Structure
    Dim m_sUploadFile As String
    Public Properties As New DornenoAttributes()

    'null for plain old join, environment to best version
    Private Environment As clsEnvironment

    'shell integration
    Private m_bActiveInShellIntegration As Boolean

    'events
    Public Delegate Sub BeforeFileUpload(ByVal sender As clsFileTransfer, ByVal sFileToBeUploaded As String)
    ''' <summary>
    ''' Raised with the temp copy of the document before compression, so handlers can edit what gets
    ''' uploaded without touching the file at Path.
    ''' </summary>
    Public Event OnBeforeFileUploaded As BeforeFileUpload

    ''	public properties and methodes

    ' In the new JASS, the file transfer is part of shell integration.. There's more activities, like file locking that we need to run centralized in the file transfer class.
    Public Property ActiveInShellIntegration As Boolean
        Get
            ' When set, UploadFileInternally skips LockFile after a successful upload;
            ' DownloadFile does not read it.
            Return m_bActiveInShellIntegration
        End Get
        Set(ByVal value As Boolean)
            m_bActiveInShellIntegration = value
        End Set
    End Property

    ''' <summary>
    ''' The chosen environment supplies the temp directory and the key conversion; a connection is
    ''' opened only when requested, and Connected records whether the server answered.
    ''' </summary>
    Public Sub New(ByVal sOdmaKey As String, _
                    ByVal bServerConnectionNeeded As Boolean, ByVal sUser As String, _
                    Optional ByVal sLanguage As String = "", Optional oEnvironment As clsEnvironment = Nothing)

        'get the important settings for the active system
        'check if the server is ok
        If oEnvironment Is Nothing Then
            ' An omitted environment falls back to the global CurrentEnvironment.
            Environment = CurrentEnvironment
        Else
            Environment = oEnvironment
        End If
        Dim sTempDir = Environment.DornenoConfig(RegSettingKey.rsTempDirectory)

        'convert the odma key to a dorneno key
        Key = Odma2Dorneno(sOdmaKey, Environment)

        If bServerConnectionNeeded Then
            'check the connection to the server
            Server = Environment.NewServerConnection
            Connected = Server.Connected(True)
        End If

        'build the filename
        Dim FileExtension As String
        Try
            ' Without a connection Server is Nothing, so this throws and the fallback is used; the
            ' fallback carries its leading dot because the extension is appended directly to the
            ' file name.
            FileExtension = Server.GetExtension(Key)
        Catch se As Exception
            FileExtension = ".DOC"
        End Try

        ' For example, a key whose last segment is 123 with extension ".DOCX" gives 123.DOCX
        ' inside the configured temp directory.
        Path = System.IO.Path.Combine(sTempDir, System.IO.Path.GetFileName(Key) + FileExtension)
        Template = ""
    End Sub

    Public Function TempPath() As String
        Return Environment.DornenoConfig(RegSettingKey.rsTempDirectory)
    End Function

    ''' <summary>
    ''' The server merges sItemKey into this object's Key using the template, then the result is
    ''' downloaded to Path like any other document.
    ''' </summary>
    Public Sub GetRTFMergeFile(ByVal sItemKey As String, ByVal sTemplate As String)

        'server begin the merge
        Server.MergeRTFFile(sItemKey, Key, sTemplate)

        'get the merge file
        DownloadFile()

    End Sub

    ''' <summary>
    ''' Returns 0 when the file was downloaded and extracted to Path, and 24 when an existing copy
    ''' at Path could not be removed. Every other outcome returns 1, including the download limit, a
    ''' failed transfer and a failed extraction. Errors are logged or shown to the user, not thrown.
    ''' </summary>
    Public Function DownloadFile() As Integer
        Dim sUrlToFile As String
        Dim iReturnValue As Integer

        Dim sServerFileName As String
        Dim oFileTransferProgress As clsFileTransferProgress
        Dim iServerFileSize As Long = 0
        Dim iChunkSize As Integer
        Dim iPercentComplete As Integer
        Dim iOldProgress As Integer
        ' The chunk size arrives as configuration text and is converted on each pass of the read
        ' loop.
        Dim sChunkSize As String = Environment.DornenoConfig(RegSettingKey.rsDownLoadPacketSize)
        Try
            ' ServicePointManager is process-wide, so this sets TLS 1.2 for every later request in
            ' the process, not just this WebClient.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Dim bytesRange As Byte()
            Dim wc As New System.Net.WebClient
            ' Stays 1 unless a branch below sets 24 or 0.
            iReturnValue = 1

            'miniature progress display
            Try
                If ShowProgress Then
                    oFileTransferProgress = New clsFileTransferProgress
                    oFileTransferProgress.FadeIn()
                End If
            Catch se As Exception
                LogError(se, "DownloadFile: FadeIn")
            End Try


            'start the download of the file
            If Template.Equals("") Then
                ' Both server calls report the prepared file's size through iServerFileSize, which
                ' bounds the read loop.
                sServerFileName = Server.DownloadFile(Key, iServerFileSize)
            Else
                sServerFileName = Server.GetDotMergeFile(Key, Template, iServerFileSize)
            End If
            Trace.WriteLine("Downloaded file : " & sServerFileName)
            ' A size of -1 with no file name is the server's signal that the download limit was
            ' reached; nothing is transferred then.
            If iServerFileSize = -1 AndAlso sServerFileName = "" Then
                MessageBox.Show(LoadString("downloadlimitreached"), "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                If ShowProgress Then
                    oFileTransferProgress.SetProgress(15, "download")
                End If
                ' The prepared file is fetched over HTTP from the server's download URL rather
                ' than through the server connection.
                sUrlToFile = Server.DownloadUrl + "/" + sServerFileName

                ' Bytes land in a separate temp file first; Path only receives the extracted
                ' result.
                Dim tmpDownloadedTempFile As String = System.IO.Path.GetTempFileName()
                ' A stale copy at Path is cleared, read-only flag included, so extraction can
                ' write a fresh file. Delete failures are swallowed here and caught by the
                ' existence check below.
                If System.IO.File.Exists(Path) Then
                    Try
                        If (System.IO.File.GetAttributes(Path) And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                            System.IO.File.SetAttributes(Path, System.IO.FileAttributes.Normal)
                        End If
                        System.IO.File.Delete(Path)
                    Catch
                    End Try
                End If
                ' If the file still exists, the delete failed, typically because another program
                ' holds it, so the download is abandoned with code 24.
                If System.IO.File.Exists(Path) Then
                    'file probabaly opened in another application
                    MsgBox(Replace(LoadString("filealreadyopened"), "%1", Path), MsgBoxStyle.Exclamation, "JOIN Now")
                    iReturnValue = 24
                Else
                    Dim stream As System.IO.Stream = Nothing
                    Dim reader As System.IO.BinaryReader = Nothing
                    Dim writer As System.IO.FileStream = Nothing
                    Try

                        stream = wc.OpenRead(sUrlToFile)
                        reader = New System.IO.BinaryReader(stream)
                        ' GetTempFileName creates the file empty, so appending starts at offset
                        ' zero.
                        writer = New System.IO.FileStream(tmpDownloadedTempFile, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.None)

                        Dim iBytesRead As Long = 0
                        ' Reads exactly iServerFileSize bytes in configured chunks and trims the
                        ' last one; for example, size 2500 with chunk 1024 gives 1024, 1024 and
                        ' 452.
                        While iBytesRead < iServerFileSize
                            iChunkSize = CInt(sChunkSize)
                            If iServerFileSize - iBytesRead < CDbl(sChunkSize) Then
                                iChunkSize = Convert.ToInt32(iServerFileSize - iBytesRead)
                            End If

                            bytesRange = reader.ReadBytes(iChunkSize)

                            System.Threading.Thread.Sleep(1)

                            writer.Write(bytesRange, 0, iChunkSize)

                            iBytesRead += Convert.ToInt64(iChunkSize)
                            ' Download progress fills the 15 to 85 band, e.g. 500 of 1000 bytes
                            ' gives 70*0.5+15 = 50; the window is redrawn only when the integer
                            ' changes.
                            iPercentComplete = CInt(((70 * iBytesRead) / iServerFileSize) + 15)
                            If iPercentComplete <> iOldProgress Then
                                If ShowProgress Then
                                    oFileTransferProgress.SetProgress(iPercentComplete, "download")
                                End If
                                iOldProgress = iPercentComplete
                            End If

                            writer.Flush()
                        End While

                        'close current chunk
                        bytesRange = Nothing

                    Catch se As Exception
                        ' An empty server file name means the server handed out nothing, so a
                        ' not-found message replaces the exception text.
                        If sServerFileName = "" Then
                            MsgBox(LoadString("filenotfound"), MsgBoxStyle.Critical)
                        Else
                            MsgBox(LoadString("generaldownloadfault").Replace("%1", se.ToString), MsgBoxStyle.Critical, "JOIN Now")
                        End If
                    Finally
                        If writer IsNot Nothing Then writer.Close()
                        If reader IsNot Nothing Then reader.Close()
                        If stream IsNot Nothing Then stream.Close()
                    End Try

                    ' These steps also run after a failed transfer; extraction of whatever was
                    ' written then decides the result.
                    If ShowProgress Then
                        oFileTransferProgress.SetProgress(85, "decompress")
                    End If
                    'expire the download
                    Server.EndFileDownload(Key, sServerFileName)


                    ' Decompress to the path
                    If mdlGlobal.Extract(tmpDownloadedTempFile, Path) = True Then
                        'set authoring mode

                        ' do not lock merge files and templates
                        If Not (Key.StartsWith("MERGEFILE_") Or Key.StartsWith("TEMPLATE_")) Then
                            If Server.IsReadOnly(Key) Then
                                'set the file to read-only
                                System.IO.File.SetAttributes(Path, System.IO.FileAttributes.ReadOnly)
                            Else
                                'the file has been checked out
                                If Not ActiveInOutLook AndAlso Not ActiveInGroupWise Then
                                    Me.LockFile()
                                End If
                            End If
                        End If

                        'ready
                        If ShowProgress Then
                            oFileTransferProgress.SetProgress(100, "open")
                        End If

                        iReturnValue = 0
                    End If
                End If
                ' cleanup
                System.IO.File.Delete(tmpDownloadedTempFile)

            End If

            If ShowProgress Then
                oFileTransferProgress.FadeOut()
            End If
        Catch se As Exception
            LogError(se, "DownloadFile")
        End Try

        ' The progress window is closed outside the main Try, so it also goes away after a logged
        ' error.
        If ShowProgress Then
            'unload the file progress
            oFileTransferProgress.Close()
            oFileTransferProgress = Nothing
        End If

        Return iReturnValue

    End Function

    ''' <summary>
    ''' Overwrites sTo; on failure the exception message is shown to the user and False stops the
    ''' upload.
    ''' </summary>
    Private Function TryCopyFile(sFrom As String, sTo As String) As Boolean
        Try
            System.IO.File.Copy(sFrom, sTo, True)

            Return True
        Catch se As Exception
            MsgBox(se.Message, MsgBoxStyle.Critical, "JOIN Now")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overload that offers the retry prompt on failure and discards the result.
    ''' </summary>
    Public Sub UploadFile()
        UploadFile(True)
    End Sub

    ''' <summary>
    ''' With bShowMessageBoxOnFailure set, keeps offering Retry until an attempt succeeds or the
    ''' user cancels; each retry is a full copy, compress and upload. Afterwards the server
    ''' connection is torn down whatever the outcome, so this instance cannot reach the server
    ''' again.
    ''' </summary>
    Public Function UploadFile(ByVal bShowMessageBoxOnFailure As Boolean) As Boolean
        Dim bUploadReturnCode As Boolean = False
        Dim sLastError As String = String.Empty
        Try
            bUploadReturnCode = UploadFileInternally()
            While (Not bUploadReturnCode And bShowMessageBoxOnFailure = True)
                Dim oDialogResult As DialogResult = MessageBox.Show(LoadString("ErrorUploading").Replace("%1", System.IO.Path.GetFileName(Path)), "JOIN Now", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation)
                If (oDialogResult = DialogResult.Cancel) Then
                    'stop
                    Exit While
                Else
                    'try again
                    bUploadReturnCode = UploadFileInternally()
                End If
            End While
            Server.TearDown()
            Server = Nothing
        Catch ex As Exception
            LogError(ex, "FileTransfer.UploadFile")
        End Try

        'check the result of not being able to connect to the server.
        If KillThread Then
            ' ThreadState is compared by its numeric enum value here.
            If Threading.Thread.CurrentThread.ThreadState <= Threading.ThreadState.AbortRequested Then
                Threading.Thread.CurrentThread.Abort()
            End If
        End If
        Return bUploadReturnCode
    End Function

    ''' <summary>
    ''' Opens with ReadWrite sharing so a file still open in another program can be measured;
    ''' returns -1 when the file is missing or cannot be opened.
    ''' </summary>
    Private Function GetFileSize(sFile As String) As Long
        Try
            If System.IO.File.Exists(sFile) Then
                Dim fs As New System.IO.FileStream(sFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                Dim fsLen As Long = fs.Length()
                fs.Close()
                Return fsLen
            End If
        Catch se As Exception
            LogError(se, "FileTransfer.GetFileSize")
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Runs one attempt: copy Path to a temp file, let handlers edit it, correct the server
    ''' extension, compress into a second temp file, open a server upload and claim the local
    ''' marker. It then sends the parts with their byte offsets and commits. Returns True only when
    ''' every part and the commit succeeded. Temp files and the marker are cleaned up in Finally on
    ''' every path.
    ''' </summary>
    Friend Function UploadFileInternally() As Boolean
        Dim oFileTransferProgress As clsFileTransferProgress
        Dim sChunkSize As String = Environment.DornenoConfig(RegSettingKey.rsDownLoadPacketSize)
        Dim iTotalFileSize As Long
        Dim sTempFileName As String
        Dim sCompressedFileName As String
        Dim iBytesRead As Long

        Dim sUploadId As String
        Dim bBufferArray() As Byte = Nothing
        Dim bUpLoadReturnCode As Boolean = False
        Dim bRegistered As Boolean = False
        Dim iOldProgress As Integer
        Dim iProgress As Integer
        Dim cfsCompressedFile As System.IO.FileStream

        Try
            'miniature progress display
            If ShowProgress Then
                oFileTransferProgress = New clsFileTransferProgress
                oFileTransferProgress.FadeIn()
            End If

            ' First compress
            sTempFileName = System.IO.Path.GetTempFileName()
            sCompressedFileName = System.IO.Path.GetTempFileName()

            If ShowProgress Then
                oFileTransferProgress.SetProgress(5, "compress")
            End If
            ' When Path is missing but Path.xls exists, Path switches to the .xls name for the
            ' rest of this object's life, as DeleteFile also does.
            If Not System.IO.File.Exists(Path) Then
                If System.IO.File.Exists(Path & ".xls") Then
                    Path = Path & ".xls"
                End If
            End If
            ' Working on a copy means event handlers and compression see a snapshot, leaving the
            ' document at Path untouched.
            If TryCopyFile(Path, sTempFileName) Then
                'Fired to the OOTools that a document has been downloaded. Providing
                'a last chance to update the internes in the document (e.g. properties)
                'based on the dorneno data (e.g. the metadata set by a template file)
                'And enabling to save the downloaded document for a third time (we alredy have
                'original/uploaded copy and the compressed pass through copy)
                RaiseEvent OnBeforeFileUploaded(Me, sTempFileName)

                'detect extension
                DetectFileType()

                If mdlGlobal.Compress(sTempFileName, sCompressedFileName) = True Then
                    ' The upload id from the server ties all parts and the final commit together.
                    sUploadId = Server.StartFileUpload(Key)

                    ' May block for about 45 seconds while another local process holds a fresh
                    ' marker for the same key; False skips the transfer and the attempt returns
                    ' False.
                    bRegistered = RegisterOrWaitForFileUpload(Key)
                    If bRegistered Then


                        cfsCompressedFile = New System.IO.FileStream(sCompressedFileName, System.IO.FileMode.Open)
                        iTotalFileSize = cfsCompressedFile.Length

                        'because of asp.net, and not being able to upload huge files
                        'we need to do loop

                        bUpLoadReturnCode = iTotalFileSize > 0
                        ' An empty compressed file leaves bUpLoadReturnCode False, so nothing is
                        ' sent; the loop also stops at the first part the server rejects.
                        While iBytesRead < iTotalFileSize AndAlso bUpLoadReturnCode

                            ' sChunkSize is text and shrinks to the remaining byte count for the
                            ' last part; for example, 2500 bytes with chunk 1024 gives parts at
                            ' offsets 0, 1024 and 2048, the last one 452 bytes.
                            If iTotalFileSize - iBytesRead < sChunkSize Then
                                sChunkSize = iTotalFileSize - iBytesRead
                            End If

                            ReDim bBufferArray(CInt(sChunkSize) - 1)
                            cfsCompressedFile.Read(bBufferArray, 0, CInt(sChunkSize))

                            'transport
                            bUpLoadReturnCode = Server.SetFilePart(Key, sUploadId, bBufferArray, iBytesRead)

                            ' Progress is computed before the offset advances, so two 1000-byte
                            ' parts of 2000 report 5, then CInt(52.5) = 52 by banker's rounding;
                            ' 100 follows after the loop.
                            iProgress = CInt(((95 * iBytesRead) / iTotalFileSize) + 5)
                            If iProgress <> iOldProgress Then
                                If ShowProgress Then
                                    oFileTransferProgress.SetProgress(iProgress, "upload")
                                End If
                                iOldProgress = iProgress
                            End If

                            iBytesRead = CLng(iBytesRead + sChunkSize)
                        End While
                        'end of loop

                        'close current chunk
                        bBufferArray = Nothing

                        If ShowProgress Then
                            oFileTransferProgress.SetProgress(100, "save")
                        End If

                        If bUpLoadReturnCode Then
                            ' The commit is attempted only when every part was accepted, and its
                            ' result becomes the return value.
                            bUpLoadReturnCode = Server.EndFileUpload(Key, sUploadId, Me.CreateVersion)
                        End If

                    Else
                        Trace.WriteLine("Other process already uploading file")
                    End If
                End If
            End If


        Catch se As Exception
            LogError(se, "FileTransfer.UploadFileInternally")
            bUpLoadReturnCode = False
        Finally
            'Close the input stream'
            If cfsCompressedFile IsNot Nothing Then
                cfsCompressedFile.Close()
            End If

            'delete compression files
            System.IO.File.Delete(sTempFileName)
            ' Finally runs even when the copy or compression failed, so both GetTempFileName files
            ' are removed on every path.
            System.IO.File.Delete(sCompressedFileName)

            ' The local marker is cleared after every attempt, so a retry does not wait on it.
            If bRegistered Then
                Me.EndFileUpload(Key)
            End If

            If ShowProgress Then
                oFileTransferProgress.FadeOut()

            End If
        End Try
        ' A successful upload re-locks the document on the server. This is skipped when
        ' ActiveInOutLook, ActiveInGroupWise or ActiveInShellIntegration is set.
        If bUpLoadReturnCode AndAlso Not ActiveInOutLook AndAlso Not ActiveInGroupWise AndAlso Not Me.ActiveInShellIntegration Then
            Me.LockFile()
        End If
        Return bUpLoadReturnCode
    End Function


    ''' <summary>
    ''' The same key always yields the same setting name, which is how separate processes find each
    ''' other's marker.
    ''' </summary>
    Private Function GetFileUploadId(sItemKey As String) As String
        Return String.Format("Uploading-{0}", sItemKey)
    End Function

    Private Sub EndFileUpload(sItemKey As String)
        Dim sUploadId = GetFileUploadId(sItemKey)
        ' Removes the marker written by RegisterOrWaitForFileUpload.
        DeleteSetting(CurrentEnvironment.EnvironmentKey, "Config", sUploadId)
    End Sub

    ''' <summary>
    ''' A marker younger than 45 seconds triggers polling every 250 ms, up to 180 times, until the
    ''' setting is cleared. The marker is then claimed only when none exists or the stored one is
    ''' over a minute old. For example, a marker 50 seconds old causes no wait, is not yet a minute
    ''' old, and so returns False.
    ''' </summary>
    Private Function RegisterOrWaitForFileUpload(sItemKey As String) As Boolean
        Dim sUploadId = GetFileUploadId(sItemKey)
        Dim sTicks = GetSetting(CurrentEnvironment.EnvironmentKey, "Config", sUploadId, String.Empty)

        Dim iTicks As Long = 0L
        Dim iRetries = 0
        If Long.TryParse(sTicks, iTicks) AndAlso (Date.Now - New Date(iTicks)) < New TimeSpan(0, 0, 45) Then
            While sTicks <> String.Empty AndAlso iRetries < 180
                sTicks = GetSetting(CurrentEnvironment.EnvironmentKey, "Config", sUploadId, String.Empty)
                iRetries = iRetries + 1
                If sTicks <> String.Empty Then Threading.Thread.Sleep(250)
            End While
            ' A cleared setting fails to parse and TryParse sets iTicks to 0, which lets the check
            ' below claim the marker; a marker still present after polling keeps its ticks.
            Long.TryParse(sTicks, iTicks)
        End If

        If (iTicks = 0L OrElse (Date.Now - New Date(iTicks)) > New TimeSpan(0, 1, 0)) Then
            ' Claims the marker by storing the current local time in ticks, the form New
            ' Date(iTicks) reads back.
            SaveSetting(CurrentEnvironment.EnvironmentKey, "Config", sUploadId, CStr(Date.Now.Ticks))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Corrects the server-side extension from the content of Path, not from the uploaded copy.
    ''' Under ActiveInOpenOffice, a .DOC that is really a zip is identified by its mimetype entry
    ''' and an RTF by its signature. Otherwise a .DOCX is checked for a zip body and its main
    ''' content type. The first applicable branch returns, and when no type is found the server
    ''' extension is left alone.
    ''' </summary>
    Private Sub DetectFileType()

        If FenbeTra.DornenoOdmaNamespace.DornenoOdmaClass.ActiveInOpenOffice AndAlso Path.ToUpper.EndsWith(".DOC") AndAlso IsZipCompressed(Path) Then
            Dim oZipFile As ICSharpCode.SharpZipLib.Zip.ZipInputStream = Nothing
            Dim oInputStream As System.IO.FileStream = Nothing
            Try
                oInputStream = System.IO.File.OpenRead(Path)
                oZipFile = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(oInputStream)

                ' Scans entries until one is named mimetype; if none exists oEntry ends as Nothing
                ' and no extension is set.
                Dim oEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = oZipFile.GetNextEntry()
                While (oEntry IsNot Nothing)
                    If oEntry.Name = "mimetype" Then
                        Exit While
                    End If
                    oEntry = oZipFile.GetNextEntry()
                End While

                If oEntry IsNot Nothing Then
                    ' The upper bound Size - 1 sizes the buffer to the entry exactly; its ASCII
                    ' text must match one of the listed types exactly.
                    Dim arrMimeType(CInt(oEntry.Size - 1)) As Byte
                    oZipFile.Read(arrMimeType, 0, CInt(oEntry.Size))
                    Dim mimeType As String = System.Text.Encoding.ASCII.GetString(arrMimeType)
                    Dim extension = String.Empty
                    Select Case mimeType
                        Case "application/vnd.sun.xml.base"
                            extension = "ODB"
                        Case "application/vnd.oasis.opendocument.formula"
                            extension = "ODF"
                        Case "application/vnd.oasis.opendocument.graphics"
                            extension = "ODG"
                        Case "application/vnd.oasis.opendocument.graphics-template"
                            extension = "OTG"
                        Case "application/vnd.oasis.opendocument.presentation"
                            extension = "ODP"
                        Case "application/vnd.oasis.opendocument.presentation-template"
                            extension = "OTP"
                        Case "application/vnd.oasis.opendocument.spreadsheet"
                            extension = "ODS"
                        Case "application/vnd.oasis.opendocument.spreadsheet-template"
                            extension = "OTS"
                        Case "application/vnd.oasis.opendocument.text"
                            extension = "ODT"
                        Case "application/vnd.oasis.opendocument.text-template"
                            extension = "OTT"
                        Case "application/vnd.oasis.opendocument.text-master"
                            extension = "ODM"
                        Case "application/vnd.oasis.opendocument.text-web"
                            extension = "OTH"
                        Case "application/vnd.openofficeorg.extension"
                            extension = "OTX"
                    End Select
                    If (extension.Length > 0) Then
                        Server.SetExtension(Key, extension)
                    End If
                End If


            Catch ex As Exception
                LogError(ex, "DetectFileType")
            Finally
                If oZipFile IsNot Nothing Then
                    oZipFile.Close()
                    oZipFile = Nothing
                End If
                If oInputStream IsNot Nothing Then
                    oInputStream.Close()
                    oInputStream = Nothing
                End If
            End Try
            Return

        End If

        If (FenbeTra.DornenoOdmaNamespace.DornenoOdmaClass.ActiveInOpenOffice AndAlso IsRtfFile(Path)) Then
            Server.SetExtension(Key, "RTF")
            Return
        End If

        If (Not FenbeTra.DornenoOdmaNamespace.DornenoOdmaClass.ActiveInOpenOffice AndAlso Path.ToUpper().EndsWith(".DOCX")) Then
            Dim strCorrectFileType As String
            Dim strZipFile As String = String.Empty
            Try
                ' The check runs on a .ZIP-named copy beside Path, which is deleted afterwards;
                ' Path itself is not changed.
                strZipFile = System.IO.Path.ChangeExtension(Path, "ZIP")
                System.IO.File.Copy(Path, strZipFile, True)
                If Not IsZipCompressed(strZipFile) Then
                    ' A .DOCX name on content that is not a zip is reported to the server as DOC.
                    strCorrectFileType = "DOC"
                Else
                    strCorrectFileType = DornenoOoxmlDocType.GetExtensionForContentType(DornenoOoxmlDocType.GetMainContentType(strZipFile))
                End If
                ' An empty result from the content-type lookup leaves the server extension
                ' unchanged.
                If strCorrectFileType.Length > 0 Then
                    Server.SetExtension(Key, strCorrectFileType)
                End If
                System.IO.File.Delete(strZipFile)
            Catch ex As Exception
                LogError(ex, "DetectFileType")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Child elements of the XML's first node are matched by exact tag name, and unknown tags are
    ''' ignored. Any error is logged, and the fields set so far stay in place.
    ''' </summary>
    Public Sub GetFileInfo()
        Dim xmlTemp As System.Xml.XmlDocument
        Dim xmnFileInfo As System.Xml.XmlNode
        Dim sXML As String

        Try
            With Properties
                .LocalPath = Path
                .OdmaKey = Dorneno2Odma(Key, "", "", Environment)

                xmlTemp = New System.Xml.XmlDocument
                sXML = Server.GetFileProperties(Key)
                xmlTemp.LoadXml(sXML)
                If xmlTemp.FirstChild.HasChildNodes Then
                    For Each xmnFileInfo In xmlTemp.FirstChild.ChildNodes

                        Select Case xmnFileInfo.Name
                            Case "SERVERPATH"
                                .ServerPath = xmnFileInfo.InnerText
                            Case "AUTHOR"
                                .Author = xmnFileInfo.InnerText
                            Case "SUBJECT"
                                .Subject = xmnFileInfo.InnerText
                            Case "DATE"
                                .DocumentDate = xmnFileInfo.InnerText
                            Case "URL"
                                'first get the database url
                                .Url = Environment.DornenoConfig(RegSettingKey.rsDatabaseUrl)
                                .Url = .Url & "/item.aspx?i=" & xmnFileInfo.InnerText
                            Case "ITEMLOCATION"
                                .ItemLocation = xmnFileInfo.InnerText
                        End Select
                    Next
                End If


            End With
        Catch se As Exception
            LogError(se, "GetFileInfo")
        End Try

    End Sub

    Public Function IsReadOnly() As Boolean
        Return Server.IsReadOnly(Key)
    End Function

    Public Function HasAccess() As Boolean
        'returns if a file exists and if the user has access to it
        Return Server.HasAccess(Key)
    End Function

    ''' <summary>
    ''' On Error Resume Next ignores every failure here, so a missing or locked file simply stays
    ''' where it is.
    ''' </summary>
    Public Sub DeleteFile()
        On Error Resume Next

        Threading.Thread.Sleep(5000) 'Macro runtime not closedso Office will not release its lock.
        If Not System.IO.File.Exists(Path) Then
            ' The same .xls fallback as in UploadFileInternally, which also updates Path.
            If System.IO.File.Exists(Path & ".xls") Then
                Path = Path & ".xls"
            End If
        End If
        System.IO.File.SetAttributes(Path, System.IO.FileAttributes.Normal)
        System.IO.File.Delete(Path)

    End Sub

    Public Sub SetSubject(ByVal sNewSubject As String)
        'change subject
        Server.SetFileSubject(Key, sNewSubject)
    End Sub

    ''' <summary>
    ''' Outside ActiveInOpenOffice, runs DDConvertRtf.exe from the Windows directory on a .DOC at
    ''' Path and waits for it to exit; nothing happens when the file or the tool is missing.
    ''' </summary>
    Public Sub ConvertDownloadedRtfFile()

        Dim strExtension As String

        If FenbeTra.DornenoOdmaNamespace.DornenoOdmaClass.ActiveInOpenOffice Then
            Exit Sub
        End If

        strExtension = System.IO.Path.GetExtension(Path)
        ' DoEvents lets the UI process pending messages before and after the blocking wait.
        Application.DoEvents()
        If UCase(strExtension) = ".DOC" Then
            If System.IO.File.Exists(Path) Then
                Dim strApplication As String
                strApplication = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("windir"), "DDConvertRtf.exe")
                If System.IO.File.Exists(strApplication) Then
                    Dim oDDConvertProcess As System.Diagnostics.Process
                    Dim oDDConvertProcessStartInfo As New System.Diagnostics.ProcessStartInfo
                    oDDConvertProcessStartInfo.FileName = strApplication
                    oDDConvertProcessStartInfo.Arguments = Path
                    oDDConvertProcessStartInfo.UseShellExecute = True
                    oDDConvertProcessStartInfo.ErrorDialog = False
                    oDDConvertProcess = System.Diagnostics.Process.Start(oDDConvertProcessStartInfo)

                    oDDConvertProcess.WaitForExit()
                    Application.DoEvents()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' On Error Resume Next means repeated calls or a missing connection raise no error.
    ''' </summary>
    Public Function TearDown()
        On Error Resume Next
        Server.TearDown()
        Server = Nothing
    End Function

    Public ReadOnly Property ServerConn() As clsServerConn
        Get
            Return Server
        End Get

    End Property

    ''' <summary>
    ''' True only when the first four bytes match the fixed signature; a short, unreadable or
    ''' failing file gives False.
    ''' </summary>
    Private Function IsZipCompressed(sFile As String) As Boolean
        Dim oResult As Boolean = False
        Try
            Dim oFileReader As System.IO.FileStream
            oFileReader = System.IO.File.OpenRead(sFile)

            ' Check the signature
            If oFileReader.ReadByte = 80 AndAlso oFileReader.ReadByte = 75 AndAlso oFileReader.ReadByte = 3 AndAlso oFileReader.ReadByte = 4 Then
                oResult = True
            End If
            oFileReader.Close()
            oFileReader = Nothing

        Catch se As Exception
            LogError(se, "IsZipCompressed")
        End Try

        Return oResult
    End Function

    ''' <summary>
    ''' Same pattern as IsZipCompressed, using the six-byte signature named below.
    ''' </summary>
    Private Function IsRtfFile(sFile As String) As Boolean
        'Signature hex 7b 5c 72 74 66 31 ({\rtf1)

        Dim oResult As Boolean = False
        Try
            Dim oFileReader As System.IO.FileStream
            oFileReader = System.IO.File.OpenRead(sFile)

            ' Check the signature
            If oFileReader.ReadByte = 123 AndAlso oFileReader.ReadByte = 92 AndAlso oFileReader.ReadByte = 114 AndAlso oFileReader.ReadByte = 116 AndAlso oFileReader.ReadByte = 102 AndAlso oFileReader.ReadByte = 49 Then
                oResult = True
            End If
            oFileReader.Close()
            oFileReader = Nothing

        Catch se As Exception
            LogError(se, "IsRtfFile")
        End Try

        Return oResult
    End Function

    ''' <summary>
    ''' Returns the server's lock holder for Key, or an empty string when Key is empty or the call
    ''' fails.
    ''' </summary>
    Public ReadOnly Property LockedBy As String
        Get
            Try
                If (Key.Length > 0) Then
                    Return Server.FileLockedBy(Key)
                End If
            Catch ex As Exception
                LogError(ex, "LockedBy")
            End Try
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' False covers both a server refusal and a logged error.
    ''' </summary>
    Public Function LockFile() As Boolean
        Try
            Return Server.LockFile(Key)
        Catch ex As Exception
            LogError(ex, "LockFile")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' False covers both a server refusal and a logged error, as in LockFile.
    ''' </summary>
    Public Function UnlockFile() As Boolean
        Try
            Return Server.UnlockFile(Key)
        Catch ex As Exception
            LogError(ex, "LockFile")
        End Try
        Return False
    End Function
End Class
