' Helpers shared by the client forms: they scale forms and controls to the screen DPI and remember
' window positions, turn a user's filter text into SQL WHERE fragments or FILTERXML elements for
' three database types, parse loose date strings and date or text macros, and apply or strip input
' masks. A second group works with a live Word application through late binding; when no
' application object is set, it falls back to values cached under the DornenoDirect registry key.
' Those values cover content controls, template book keys and blob item keys. In this module only
' SetWindowSize assigns DpiScale, so controls scaled before it runs are multiplied by the default
' of 1. SaveContentControlDataInRegistry writes the registry cache that the window-handle based
' calls such as CanUseContentControlTemplate and GetNewBlobItemKey later read.
Option Explicit On 

Imports Microsoft.Win32
Imports System.IO
Imports Dorneno.DornenoSec
Imports FenbeTra.mdlGlobal
Imports System.Runtime.InteropServices

Public Module mdlFormsGlobal

    Private Const DORNENO_FONTBOLD As Integer = 65536
    Private Const DORNENO_FONTITALIC As Integer = 131072

    ''' <summary>
    ''' Value names under the DornenoDirect registry key; SaveContentControlDataInRegistry and
    ''' SetBlobItemKey write them, and the calls that only get a window handle read them back.
    ''' </summary>
    Private Const CANUSECONTENTCONTROLS As String = "CanUseContentControls"
    Private Const CONTENTTEMPLATEBOOKKEY As String = "ContentTemplateBookKey"
    Private Const CONTENTCONTROLVALUES As String = "ContentControlValues"
    Private Const CONTENTBLOBITEMKEY As String = "ContentBlobItemKey"
    Private Const ODMADOCNAMEPREFIX As String = "$DORNENO$"
    Private Const ODMAMAXDOCNAMELEN As Integer = 180

    ''' <summary>
    ''' Prompt character that StripInputMaskFromValue drops from a value when the caller asks for
    ''' prompts to be stripped.
    ''' </summary>
    Public Const MASKCHAR As String = "_"

    ''' <summary>
    ''' Per-book settings built by StoreBookInfo from a book's data row and cached in a caller-owned
    ''' hashtable keyed by item key; RetrieveBookInfo reads them back.
    ''' </summary>
    Public Structure BookInfo
        ''' <summary>
        ''' Set from bit 32 of the row's NUM1 column.
        ''' </summary>
        Dim HierachicalBook As Boolean
        Dim ItemType As String
        Dim HasExclusiveDocumentBook As Boolean
        ''' <summary>
        ''' The three exclusive-document fields are only filled for FOLDER books whose row has the
        ''' matching columns.
        ''' </summary>
        Dim ExclusiveDocumentBookKey As String
        Dim HierarchicalExclusiveDocumentBook As Boolean
        Dim MetaDataBookKey As String
        ''' <summary>
        ''' Only True when the book is hierarchical and bit 4096 of NUM1 is also set.
        ''' </summary>
        Dim MandatorySubBook As Boolean
    End Structure

    Dim m_htblBlobKeyAndName As Hashtable
    Dim m_htblBlobKeyAndDescription As Hashtable
    Dim m_sBlobKey As String
    ''' <summary>
    ''' Late-bound Word application object; when Nothing, the content-control helpers read the
    ''' registry cache instead of a live document.
    ''' </summary>
    Dim m_WordApp As Object

    ''' <summary>
    ''' Length a blob item key taken from an ODMA document name must have; StoreBookInfo also uses
    ''' the value 32 as a bit mask on NUM1.
    ''' </summary>
    Private Const DORNENO_STR_LEN As Integer = 32
    ''' <summary>
    ''' Pipe-separated operators that GetFilterQuery refuses in strict mode; the upper-cased filter
    ''' text is searched for each as a substring, so any value containing '&lt;' or '&gt;' is
    ''' refused.
    ''' </summary>
    Private Const SQL_STRICT_FILTER_RESTRICTION As String = "<|>|NOT LIKE|IS NULL|IS NOT NULL"

    Private m_alEnvironments As ArrayList
    Private m_oCurrrentEnvironment As clsEnvironment

    ''' <summary>
    ''' Ratio of the screen's horizontal DPI to 96, rounded to two decimals, e.g. 120 DPI gives 1.25
    ''' and 144 DPI gives 1.5; every scaling helper multiplies positions and sizes by it.
    ''' </summary>
    Public DpiScale As Double = 1

    ''' <summary>
    ''' Infers a column's type from its name alone, first match winning: a name containing DATE is a
    ''' date, then NUM or SEQUENCE makes it numeric, then a BOL prefix or exactly PROCESSED makes it
    ''' yes/no, and anything else is a string. Because DATE is tested first, 'DATE_NUM' counts as a
    ''' date.
    ''' </summary>
    Public Function GetFieldType(ByVal sFieldName As String) As FieldType
        If (InStr(sFieldName, "DATE")) <> 0 Then
            Return FieldType.DATE_FIELD
        ElseIf InStr(sFieldName, "NUM") Or InStr(sFieldName, "SEQUENCE") Then
            Return FieldType.NUMERIC_FIELD
        ElseIf sFieldName.StartsWith("BOL") Or sFieldName.Equals("PROCESSED") Then
            Return FieldType.YESNO_FIELD
        Else
            Return FieldType.STRING_FIELD
        End If
    End Function

    ''' <summary>
    ''' Builds a database-specific date literal for SQL text. Access gets the first 14 characters of
    ''' the Date2Timestamp string, Oracle a To_Date call in DD-MM-YYYY order, and SQL Server a
    ''' CONVERT with style 120 in year-month-day order. Without bIncludeTime the time part is
    ''' dropped first; with it only hours and minutes are written, never seconds. Any other database
    ''' type returns an empty string.
    ''' </summary>
    Public Function Date2Sql(ByVal dtTemp As Date, ByVal dbType As DornenoDbType, Optional ByVal bIncludeTime As Boolean = False) As String
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sHour As String = String.Empty
        Dim sMinutes As String = String.Empty
        Dim sDate As String = String.Empty

        Date2Sql = String.Empty

        'if time is not relevant: dbTemp should be converted 
        'to 12:00:00 AM
        If Not bIncludeTime Then dtTemp = dtTemp.Date

        Select Case dbType
            Case DornenoDbType.ACCESS_DB
                Date2Sql = Date2Timestamp(dtTemp).Substring(0, 14)
                Exit Function
            Case DornenoDbType.MSSQL_DB, DornenoDbType.ORACLE_DB

                ' Zero-padding: a '0' is prefixed and, if that gives three characters, the first
                ' is dropped, so day 5 becomes '05' while day 17 stays '17'; hours and minutes
                ' below use the same trick.
                sDay = "0" & dtTemp.Day
                sMonth = "0" & dtTemp.Month
                sYear = dtTemp.Year
                If sDay.Length > 2 Then
                    sDay = sDay.Substring(1)
                End If
                If sMonth.Length > 2 Then
                    sMonth = sMonth.Substring(1)
                End If
                If bIncludeTime Then
                    sHour = "0" & dtTemp.Hour
                    sMinutes = "0" & dtTemp.Minute
                    If sHour.Length > 2 Then
                        sHour = sHour.Substring(1)
                    End If
                    If sMinutes.Length > 2 Then
                        sMinutes = sMinutes.Substring(1)
                    End If
                End If

                ' Oracle: day 5 and month 3 give '05-03-' followed by the year, and with time hour
                ' 9 and minute 7 add ' 09:07' matched by the HH24:MI mask.
                If dbType = DornenoDbType.ORACLE_DB Then
                    sDate = sDay & "-" & sMonth & "-" & sYear
                    If bIncludeTime Then
                        sDate &= " " & sHour & ":" & sMinutes
                        Date2Sql = "To_Date('" & sDate & "', 'DD-MM-YYYY HH24:MI')"
                    Else
                        Date2Sql = "To_Date('" & sDate & "', 'DD-MM-YYYY')"
                    End If
                ElseIf dbType = DornenoDbType.MSSQL_DB Then
                    ' SQL Server order is year-month-day, the layout style 120 expects, with an
                    ' optional ' hh:mm' suffix.
                    sDate = sYear & "-" & sMonth & "-" & sDay
                    If bIncludeTime Then
                        sDate &= " " & sHour & ":" & sMinutes
                    End If
                    Date2Sql = "CONVERT(datetime, '" & sDate & "', 120)"
                End If
        End Select

    End Function

    ''' <summary>
    ''' True only when the current process is named OUTLOOK or GRPWISE, as detected by the two
    ''' cached properties further down.
    ''' </summary>
    Public ReadOnly Property AllowFileNameOverwrite() As Boolean
        Get
            AllowFileNameOverwrite = False
            If ActiveInOutLook Or ActiveInGroupWise Then
                AllowFileNameOverwrite = True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Assigned by SaveContentControlDataInRegistry from the document's Application; while set,
    ''' content-control lookups read the active document rather than the registry.
    ''' </summary>
    Public Property WordApp() As Object
        Get
            WordApp = m_WordApp
        End Get
        Set(ByVal Value As Object)
            m_WordApp = Value
        End Set
    End Property

    ''' <summary>
    ''' With a Word application set, returns True only when the active document has a non-empty
    ''' FullName, the application version is above 11 and the document SaveFormat is 12 or 16.
    ''' Without one, a non-zero handle that belongs to Word reads the cached flag, True only when it
    ''' holds '1'. A zero handle or any late-bound failure returns False.
    ''' </summary>
    Public Function CanUseContentControlTemplate(ByVal iClientHwnd As Integer) As Boolean
        Dim sFullName As String = String.Empty
        Dim doc As Object
        Dim iCanUse As Integer = -1 '-1 unknown 0 false 1 true
        Try
            If (WordApp IsNot Nothing) Then
                doc = WordApp.ActiveDocument
                If CStr(doc.FullName).Length > 0 AndAlso WordApp.Version > 11 AndAlso _
                    (doc.SaveFormat = 12 Or doc.SaveFormat = 16) Then
                    iCanUse = 1
                End If
            Else
                If iClientHwnd <> 0 AndAlso IsWordHwnd(iClientHwnd) Then
                    iCanUse = IIf(LoadReg(CANUSECONTENTCONTROLS, "0") = "1", 1, 0)
                End If
            End If
            Return iCanUse = 1

        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads the CONTAINER_ITEM_KEY custom property of the active document, or the cached registry
    ''' copy when no application is set; a missing property is logged and the empty result stays.
    ''' </summary>
    Public ReadOnly Property BookKeyFromContentTemplate() As String
        Get
            BookKeyFromContentTemplate = String.Empty
            Try
                If WordApp Is Nothing Then
                    BookKeyFromContentTemplate = LoadReg(CONTENTTEMPLATEBOOKKEY, String.Empty)
                Else
                    BookKeyFromContentTemplate = WordApp.ActiveDocument.CustomDocumentProperties("CONTAINER_ITEM_KEY").Value
                End If
            Catch ex As Exception
                LogError(ex, "BookKeyFromContentTemplate")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Measures DpiScale from the form's graphics, then either restores a saved position and size
    ''' or, with none saved, enlarges the form by DpiScale, and finally scales every child control
    ''' recursively. Saved values are 'Top|Left|Height|Width' as written by StoreWindowSize under
    ''' the current environment key; fewer than four parts leave the form untouched. Example: at 144
    ''' DPI, an unsaved 400 by 300 form becomes 600 by 450.
    ''' </summary>
    Public Sub SetWindowSize(ByRef myForm As Form)

        'scale current control to the current DPI (Dots per inch)
        'this is to make sure that screens ok in win 7 with larger resolutions
        Dim sSizeOf As String
        Dim sSizes() As String
        Try
            ' If measuring fails, DpiScale keeps its previous value.
            Dim g As Graphics = myForm.CreateGraphics()
            DpiScale = Math.Round(g.DpiX / 96, 2)
            g.Dispose()
        Catch ex As Exception
        End Try

        Try
            ' Turned off so the form's own font-based scaling does not resize it on top of the
            ' manual scaling below.
            myForm.AutoScale = False

            sSizeOf = GetSetting(CurrentEnvironment.EnvironmentKey, "Config", "SizeOf_" & myForm.Name, "")
            If sSizeOf <> "" Then
                sSizes = Split(sSizeOf, "|")
                If sSizes.Length >= 4 Then
                    ' Val reads the leading number of each part, so a non-numeric part gives 0.
                    myForm.Top = Val(sSizes(0))
                    myForm.Left = Val(sSizes(1))
                    myForm.Height = Val(sSizes(2))
                    myForm.Width = Val(sSizes(3))
                End If
            Else
                myForm.Width *= DpiScale
                myForm.Height *= DpiScale
            End If
            myForm.Update()
            ' Child controls are scaled even when a saved size was restored, since only the form's
            ' own bounds are stored.
            For Each ctl As Control In myForm.Controls
                ScaleControl(ctl)
            Next
        Catch ex As Exception
            LogError(ex, "SetWindowSize")
        End Try
    End Sub

    ''' <summary>
    ''' Scales the children of a user control with the current DpiScale; the user control's own size
    ''' is left alone.
    ''' </summary>
    Public Sub ScaleUserControl(ByRef uc As UserControl)
        Try
            uc.Update()
            For Each ctl As Control In uc.Controls
                ScaleControl(ctl)
            Next
        Catch ex As Exception
            LogError(ex, "ScaleUserControl")
        End Try
    End Sub

    ''' <summary>
    ''' Rescales one control from its anchors so that the gap to each anchored edge grows by
    ''' DpiScale, then recurses into its children. Example with DpiScale 1.5, parent width 1000,
    ''' Left 100 and Width 600 anchored left and right: the right gap 300 becomes 450, Left becomes
    ''' 150, and Width becomes 1000 - 150 - 450 = 400. A non-positive result leaves the size
    ''' unchanged.
    ''' </summary>
    Private Sub ScaleControl(ByRef ctl As Control)
        Dim bIsPanel As Boolean
        Dim bIsScrollBar As Boolean
        Dim dScaled As Double
        Dim dWidth As Double
        Dim dScaledH As Double
        Dim dHeight As Double
        Try
            ' Only a control named PictureBox2 or Panel1 whose Tag is 'IsTopPanel' counts as the
            ' top panel; its horizontal position and width are not changed.
            bIsPanel = (ctl.Name = "PictureBox2" OrElse ctl.Name = "Panel1") AndAlso ctl.Tag = "IsTopPanel"
            ' True for every control whose type name does not end in 'ScrollBar'; the size changes
            ' below run only when it is True, so scroll bars are moved but keep their size.
            bIsScrollBar = Not ctl.GetType.ToString.EndsWith("ScrollBar")
            ctl.SuspendLayout()

            If Not bIsPanel Then
                ' dScaled is the scaled distance from the control's right edge to the parent's
                ' right edge, measured before Left is changed.
                If (ctl.Anchor And AnchorStyles.Right) = AnchorStyles.Right Then
                    'Control anchored to the right.
                    dScaled = DpiScale * (ctl.Parent.Width - ctl.Left - ctl.Width)

                    If (ctl.Anchor And AnchorStyles.Left) = AnchorStyles.Left Then
                        'control anchored right AND left
                        ctl.Left = ctl.Left * DpiScale

                        ' The width is what remains between the scaled Left and the scaled right
                        ' gap.
                        If bIsScrollBar Then
                            dWidth = (ctl.Parent.Width - ctl.Left) - dScaled
                            If dWidth > 0 Then
                                ctl.Width = dWidth
                            End If
                        End If

                    Else
                        'Only to the right - resize & move correctly
                        ctl.Left = ctl.Parent.Width - dScaled - (ctl.Width * DpiScale)
                    End If
                ElseIf (ctl.Anchor And AnchorStyles.Left) = AnchorStyles.Left Then
                    ' Anchored left only: just the left offset is scaled.
                    ctl.Left = DpiScale * ctl.Left
                End If
            End If

            ' Vertical handling mirrors the horizontal one, using the gap to the parent's bottom
            ' edge.
            If (ctl.Anchor And AnchorStyles.Bottom) = AnchorStyles.Bottom Then
                'Control anchored to the bottom.
                dScaledH = DpiScale * (ctl.Parent.Height - ctl.Top - ctl.Height)

                If (ctl.Anchor And AnchorStyles.Top) = AnchorStyles.Top Then
                    'control anchored to top AND bottom.
                    ctl.Top = ctl.Top * DpiScale

                    If bIsScrollBar Then
                        dHeight = (ctl.Parent.Height - ctl.Top) - dScaledH
                        If dHeight > 0 Then
                            ctl.Height = dHeight
                        End If
                    End If
                Else
                    'Only to the bottom - resize & move correctly
                    ctl.Top = ctl.Parent.Height - dScaledH - (ctl.Height * DpiScale)
                End If
            ElseIf (ctl.Anchor And AnchorStyles.Top) = AnchorStyles.Top Then
                ' Anchored top only: just the top offset is scaled.
                ctl.Top = DpiScale * ctl.Top

            End If

            If bIsScrollBar Then
                ' Axes anchored at both ends were already sized from their gaps above, so only the
                ' other axes are multiplied here; the top panel keeps its width.
                If (ctl.Anchor And (AnchorStyles.Top Or AnchorStyles.Bottom)) <> (AnchorStyles.Top Or AnchorStyles.Bottom) Then
                    ctl.Height = DpiScale * ctl.Height
                End If
                If Not bIsPanel Then
                    If (ctl.Anchor And (AnchorStyles.Left Or AnchorStyles.Right)) <> (AnchorStyles.Left Or AnchorStyles.Right) Then
                        ctl.Width = DpiScale * ctl.Width
                    End If
                End If
            End If

            ' Scales an Integer ItemHeight property through reflection on controls that have one,
            ' such as list boxes.
            ScaleProperty(ctl, "ItemHeight", GetType(Integer))

            ' Pairs with the SuspendLayout above so all bound changes are laid out once.
            ctl.ResumeLayout()
            ctl.Update()

            ' Nested containers have their own bounds changed before their children; an exception
            ' in one control is logged and its children are then not scaled.
            For Each ctrl As Control In ctl.Controls
                ScaleControl(ctrl)
            Next
        Catch ex As Exception
            LogError(ex, "ScaleControl")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a public property by name and exact type; absent properties are ignored and
    ''' failures to read or write are swallowed. The product is rounded to an Integer on assignment,
    ''' so 17 at 1.25 gives 21.
    ''' </summary>
    Private Sub ScaleProperty(ByRef ctl As Object, ByVal sProperty As String, ByVal PropertyType As Type)
        Dim pi As System.Reflection.PropertyInfo = ctl.GetType().GetProperty(sProperty, PropertyType)
        If pi IsNot Nothing Then
            Try
                Dim i As Integer = DpiScale * pi.GetValue(ctl, Nothing)
                pi.SetValue(ctl, i, Nothing)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Scales a grid's caption and row heights and the first split's column caption height, and
    ''' rebuilds the grid font in the same family at the parent's point size. It does not recurse
    ''' and reads ctl.Parent, so the grid must already be placed in a container.
    ''' </summary>
    Public Sub ScaleTrueDbGrid(ByRef ctl As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        ctl.CaptionHeight = DpiScale * ctl.CaptionHeight
        ctl.RowHeight = DpiScale * ctl.RowHeight
        ctl.Font = New System.Drawing.Font(ctl.Font.FontFamily, ctl.Parent.Font.SizeInPoints)


        'following code is to change the column size of the captionheight
        ctl.Splits(0).ColumnCaptionHeight = DpiScale * ctl.Splits(0).ColumnCaptionHeight

    End Sub

    ''' <summary>
    ''' Writes the form's Top, Left, Height and Width as one pipe-joined string under 'SizeOf_' plus
    ''' the form name, the format SetWindowSize reads back, e.g. '10|20|450|600'.
    ''' </summary>
    Public Sub StoreWindowSize(ByRef myForm As Form)

        Dim i As Integer
        Dim sSizeOf As String
        Dim sSizes(3) As String

        Try
            sSizes(0) = myForm.Top.ToString
            sSizes(1) = myForm.Left.ToString
            sSizes(2) = myForm.Height.ToString
            sSizes(3) = myForm.Width.ToString

            For i = 0 To sSizes.Length - 1
                ' A pipe is only added once the string already holds a part, so no separator
                ' leads.
                If sSizeOf <> "" Then sSizeOf = sSizeOf & "|"
                sSizeOf = sSizeOf & sSizes(i)
            Next
            If sSizeOf <> "" Then
                SaveSetting(CurrentEnvironment.EnvironmentKey, "Config", "SizeOf_" & myForm.Name, sSizeOf)
            End If
        Catch ex As Exception
            LogError(ex, "StoreWindowSize")
        End Try
    End Sub


    ''' <summary>
    ''' Reads DornenoButtons from the per-user DornenoDirect settings key; a missing key or value
    ''' both mean True, and only a stored 0 turns the buttons off.
    ''' </summary>
    Public Function HasDornenoButtons() As Boolean
        Using regKeyHKCU As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DornenoDirect", False)
            If Not regKeyHKCU Is Nothing Then
                Return (regKeyHKCU.GetValue("DornenoButtons", 1) <> 0)
            End If
        End Using

        Return True

    End Function

    ''' <summary>
    ''' Formats a date as two-digit day, abbreviated month name and four-digit year in the culture
    ''' picked from a two-letter code, by switching the thread culture around the ToString call and
    ''' then restoring it. Only NL, EN, DE and FR are mapped; any other code ends in the catch,
    ''' which logs it and returns Nothing before the culture is changed.
    ''' </summary>
    Public Function DateFormat(ByVal dDate As Date, ByVal bUseTime As Boolean, ByVal sLanguage As String) As String
        Dim sLangCode As String
        Dim sDateFormat As String
        Try
            Select Case sLanguage
                Case "NL" : sLangCode = "nl-nl" : sDateFormat = "dd MMM yyyy"
                Case "EN" : sLangCode = "en-GB" : sDateFormat = "dd MMM yyyy"
                Case "DE" : sLangCode = "de-DE" : sDateFormat = "dd MMM yyyy"
                Case "FR" : sLangCode = "fr-FR" : sDateFormat = "dd MMM yyyy"
            End Select

            Dim OldCI As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(sLangCode)

            DateFormat = dDate.ToString(sDateFormat)
            System.Threading.Thread.CurrentThread.CurrentCulture = OldCI

        Catch ex As Exception
            LogError(ex, "DateFormat")
        End Try
    End Function

    ''' <summary>
    ''' The three wrapping routines forward their arguments and results unchanged to the DornenoSec
    ''' library.
    ''' </summary>
    Public Function DornenoWrapInit(ByVal fnt As System.Drawing.Font) As Boolean
        Return Dorneno.DornenoSec.DornenoWrapInit(fnt)
    End Function
    Public Function DornenoWrap(ByVal sIn As String, ByVal lWidth As Integer) As String
        Return Dorneno.DornenoSec.DornenoWrap(sIn, lWidth)
    End Function
    Public Sub DornenoWrapTerminate()
        Dorneno.DornenoSec.DornenoWrapTerminate()
    End Sub
    ''' <summary>
    ''' Resolves a date macro to a Date, giving Date.MinValue for anything unrecognised. %USER_name%
    ''' reads that user field and parses it with CDate, so a User must be passed for it. DATE() is
    ''' today at midnight and DATE() followed by a signed number adds that many days; NOW() is the
    ''' current time and a suffix adds hours; the two LASTCHANGE forms equal NOW(). Example:
    ''' 'DATE()-7' leaves '-7', so the result is seven days before today.
    ''' </summary>
    Public Function CalculateDateMacro(ByVal sMacro As String, Optional ByRef User As clsUser = Nothing) As Date
        Dim iDays As Integer
        Dim Hours As Integer
        CalculateDateMacro = Date.MinValue
        If sMacro.StartsWith("%USER_") Then
            'dorneno user field
            Dim sUserField As String = sMacro.Replace("%USER_", "").Replace("%", "")
            ' An empty field value leaves MinValue; text that is not a date makes CDate throw to
            ' the caller.
            sMacro = User.GetUserFieldValue(sUserField)
            If sMacro.Length > 0 Then
                CalculateDateMacro = CDate(sMacro)
            End If

        ElseIf sMacro.StartsWith("DATE()") Then
            'date macro
            If sMacro = "DATE()" Then
                CalculateDateMacro = Date.Today
            Else
                ' Val reads only the leading number, so 'DATE()+3x' adds 3 days and a suffix
                ' without digits adds 0.
                iDays = Val(Replace(sMacro, "DATE()", ""))
                CalculateDateMacro = Date.Today.AddDays(iDays)
            End If

        ElseIf sMacro.StartsWith("NOW()") Or sMacro.Equals("LASTCHANGEDATE()") Or sMacro.Equals("LASTCHANGEDDATE()") Then
            'now macro
            If sMacro = "NOW()" Or sMacro.Equals("LASTCHANGEDATE()") Or sMacro.Equals("LASTCHANGEDDATE()") Then
                CalculateDateMacro = Date.Now
            Else
                ' Same pattern in hours: 'NOW()+2' is two hours from now.
                Hours = Val(Replace(sMacro, "NOW()", ""))
                CalculateDateMacro = Date.Now.AddHours(Hours)
            End If
        End If
    End Function

    ''' <summary>
    ''' Upper-cases the macro and maps it to the given user: full name, user name, phone, fax,
    ''' location or a named user field. The SETINVISIBLE forms give '1', the LASTCHANGE forms give
    ''' today's date formatted in the user's language, and anything else gives an empty string.
    ''' </summary>
    Public Function CalculateTextMacro(ByVal sMacro As String, ByRef User As clsUser) As String
        sMacro = sMacro.ToUpper()
        If sMacro.Equals("%BEHANDELAAR%") Or sMacro.Equals("%HANDLER%") Or sMacro.Equals("LASTCHANGEDBY()") Then
            sMacro = User.FullName
        ElseIf sMacro.Equals("%USER%") Then
            sMacro = User.UserName
        ElseIf sMacro.Equals("%USERTEL%") Then
            sMacro = User.Phone
        ElseIf sMacro.Equals("%USERFAX%") Then
            sMacro = User.Fax
        ElseIf sMacro.Equals("%USERLOC%") Then
            sMacro = User.Location
        ElseIf sMacro.StartsWith("%USER_") Then
            'dorneno user field
            Dim sUserField As String = sMacro.Replace("%USER_", "").Replace("%", "")
            If sMacro.Length > 0 Then
                sMacro = User.GetUserFieldValue(sUserField)
            Else
                sMacro = ""
            End If
        ElseIf IsSetInvMacro(sMacro) Then
            sMacro = "1"
        ElseIf sMacro.Equals("LASTCHANGEDATE()") Or sMacro.Equals("LASTCHANGEDDATE()") Then
            sMacro = DateFormat(Date.Now, True, User.GetLanguageAsString)
        Else
            sMacro = ""
        End If
        Return sMacro
    End Function

    ''' <summary>
    ''' Accepts SETINVISIBLE with an empty, ON, TRUE or 1 argument in any case; spaces are removed
    ''' first, so 'SetInvisible( On )' matches.
    ''' </summary>
    Public Function IsSetInvMacro(ByVal sMacro As String) As Boolean
        sMacro = sMacro.Replace(" ", "").Trim.ToUpper()

        IsSetInvMacro = sMacro.Equals("SETINVISIBLE()") Or sMacro.Equals("SETINVISIBLE(ON)") Or _
                        sMacro.Equals("SETINVISIBLE(TRUE)") Or sMacro.Equals("SETINVISIBLE(1)")
    End Function

    ''' <summary>
    ''' Removes leading characters up to the first digit, dot, comma or minus, and trailing
    ''' characters after the last digit, dot, comma or percent sign, leaving the middle as it is.
    ''' Example: 'EUR 1.250,00 total' becomes '1.250,00', and 'abc' becomes empty. Nothing as input
    ''' ends in the catch and returns an empty string.
    ''' </summary>
    Public Function NumericPart(ByVal sNum As String) As String
        Try
            ' 1 remove all non-numeric chars and formulica characters from beginning
            sNum = System.Text.RegularExpressions.Regex.Replace(sNum, "^[^0-9|.|,|-]*", "")

            ' 2 remove all non-numeric chars and formulica characters from end except "%"
            sNum = System.Text.RegularExpressions.Regex.Replace(sNum, "[^0-9|.|,|-|\%]*$", "")

            ' 3 return the formatted value
            Return sNum

        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Extracts the format code from a default-value string: the text after the first '@', then
    ''' without a leading BARCODE and its optional bracketed options, then without one leading 'R',
    ''' then cut before any DISPLAY: section. Example: 'x@BARCODE[39]R#,##0 DISPLAY:y' gives
    ''' '#,##0'. A string with no '@' gives an empty result.
    ''' </summary>
    Public Function GetFormatCode(ByVal strDefaultstring As String) As String
        Dim strRetFormatCode As String = ""
        Try
            If (Not strDefaultstring.IndexOf("@") = -1) Then
                strRetFormatCode = strDefaultstring.Substring(strDefaultstring.IndexOf("@") + 1)
            End If
            If strRetFormatCode.ToUpper.StartsWith("BARCODE") Then
                strRetFormatCode = strRetFormatCode.Substring(strRetFormatCode.ToUpper.IndexOf("BARCODE") + 7)
                If (strRetFormatCode.IndexOf("[") > -1 And strRetFormatCode.IndexOf("]") > -1) Then
                    strRetFormatCode = strRetFormatCode.Substring(strRetFormatCode.IndexOf("]") + 1)
                End If
            End If
            If strRetFormatCode.ToUpper.StartsWith("R") Then
                strRetFormatCode = strRetFormatCode.Substring(strRetFormatCode.ToUpper.IndexOf("R") + 1)
            End If
            If strRetFormatCode.ToUpper.IndexOf("DISPLAY:") > -1 Then
                ' The cut also drops the one character just before DISPLAY:, normally the
                ' separating space; DISPLAY: at the very start gives a length of -1, which throws
                ' and is logged, so the result is empty.
                strRetFormatCode = strRetFormatCode.Substring(0, strRetFormatCode.ToUpper.IndexOf("DISPLAY:") - 1)
            End If
            Return strRetFormatCode

        Catch ex As Exception
            LogError(ex, "GetFormatCode")
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' A character check, not a parse: after trimming, every character must be a digit, dot or
    ''' comma, except that a minus is allowed first and a percent sign last. So '-5%' and '1.2.3'
    ''' pass, '5-' and an empty string fail, and a lone '-' or '%' passes because it is both first
    ''' and last.
    ''' </summary>
    Public Function IsNumeric(ByVal sNumber As String) As Boolean

        Dim i As Integer
        Dim sChar() As Char

        sNumber = sNumber.Trim
        sChar = sNumber.ToCharArray
        IsNumeric = sNumber.Length > 0
        For i = 0 To sChar.Length - 1
            If Not (Char.IsNumber(sChar(i)) Or CStr(sChar(i)) = "." Or CStr(sChar(i)) = ",") Then
                If Not (i = 0 And CStr(sChar(i)) = "-") Then
                    If Not (i = sChar.Length - 1 And CStr(sChar(i)) = "%") Then
                        IsNumeric = False
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' True when CDate can parse the text in the current culture and Date2Sql accepts the result
    ''' for that database type; any exception means False.
    ''' </summary>
    Public Function IsDate(ByVal sDate As String, ByVal dbType As DornenoDbType) As Boolean
        IsDate = True
        Try
            Date2Sql(CDate(sDate), dbType)
        Catch ex As Exception
            IsDate = False
        End Try
    End Function

    ''' <summary>
    ''' Checks numeric filter text that may start with a comparison. When it starts with =, &gt; or
    ''' &lt;, the part after the last operator character must pass IsNumeric and, when the operator
    ''' is longer than one character, the whole prefix must be one of &lt;=, &gt;=, =, &lt;, &gt;,
    ''' &lt;&gt;. Example: '&gt;=10' and '&lt;&gt;5' pass, '&gt;abc' fails on its value.
    ''' </summary>
    Public Function IsNumericData(ByVal sData As String) As Boolean
        Dim sOperatorIndex As Integer = 0
        Dim bRes As Boolean = True
        Try
            sData = sData.Trim.ToUpper
            If sData.StartsWith("=") Or sData.StartsWith(">") Or sData.StartsWith("<") Then
                ' The operator's end is found by looking for '=' first, then '>', then '<', each
                ' by its last occurrence.
                If InStr(sData, "=") > 0 Then
                    sOperatorIndex = sData.LastIndexOf("=")
                ElseIf InStr(sData, ">") > 0 Then
                    sOperatorIndex = sData.LastIndexOf(">")
                Else
                    sOperatorIndex = sData.LastIndexOf("<")
                End If

                If Not IsNumeric(sData.Substring(sOperatorIndex + 1)) _
                    Or (sOperatorIndex > 0 And _
                        Not System.Text.RegularExpressions.Regex.IsMatch(sData.Substring(0, sOperatorIndex + 1), "^(<=|>=|=|<|>|<>)$")) Then
                    bRes = False
                End If
            Else
                If Not IsNumeric(sData) Then
                    bRes = False
                End If
            End If
            Return bRes
        Catch ex As Exception
            LogError(ex, "IsNumericData")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns one column's filter input into a WHERE fragment, a FILTERXML element or a marker:
    ''' 'StrictFilterOperator' when strict mode finds a refused operator, 'INVALID' for unusable
    ''' dates or numbers, and an empty string when the text or column is empty or no case applies.
    ''' The column type comes from its name through GetFieldType. sOperator is read for Date input
    ''' but overwritten by GetOperatorAndValue for text. String values are upper-cased with single
    ''' quotes doubled; numeric text is inserted as typed once IsNumericData accepts it.
    ''' </summary>
    Public Function GetFilterQuery(ByVal oFilterText As Object, _
                                   ByVal sFilterCol As String, _
                                   ByVal dbType As DornenoDbType, _
                                   Optional ByVal sTableSqlPrefix As String = "", _
                                   Optional ByVal sOperator As String = "", _
                                   Optional ByVal bUseStrictFilterCondition As Boolean = False, _
                                   Optional bFilterAsXML As Boolean = False) As String

        Dim bHasTime As Boolean
        Dim sOperAndValue As String
        Dim sOperAndValueLike As String = String.Empty
        Dim saRestrictedOperators As String()
        Dim i As Integer

        Dim dFilterDate As Date
        Dim strFilterValue As String = String.Empty

        Try
            ' Only strings are trimmed; Date values pass through untouched.
            If oFilterText.GetType.Name = "String" Then
                oFilterText = oFilterText.Trim()
            End If
            sFilterCol = sFilterCol.Trim()

            ' The strict check applies to string input only; otherwise strFilterValue stays empty,
            ' which the string branch below relies on to skip the strict path.
            If bUseStrictFilterCondition And Len(oFilterText) > 0 And _
                String.Compare(oFilterText.GetType.Name, "String", True) = 0 Then
                saRestrictedOperators = SQL_STRICT_FILTER_RESTRICTION.Split("|")
                strFilterValue = oFilterText.ToString

                For i = 0 To saRestrictedOperators.Length - 1
                    If (strFilterValue.ToUpper.IndexOf(saRestrictedOperators(i)) >= 0) Then
                        Return "StrictFilterOperator"
                    End If
                Next
            End If

            If Len(oFilterText) > 0 And sFilterCol.Length > 0 Then
                'Keep in line with the code for server side: MasterSystemProxy.XmlFilterToClause
                If sTableSqlPrefix = "." Then sTableSqlPrefix = ""
                ' XML mode returns at once without building SQL: SEQUENCE is renamed IT_SEQUENCE,
                ' yes/no columns get '1 OR Y OR J' for a case-insensitive TRUE and 'N OR 0'
                ' otherwise, and a Date value becomes the operator, a space and a yyyyMMddHHmmss
                ' stamp. Column and value are XML-encoded into the element's attributes.
                If bFilterAsXML Then
                    Dim FilterValue As String
                    If String.Compare(sFilterCol, "SEQUENCE", True) = 0 Then
                        sFilterCol = "IT_SEQUENCE"
                    ElseIf GetFieldType(sFilterCol) = FieldType.YESNO_FIELD Then
                        If String.Compare(oFilterText, "TRUE", True) = 0 Then
                            oFilterText = "1 OR Y OR J"
                        Else
                            oFilterText = "N OR 0"
                        End If
                    End If
                    If (oFilterText.GetType() Is GetType(Date)) Then
                        Dim FilterDateTime As DateTime = CType(oFilterText, DateTime)
                        FilterValue = sOperator & " " & FilterDateTime.ToString("yyyyMMddHHmmss")
                    Else
                        FilterValue = oFilterText.ToString
                    End If
                    Return "<FILTERXML FIELDNAME='" & XMLEncode(sFilterCol) & "' FILTERVALUE='" & XMLEncode(FilterValue) & "' />"
                End If
                ' IS NULL and IS NOT NULL pass through upper-cased after the column name.
                If String.Compare(oFilterText, "IS NULL", True) = 0 Or String.Compare(oFilterText, "IS NOT NULL", True) = 0 Then
                    Return sTableSqlPrefix & sFilterCol & " " & oFilterText.ToUpper
                End If

                Select Case GetFieldType(sFilterCol)
                    Case FieldType.YESNO_FIELD
                        ' PROCESSED holds letters, so any of J, Y or 1 in either case anywhere in
                        ' the text matches 'Y' or 'J'; other yes/no columns compare with 1 or 0.
                        If sFilterCol.Equals("PROCESSED") Then
                            If oFilterText.IndexOfAny("JjYy1".ToCharArray) >= 0 Then
                                Return "(" & sTableSqlPrefix & sFilterCol & "='Y' OR " & sTableSqlPrefix & sFilterCol & "='J')"
                            Else
                                Return sTableSqlPrefix & sFilterCol & "= 'N'"
                            End If
                        Else

                            Return sTableSqlPrefix & sFilterCol & "= " & IIf(oFilterText.IndexOfAny("JjYy1".ToCharArray) >= 0, "1", "0")
                        End If

                    Case FieldType.DATE_FIELD
                        Dim dFilterDateBegin As Date
                        Dim dFilterDateEnd As Date
                        ' Text input goes through GetOperatorAndValue, which sets sOperator
                        ' (defaulting to '=') and hands the rest to StringToDate; a failed parse
                        ' returns INVALID.
                        If oFilterText.GetType().Name = "DateTime" Then
                            dFilterDate = (CType(oFilterText, DateTime))
                        Else
                            oFilterText = GetOperatorAndValue(oFilterText, sOperator)
                            dFilterDate = StringToDate(oFilterText, bHasTime)
                            If dFilterDate = Date.MinValue Then Return "INVALID"
                        End If

                        If Not IsDate(dFilterDate, dbType) Then Return "INVALID"

                        ' Each operator is turned into whole-day bounds, because Date2Sql drops
                        ' the time here: '=' covers day d up to but excluding d+1, '>' starts at
                        ' d+1, '<=' ends before d+1, and '<' and '>=' use d itself. Any other
                        ' operator, such as '<>', matches no case and ends with an empty string.
                        Select Case sOperator
                            Case "="
                                dFilterDateBegin = dFilterDate
                                dFilterDateEnd = dFilterDateBegin.AddDays(1)
                                Return sTableSqlPrefix & sFilterCol & " >= " & Date2Sql(dFilterDateBegin, dbType) & _
                                        " AND " & sTableSqlPrefix & sFilterCol & " < " & Date2Sql(dFilterDateEnd, dbType)
                            Case ">"
                                dFilterDateBegin = dFilterDate.AddDays(1)
                                Return sTableSqlPrefix & sFilterCol & " >= " & Date2Sql(dFilterDateBegin, dbType)
                            Case "<"
                                dFilterDateBegin = dFilterDate
                                Return sTableSqlPrefix & sFilterCol & " < " & Date2Sql(dFilterDateBegin, dbType)
                            Case ">="
                                dFilterDateBegin = dFilterDate
                                Return sTableSqlPrefix & sFilterCol & " >= " & Date2Sql(dFilterDateBegin, dbType)
                            Case "<="
                                dFilterDateEnd = dFilterDate.AddDays(1)
                                Return sTableSqlPrefix & sFilterCol & " < " & Date2Sql(dFilterDateEnd, dbType)
                        End Select
                    Case FieldType.NUMERIC_FIELD
                        ' An empty value gives no condition; the column is renamed to IT_SEQUENCE
                        ' here as in XML mode.
                        If oFilterText.Length > 0 Then
                            If Not IsNumericData(oFilterText) Then Return "INVALID"

                            If String.Compare(sFilterCol, "SEQUENCE", True) = 0 Then
                                sFilterCol = "IT_SEQUENCE"
                            End If
                            ' InStr gives the position of the first character within '><=', so
                            ' non-zero means the text already starts with an operator: '>=10'
                            ' gives 'COL >=10' while '10' gives 'COL= 10'.
                            If InStr("><=", oFilterText.Substring(0, 1)) Then
                                Return sTableSqlPrefix & sFilterCol & " " & oFilterText
                            Else
                                Return sTableSqlPrefix & sFilterCol & "= " & oFilterText
                            End If
                        Else
                            Return String.Empty
                        End If
                    Case FieldType.STRING_FIELD
                        ' Strict mode strips any leading operator and then the leading percent
                        ' signs; when what remains is shorter than the server's minimum strict
                        ' length, an exact equality on the whole original text is returned instead
                        ' of a prefix LIKE.
                        If bUseStrictFilterCondition And strFilterValue.Length > 0 Then
                            strFilterValue = GetOperatorAndValue(strFilterValue, sOperator)

                            If Not StripPercentChars(strFilterValue) Then
                                Return NeedsUpper(sTableSqlPrefix & sFilterCol, dbType) & " = '" & oFilterText.ToUpper.Replace("'", "''") & "'"
                            End If
                        End If

                        ' Text that starts with an operator is compared with that operator and no
                        ' wildcards, e.g. '=abc' gives COL= 'ABC', wrapped in UPPER() on Oracle.
                        If InStr("><=", oFilterText.Substring(0, 1)) Then
                            'Exact search must not add % ...%'
                            sOperAndValueLike = GetOperatorAndValue(oFilterText, sOperator)

                            Return NeedsUpper(sTableSqlPrefix & sFilterCol, dbType) & sOperator & " '" & sOperAndValueLike.ToUpper.Replace("'", "''") & "'"
                        ElseIf oFilterText.Length > 0 Then
                            ' Strict mode matches from the start of the column ('VALUE%');
                            ' otherwise the value may appear anywhere ('%VALUE%').
                            If bUseStrictFilterCondition Then
                                Return NeedsUpper(sTableSqlPrefix & sFilterCol, dbType) & " LIKE '" & strFilterValue.ToUpper.Replace("'", "''") & _
                                       "%'"
                            Else
                                Return NeedsUpper(sTableSqlPrefix & sFilterCol, dbType) & " LIKE '%" & oFilterText.ToUpper.Replace("'", "''") & _
                                       "%'"
                            End If
                        Else
                            Return String.Empty
                        End If
                End Select
            End If
        Catch ex As Exception
            LogError(ex, "GetFilterQuery")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Parses loose date text into a Date, returning Date.MinValue when it cannot. A trailing time
    ''' 'h:m' or 'h:m:s', optionally followed by AM or PM, is taken off first and sets bUsedTime.
    ''' The rest is split on '-', then '/', then '.', then space, and read as day, month, year.
    ''' Eight digits with no separator are read as ddmmyyyy, a month above 12 swaps day and month,
    ''' and a month in letters is matched by its first three letters against the language tables.
    ''' </summary>
    Public Function StringToDate(ByVal oValue As Object, ByRef bUsedTime As Boolean) As Date

        ' We will only take into consideration the words for the Latin alphabet to resolve the months composed of three letters (JAN ... DEC)
        ' Mapped the names of the months in several languages

        Dim sMonths_EN() As String = New String() {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}
        Dim sMonths_NL() As String = New String() {"JAN", "FEB", "MAA", "APR", "MEI", "JUN", "JUL", "AUG", "SEP", "OKT", "NOV", "DEC"}
        Dim sMonths_FR() As String = New String() {"JAN", "FEB", "MRT", "APR", "MEI", "JUN", "JUL", "AUG", "SEP", "OKT", "NOV", "DEC"}
        Dim sMonths_DE() As String = New String() {"JAN", "FEB", "MAR", "APR", "MAI", "JUN", "JUL", "AUG", "SEP", "OKT", "NOV", "DEZ"}
        ' Only the first three upper-cased letters are compared, so accented entries match only
        ' when typed with the same accents.
        Dim sMonths_IT() As String = New String() {"JAN", "FÉV", "MAR", "AVR", "MAI", "JUN", "JUL", "AOÛ", "SEP", "OCT", "NOV", "DÉC"}
        Dim sMonths_ES() As String = New String() {"JAN", "FEV", "MAR", "AVR", "MAI", "JUN", "JUL", "AOÛ", "SEP", "OCT", "NOV", "DEC"}

        Dim i, iTimePart, iMonth, iYear As Integer
        Dim iDay, iHour, iMin, iSec As Integer
        Dim iPos, iPrevPos As Integer
        Dim bPM As Boolean
        Dim dFilterDate As Date = Date.MinValue
        Dim sTemp, sDate, sMonthAbbr As String

        Dim sDateParts(3) As String
        bUsedTime = False

        Try
            sDate = oValue.ToString.Trim.ToString
            If sDate.Length > 0 Then
                'If there is a ":" valid delimiters are blank "10:25" "10:25 am"  "10:25 PM"

                If sDate.IndexOf(":") >= 0 Then
                    ' The last space separates the time; with AM or PM the time is the word before
                    ' it, and the date is everything before that word. A time with no space in
                    ' front of it is not taken off.
                    iPos = sDate.LastIndexOf(" ")
                    If iPos >= 0 Then
                        sTemp = sDate.Substring(iPos + 1)
                        If "|AM|PM|".IndexOf("|" & sTemp.Trim.ToUpper & "|") >= 0 Then
                            bPM = sTemp.Trim.ToUpper.Equals("PM")
                            iPrevPos = sDate.LastIndexOf(" ", iPos - 1)
                            sTemp = sDate.Substring(iPrevPos + 1, iPos - iPrevPos - 1)
                            sDate = sDate.Substring(0, iPrevPos)
                        Else
                            sDate = sDate.Substring(0, iPos)
                        End If
                        sDateParts = sTemp.Split(":".ToCharArray)
                        'add 12 hours if "pm"
                        sTemp = ""
                        For i = 0 To sDateParts.Length - 1
                            ' Each part is prefixed with '0' so an empty part reads as 0, and PM
                            ' adds 12 to the hour, so '2:05 PM' becomes '14:05'.
                            iTimePart = Convert.ToInt32("0" & sDateParts(i))
                            If bPM AndAlso i = 0 Then
                                iTimePart += 12
                            End If
                            sTemp = sTemp & iTimePart.ToString("00") & ":"
                        Next
                        ' Drops the trailing ':' left by the loop before the parts are read back
                        ' as numbers.
                        sTemp = sTemp.Substring(0, sTemp.Length - 1)
                        sDateParts = sTemp.Split(":".ToCharArray)
                        'Check if it's constructed correctly!
                        iHour = Convert.ToInt32(sDateParts(0))
                        iMin = Convert.ToInt32(sDateParts(1))
                        ' Seconds are optional and stay 0 when absent.
                        If sDateParts.Length > 2 Then iSec = Convert.ToInt32(sDateParts(2))
                        'This really is a time
                        bUsedTime = True
                    End If
                End If
                'Split on the supported delimiters
                sDateParts = sDate.Split("-".ToCharArray)
                ' The first separator that yields at least three parts wins, so the date part must
                ' use one separator kind throughout.
                If sDateParts.Length < 3 Then sDateParts = sDate.Split("/".ToCharArray)
                If sDateParts.Length < 3 Then sDateParts = sDate.Split(".".ToCharArray)
                If sDateParts.Length < 3 Then sDateParts = sDate.Split(" ".ToCharArray)

                ' More than three parts: skip the empty ones
                If sDateParts.Length > 3 Then
                    Dim alDateParts As New ArrayList
                    For i = 0 To sDateParts.Length - 1
                        If sDateParts(i).Length > 0 Then
                            alDateParts.Add(sDateParts(i))
                        End If
                    Next i

                    For i = 0 To 2
                        sDateParts(i) = alDateParts(i).ToString
                    Next i

                ElseIf sDateParts.Length = 1 And sDate.Length = 8 Then
                    ' In case of 20052004 (ddmmyyyy):
                    ReDim sDateParts(2)
                    sDateParts(0) = sDate.Substring(0, 2)
                    sDateParts(1) = sDate.Substring(2, 2)
                    sDateParts(2) = sDate.Substring(4, 4)

                End If

                Try
                    ' Errors from here on, including invalid ranges in the Date constructor, are
                    ' logged and give MinValue.
                    iDay = Convert.ToInt32("0" & sDateParts(0))
                    If Val("0" & sDateParts(1)) > 0 Then
                        iMonth = Val("0" & sDateParts(1))
                    Else
                        iMonth = 0
                    End If
                    ' Two-digit years pivot at 80: 79 becomes 2079 and 80 becomes 1980; years of
                    ' any other length are used as typed.
                    If sDateParts(2).Length = 2 Then
                        iYear = Val("0" & sDateParts(2))
                        If iYear < 80 Then
                            iYear = iYear + 2000
                        ElseIf iYear < 100 Then
                            iYear = iYear + 1900
                        End If
                    Else
                        iYear = Val("0" & sDateParts(2))
                    End If
                    ' A month above 12 means the input was month first: parts 12 and 25 become day
                    ' 25 and month 12, and the month text is taken from the first part.
                    If iMonth > 12 Then
                        iDay = Val("0" & sDateParts(1))
                        iMonth = Val("0" & sDateParts(0))
                        sDateParts(1) = sDateParts(0)
                    End If
                    ' Val gives 0 for a month in letters, so its first three letters are looked up
                    ' in each table in turn, the first hit giving its 1-based position; no hit
                    ' leaves 0, and a name under three letters makes Substring throw, both ending
                    ' in MinValue.
                    If iMonth = 0 Then
                        sMonthAbbr = sDateParts(1).ToUpper.Trim.Substring(0, 3)
                        iMonth = Array.IndexOf(sMonths_EN, sMonthAbbr) + 1
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_EN, sMonthAbbr) + 1
                        End If
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_NL, sMonthAbbr) + 1
                        End If
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_FR, sMonthAbbr) + 1
                        End If
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_DE, sMonthAbbr) + 1
                        End If
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_IT, sMonthAbbr) + 1
                        End If
                        If iMonth = 0 Then
                            iMonth = Array.IndexOf(sMonths_ES, sMonthAbbr) + 1
                        End If
                    End If

                    ' Hour, minute and second stay 0 when no time was found.
                    dFilterDate = New Date(iYear, iMonth, iDay, iHour, iMin, iSec)

                Catch ex As Exception
                    LogError(ex, "StringToDate(" & sDate & ")")
                    dFilterDate = Date.MinValue
                End Try
            End If
        Catch ex As Exception
            LogError(ex, "StringToDate")
        End Try
        Return dFilterDate
    End Function

    ''' <summary>
    ''' On Oracle the column is wrapped in UPPER() so it compares with the upper-cased filter value;
    ''' other databases get the column as it is.
    ''' </summary>
    Private Function NeedsUpper(ByVal sFieldName As String, ByVal dbType As DornenoDbType) As String
        If dbType = DornenoDbType.ORACLE_DB Then
            sFieldName = "UPPER(" & sFieldName & ")"
        End If
        Return sFieldName
    End Function

    ''' <summary>
    ''' Splits a condition into its leading run of '&gt;', '&lt;' and '=' characters, returned
    ''' through sOperator, and the remaining value; no leading operator means '='. Example:
    ''' '&gt;=10' gives '&gt;=' and '10', 'abc' gives '=' and 'abc'. Empty input gives an empty
    ''' operator and value; text made only of operator characters runs past its end, is logged, and
    ''' also returns an empty value and operator.
    ''' </summary>
    Private Function GetOperatorAndValue(ByVal oCondition As Object, ByRef sOperator As String) As String
        Dim i As Integer
        Dim sCriteria As String
        Dim sValue As String
        Try
            sCriteria = ConvertNull(oCondition)
            sOperator = String.Empty
            sValue = String.Empty

            If sCriteria.Length > 0 Then
                i = 0
                Do While "><=".IndexOf(sCriteria.Chars(i)) > -1
                    i += 1
                Loop
                If i = 0 Then
                    sOperator = "="
                    sValue = sCriteria
                Else
                    sOperator = sCriteria.Substring(0, i)
                    sValue = sCriteria.Remove(0, i)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "GetOperatorAndValue")
        End Try
        Return sValue
    End Function

    ''' <summary>
    ''' Builds the automatic-login value from the user name and a CRC32 of the server URL joined by
    ''' '|', encrypts it in two pieces (the first 16 characters and the rest) and stores the
    ''' concatenation on the current environment. When the joined text has 16 characters or fewer it
    ''' forms the whole first piece. An empty user name stores an empty string, which clears the
    ''' setting.
    ''' </summary>
    Public Sub SaveAutomaticSetting(ByVal sUser As String, ByVal sUrl As String)
        Dim sAutologon As String = String.Empty

        If sUser.Length > 0 Then
            sUser &= "|" & DornenoCrc32(sUrl).ToString
            If sUser.Length > 16 Then
                sAutologon = DornenoEncrypt(sUser.Substring(0, 16), "") & DornenoEncrypt(sUser.Substring(16), "")
            Else
                sAutologon = DornenoEncrypt(sUser, "") & DornenoEncrypt("", "")
            End If
        End If
        CurrentEnvironment.AutomaticLogin = sAutologon
    End Sub

    ''' <summary>
    ''' Converts the Dates from Clientdate to serverdate ( for filtering items by their date / time ) 
    ''' </summary>
    ''' <param name="dtOnClient"></param>
    ''' <returns>Datetime Variable in server's time zone</returns>
    ''' <remarks></remarks>
    Public Function ClientToServerDate(ByVal dtOnClient As DateTime) As DateTime
        Dim dtOnServer As DateTime = dtOnClient
        Try
            ' Short.MaxValue marks an unknown offset, in which case the date is returned
            ' unchanged; otherwise the offset in minutes is subtracted, so with offset 60 a client
            ' time of 10:00 becomes 09:00 on the server.
            If clsServerConn.ClientTimeOffSet <> Short.MaxValue Then
                dtOnServer = dtOnClient.AddMinutes(-clsServerConn.ClientTimeOffSet)
            End If
        Catch ex As Exception
            LogError(ex, "Global.ClientToServerDate")
        End Try
        Return dtOnServer
    End Function

    ''' <summary>
    ''' Converts the dates from Serverdate to clientdate ( for Filtering Items, by their SentDate, CreatedDate, ModifiedDate)
    ''' </summary>
    ''' <param name="dtOnServer">Datetime to be Converted into Client's time zone</param>
    ''' <returns>Datetime in clients Timeframe</returns>
    Public Function ServerToClientDate(ByVal dtOnServer As DateTime) As DateTime
        Dim dtOnClient As DateTime = dtOnServer
        Try
            ' Inverse of ClientToServerDate: with offset 60, a server time of 09:00 becomes 10:00
            ' on the client.
            If clsServerConn.ClientTimeOffSet <> Short.MaxValue Then
                dtOnClient = dtOnServer.AddMinutes(clsServerConn.ClientTimeOffSet)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return dtOnClient
    End Function

    ''' <summary>
    ''' Shifts every non-null, non-MinValue value in each Date-typed column from server to client
    ''' time, then accepts the changes so the shifted rows are not left marked as modified. A
    ''' Nothing table is ignored.
    ''' </summary>
    Public Sub ConvertServerDateInDataTable(ByVal dtItems As DataTable)
        Dim alDateColumns As ArrayList
        Try
            If Not dtItems Is Nothing Then
                alDateColumns = GetDateColumnsFromTable(dtItems.Columns)
                For Each drRow As DataRow In dtItems.Rows
                    ConvertDateInDataRow(drRow, alDateColumns)
                Next
                dtItems.AcceptChanges()
            End If
        Catch ex As Exception
            LogError(ex, "Global.ConvertServerDataToClient")
        End Try
    End Sub

    ''' <summary>
    ''' Converts the named columns of one row in place; an exception in any column is logged and
    ''' stops the rest of that row.
    ''' </summary>
    Public Sub ConvertDateInDataRow(ByVal drItem As DataRow, ByVal columns As ArrayList)
        Dim sColumn As String
        Try
            If Not columns Is Nothing Then
                For Each sColumn In columns
                    ' DBNull and Date.MinValue are left alone, so empty dates are not shifted by
                    ' the offset.
                    If drItem(sColumn).GetType IsNot GetType(System.DBNull) AndAlso drItem(sColumn) <> Date.MinValue Then
                        drItem(sColumn) = ServerToClientDate(CDate(drItem(sColumn)))
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "Global.ConvertServerDateToClient On DataRow")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the names, upper-cased, of all columns whose data type is Date.
    ''' </summary>
    Private Function GetDateColumnsFromTable(ByVal dccItems As DataColumnCollection) As ArrayList
        Dim alDateColumns As ArrayList = New ArrayList
        Dim dc As DataColumn
        Try
            For Each dc In dccItems
                If dc.DataType Is GetType(Date) Then
                    alDateColumns.Add(dc.ColumnName.ToUpper)
                End If
            Next
        Catch ex As Exception
            LogError(ex, "Global.GetDataColumnFromTable")
        End Try
        Return alDateColumns
    End Function

    ''' <summary>
    ''' Replaces each slash, backslash, colon, semicolon, CR and LF, every character of the fixed
    ''' list, the framework's invalid path characters and any caller-supplied characters with
    ''' sReplaceBy. Example with '_': 'a/b:c?.doc' gives 'a_b_c_.doc'. The result is not trimmed or
    ''' shortened.
    ''' </summary>
    Public Function StripIllegalDirChars(ByVal sFileNameWithoutPath As String, ByVal sReplaceBy As String, ByVal acExtraDisallowedChars As Char()) As String
        Dim sRes As String = sFileNameWithoutPath
        Dim acDisallowed As Char() = sFileNameWithoutPath.ToCharArray()
        Dim acExtraDisallowed As Char() = "/\:;*,?~^=+[]|".ToCharArray()
        Dim chDisallowed As Char
        Dim cTemp As Char
        Try
            sRes = sRes.Replace("/", sReplaceBy)
            sRes = sRes.Replace("\", sReplaceBy)
            sRes = sRes.Replace(":", sReplaceBy)
            sRes = sRes.Replace(";", sReplaceBy)
            sRes = sRes.Replace(ControlChars.Cr, sReplaceBy)
            sRes = sRes.Replace(ControlChars.Lf, sReplaceBy)
            For Each chDisallowed In acExtraDisallowed
                sRes = sRes.Replace(chDisallowed.ToString, sReplaceBy)
            Next
            For Each cTemp In Path.InvalidPathChars
                sRes = sRes.Replace(cTemp.ToString(), sReplaceBy)
            Next
            If Not acExtraDisallowedChars Is Nothing Then
                For Each cTemp In acExtraDisallowedChars
                    sRes = sRes.Replace(cTemp.ToString(), sReplaceBy)
                Next
            End If

        Catch ex As Exception
            LogError(ex, "StripIllegalDirChars")
        End Try
        Return sRes
    End Function

    ''' <summary>
    ''' Drops every '%' met before the kept text reaches MinStrictFilterLength and keeps the later
    ''' ones, writing the result back through sFilterText. Returns True when the kept text is at
    ''' least that long. Example with a minimum of 3: 'a%bc%d' becomes 'abc%d' and returns True,
    ''' '%ab' becomes 'ab' and returns False. Text without '%' is unchanged and only its length
    ''' decides.
    ''' </summary>
    Public Function StripPercentChars(ByRef sFilterText As String) As Boolean

        Dim sChar As String = String.Empty
        Dim sNewFilterText As String = String.Empty
        Dim iPercentCount As Integer = 0
        Dim bStickToStrictFilterCondition As Boolean = False
        Try
            'Filter is only filled and has 1 character
            If sFilterText.IndexOf("%") >= 0 Then
                For Each sChar In sFilterText
                    If sChar = "%" And iPercentCount < clsServerConn.MinStrictFilterLength And _
                        sNewFilterText.Length < clsServerConn.MinStrictFilterLength Then
                        iPercentCount += 1
                    ElseIf sChar = "%" And sNewFilterText.Length >= clsServerConn.MinStrictFilterLength Or _
                            sChar <> "%" Then
                        sNewFilterText += sChar
                        iPercentCount = 0
                    End If
                Next
                If sNewFilterText.Length < clsServerConn.MinStrictFilterLength Then
                    bStickToStrictFilterCondition = False
                Else
                    bStickToStrictFilterCondition = True
                End If
            Else
                sNewFilterText = sFilterText
                bStickToStrictFilterCondition = (sNewFilterText.Length >= clsServerConn.MinStrictFilterLength)
            End If
            sFilterText = sNewFilterText

        Catch ex As Exception
            LogError(ex, "StripPercentChars")
        End Try
        Return bStickToStrictFilterCondition
    End Function

    ''' <summary>
    ''' Thin horizontal rule: a gray 3D-bordered label 2 pixels high times DpiScale (3 at 1.5),
    ''' anchored so it stretches with its parent; the caller places it and sets its width.
    ''' </summary>
    Public Function NewSeparatorControl() As System.Windows.Forms.Label
        Return New Label() With { _
            .Height = 2 * DpiScale, _
            .BorderStyle = BorderStyle.Fixed3D, _
            .BackColor = Color.Gray, _
            .TabStop = False, _
            .Left = 0, _
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    End Function

    ''' <summary>
    ''' The width passed in is also given to the constructor; left and right anchoring then keeps it
    ''' in step with the parent.
    ''' </summary>
    Public Function NewGroupSeparatorControl(ByVal sBookName As String, ByVal iWidth As Integer) As GroupSeperator
        Dim NewControl As GroupSeperator = New GroupSeperator(sBookName, iWidth)
        NewControl.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        NewControl.Width = iWidth
        Return NewControl
    End Function

    ''' <summary>
    ''' Adds one top-level node per row of the root-type table, with the description as text, the
    ''' item key in Tag, and images from GetBookTypeImageIndex. With bShowFolderBooks, a FOLDER row
    ''' is added to the table itself when none exists, so the caller's table changes. Each node gets
    ''' an empty child so the tree shows an expand mark on it.
    ''' </summary>
    Public Function AddValidRootItemTypeNodes(ByRef tvBooks As System.Windows.Forms.TreeView, ByVal dtRootType As DataTable, Optional ByVal bShowFolderBooks As Boolean = False) As Boolean
        Dim ChildNode As TreeNode
        Dim sItemtype As String
        Dim drrowroottype As DataRow

        AddValidRootItemTypeNodes = False
        Try
            If dtRootType IsNot Nothing Then
                If bShowFolderBooks = True Then
                    ' The DataView only checks whether a FOLDER row already exists; its
                    ' description comes from the localized 'folderbook' string.
                    Dim dvRow As New DataView(dtRootType, "ITEM_KEY='FOLDER'", "", DataViewRowState.CurrentRows)
                    If dvRow.Count = 0 Then
                        drrowroottype = dtRootType.NewRow
                        sItemtype = "FOLDER"
                        drrowroottype.Item("ITEM_KEY") = sItemtype
                        drrowroottype.Item("DESCRIPTION") = mdlGlobal.LoadString(sItemtype.ToLower & "book")
                        dtRootType.Rows.Add(drrowroottype)
                    End If
                End If

                For Each drRootType As DataRow In dtRootType.Rows
                    sItemtype = ConvertNull(drRootType("ITEM_KEY"))
                    ChildNode = New TreeNode
                    ChildNode.Text = ConvertNull(drRootType("DESCRIPTION"))
                    ChildNode.ImageIndex = GetBookTypeImageIndex(tvBooks.ImageList, sItemtype, False)
                    ChildNode.SelectedImageIndex = GetBookTypeImageIndex(tvBooks.ImageList, sItemtype, True)
                    ChildNode.Tag = sItemtype

                    ChildNode.Nodes.Add(String.Empty)
                    tvBooks.Nodes.Add(ChildNode)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return AddValidRootItemTypeNodes
    End Function



    ''' <summary>
    ''' Fixed indexes for the four built-in types (FOLDER uses 5 unselected and 1 selected); any
    ''' other type takes the index recorded by LoadCustomItemTypeImages, or 0 when it has none or
    ''' the table was never built. Built-in names are compared upper-cased, custom ones with the
    ''' casing given, and custom types use one index for both states.
    ''' </summary>
    Public Function GetBookTypeImageIndex(ByRef imgList As System.Windows.Forms.ImageList, ByVal sItemType As String, ByVal bSelectedIndex As Boolean) As Integer
        Dim iTypeIndex As Integer = 0

        Try
            Select Case sItemType.ToUpper
                Case "PERSONAL" : iTypeIndex = IIf(bSelectedIndex, 2, 0)
                Case "DOCUMENT" : iTypeIndex = IIf(bSelectedIndex, 1, 0)
                Case "LBCATALOG" : iTypeIndex = IIf(bSelectedIndex, 4, 3)
                Case "FOLDER" : iTypeIndex = IIf(bSelectedIndex, 1, 5)
                Case Else
                    If htItemTypeImageIndex IsNot Nothing Then
                        For iIdx As Short = 0 To imgList.Images.Count
                            If htItemTypeImageIndex.ContainsKey(sItemType) Then
                                iTypeIndex = Convert.ToInt32(htItemTypeImageIndex(sItemType))
                                Exit For
                            End If
                        Next
                    End If
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return iTypeIndex
    End Function

    ''' <summary>
    ''' Maps a custom item type to the image-list index its picture gets; built on the first call to
    ''' LoadCustomItemTypeImages and read by GetBookTypeImageIndex.
    ''' </summary>
    Private htItemTypeImageIndex As Hashtable = Nothing

    ''' <summary>
    ''' For each root item type other than DOCUMENT and LBCATALOG, fetches its picture from the
    ''' server, writes it as b_&lt;type&gt;.gif in the work directory unless that file already
    ''' exists, and records its index counting from the list's current size. The recorded pictures
    ''' are then loaded from those files into the image list. The index table is only built on the
    ''' first call; later calls just add the cached files to the given list.
    ''' </summary>
    Public Sub LoadCustomItemTypeImages(ByRef imgList As System.Windows.Forms.ImageList, ByVal srvConn As clsServerConn)
        Dim sImageFile As String
        Dim sWorkDir As String
        Dim iCurrCount As Integer
        Try
            If srvConn IsNot Nothing AndAlso srvConn.RootItemTypes.Length > 0 Then
                sWorkDir = DornenoConfig(mdlGlobal.RegSettingKey.WorkDir)
                iCurrCount = imgList.Images.Count
                If htItemTypeImageIndex Is Nothing Then
                    htItemTypeImageIndex = New Hashtable
                    For Each sDocEnt As String In srvConn.RootItemTypes.Split("|")
                        ' The type is wrapped in pipes so only whole names are excluded, e.g.
                        ' 'DOC' is not excluded by DOCUMENT.
                        If sDocEnt.Length > 0 AndAlso "|DOCUMENT|LBCATALOG|".IndexOf("|" & sDocEnt & "|") = -1 Then
                            'get the image.
                            Dim ImageBytes() As Byte = srvConn.GetItemTypeImageAsBytes(sDocEnt)
                            If ImageBytes IsNot Nothing Then
                                sImageFile = IO.Path.Combine(sWorkDir, "b_" & sDocEnt & ".gif")
                                ' An existing file is kept rather than overwritten.
                                If Not File.Exists(sImageFile) Then
                                    Dim binFile As New BinaryWriter(New FileStream(sImageFile, FileMode.Create))
                                    binFile.Write(ImageBytes)
                                    binFile.Close()
                                End If
                                htItemTypeImageIndex.Add(sDocEnt, iCurrCount)
                                iCurrCount += 1
                            End If
                        End If
                    Next
                End If
                For Each sDocEnt As String In htItemTypeImageIndex.Keys
                    sImageFile = IO.Path.Combine(sWorkDir, "b_" & sDocEnt & ".gif")
                    If File.Exists(sImageFile) Then
                        imgList.Images.Add(System.Drawing.Image.FromFile(sImageFile))
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

    End Sub

#Region "UPPA ContentControls"

    ''' <summary>
    ''' Reads every tagged content-control entry, from the live document or the registry cache,
    ''' strips a matching merge-field macro prefix from each tag, and writes the value into the
    ''' profile rows for that field. Each entry is 'tag|type|text' and entries with fewer than three
    ''' parts are skipped. A failure on one entry is traced and the rest continue; the same DataSet
    ''' is returned.
    ''' </summary>
    Friend Function GetContentControlFieldValues(ByVal dsItemProf As DataSet, ByVal sMergeFieldMacros() As String, ByVal dbType As DornenoDbType) As DataSet
        Dim oVal As String
        Dim saVals() As String
        Dim sFieldValue As String
        Dim sFieldName As String
        Dim sFieldType As String

        For Each oVal In GetContentControlValues()
            Try
                saVals = oVal.Split("|")
                If saVals.Length >= 3 Then
                    sFieldName = saVals(0)
                    sFieldType = saVals(1)
                    sFieldValue = saVals(2)

                    Select Case sFieldType
                        Case "6" 'date timeframe.
                            ' Type '6' values become a timestamp when they parse as a date and are
                            ' cleared otherwise, so a bad date never reaches the profile.
                            If sFieldValue.Length > 1 AndAlso IsDate(sFieldValue, dbType) Then
                                sFieldValue = mdlGlobal.Date2Timestamp(Convert.ToDateTime(sFieldValue))
                            Else
                                sFieldValue = String.Empty
                            End If
                    End Select

                    GetProfileFieldsfromContentControls(RemoveMacroFromMergeField(sFieldName, sMergeFieldMacros), dsItemProf, sFieldValue)
                End If

            Catch ex As Exception
                Trace.Write(ex)
            End Try
        Next
        GetContentControlFieldValues = dsItemProf
    End Function

    ''' <summary>
    ''' Returns a new collection filled from the active document when an application is set,
    ''' otherwise from the registry cache.
    ''' </summary>
    Private Function GetContentControlValues() As Specialized.StringCollection
        Dim ContentControl As Object
        Dim sFieldName As String
        Dim SCCollection As Specialized.StringCollection

        GetContentControlValues = New Specialized.StringCollection

        Try
            If WordApp IsNot Nothing Then
                GetContentControlValuesFromDoc(WordApp.ActiveDocument, GetContentControlValues)
            Else
                GetContentControlValuesFromRegistry(GetContentControlValues)
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try

    End Function

    ''' <summary>
    ''' Collects from each section's headers and footers first and then from the document's own
    ''' controls, so when a tag occurs more than once the later entry overwrites the earlier one in
    ''' GetProfileFieldsfromContentControls.
    ''' </summary>
    Private Sub GetContentControlValuesFromDoc(ByVal doc As Object, ByRef sc As Specialized.StringCollection)
        Dim section As Object
        Dim subfield As Object
        Try
            For Each section In doc.Sections
                For Each subfield In section.Headers
                    GetContentControlValuesFromRange(subfield, sc)
                Next
                For Each subfield In section.Footers
                    GetContentControlValuesFromRange(subfield, sc)
                Next
            Next
            'add document's range to the scope
            GetContentControlValuesFromRange(doc, sc)
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the cached value on character code 1, the separator SaveContentControlDataInRegistry
    ''' joins with; an empty cache yields one empty entry, which GetContentControlFieldValues skips.
    ''' </summary>
    Private Sub GetContentControlValuesFromRegistry(ByRef sc As Specialized.StringCollection)
        Dim sv As String
        Try
            sc.Clear()
            For Each sv In LoadReg(CONTENTCONTROLVALUES, String.Empty).Split(Convert.ToChar(1))
                sc.Add(sv)
            Next
        Catch ex As Exception
            Trace.Write(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Untagged controls are skipped, and pipes are removed from the text so splitting on '|' still
    ''' yields tag, type and text in that order.
    ''' </summary>
    Private Sub GetContentControlValuesFromRange(ByVal Scope As Object, ByRef sc As Specialized.StringCollection)
        Dim ContentControl As Object
        Dim sFieldName As String
        Try
            For Each ContentControl In Scope.ContentControls
                sFieldName = ContentControl.Tag
                If sFieldName IsNot Nothing AndAlso sFieldName.Length > 0 Then
                    sc.Add(sFieldName & "|" & ContentControl.Type.ToString & "|" & ContentControl.Range.Text.Replace("|", String.Empty))
                End If
            Next
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the per-user DornenoDirect key first and falls back to the machine-wide key; returns
    ''' Nothing when neither exists or opening throws.
    ''' </summary>
    Private Function OpenDornenoDirectRegKey(ByVal bWrite As Boolean) As RegistryKey
        Try
            OpenDornenoDirectRegKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\DornenoDirect", bWrite)
            If OpenDornenoDirectRegKey Is Nothing Then
                OpenDornenoDirectRegKey = Registry.LocalMachine.OpenSubKey("Software\Dorneno\DornenoDirect", bWrite)
            End If
        Catch
            OpenDornenoDirectRegKey = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when no key can be opened, so a failed write goes unnoticed by the caller.
    ''' </summary>
    Public Sub SaveReg(ByVal sName As String, ByVal sValue As String)
        Dim regKeyHKCU As RegistryKey

        regKeyHKCU = OpenDornenoDirectRegKey(True)
        If regKeyHKCU IsNot Nothing Then
            regKeyHKCU.SetValue(sName, sValue)
            regKeyHKCU.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns sDefault when the key cannot be opened or the value is absent.
    ''' </summary>
    Public Function LoadReg(ByVal sName As String, ByVal sDefault As String) As String
        Dim regKeyHKCU As RegistryKey

        regKeyHKCU = OpenDornenoDirectRegKey(True)
        If regKeyHKCU Is Nothing Then
            LoadReg = sDefault
        Else
            LoadReg = regKeyHKCU.GetValue(sName, sDefault)
            regKeyHKCU.Close()
        End If
    End Function


    ''' <summary>
    ''' Snapshots a Word document's content-control state into the registry so later calls that only
    ''' hold a window handle can use it. All four cached values are cleared first, so a document
    ''' that does not qualify leaves no stale data behind. For a qualifying document it stores the
    ''' flag '1', the template book key, the entries joined by character code 1 and, unless the
    ''' DDMerge property is '1', the blob item key through SetBlobItemKey.
    ''' </summary>
    Public Sub SaveContentControlDataInRegistry(ByVal doc As Object, Optional ByVal bSaveAsUI As Boolean = False)
        Try
            ' Setting WordApp first makes CanUseContentControlTemplate and
            ' BookKeyFromContentTemplate read this document's application.
            WordApp = doc.Application
            SaveReg(CANUSECONTENTCONTROLS, "0")
            SaveReg(CONTENTTEMPLATEBOOKKEY, String.Empty)
            SaveReg(CONTENTCONTROLVALUES, String.Empty)
            SaveReg(CONTENTBLOBITEMKEY, String.Empty)

            If CanUseContentControlTemplate(0) Then
                SaveReg(CANUSECONTENTCONTROLS, "1")
                SaveReg(CONTENTTEMPLATEBOOKKEY, BookKeyFromContentTemplate)
                Dim sc As New Specialized.StringCollection
                GetContentControlValuesFromDoc(doc, sc)
                ' The array has Count + 1 slots, so the join ends with one extra separator whose
                ' empty entry the reader skips.
                Dim saVals(sc.Count) As String
                sc.CopyTo(saVals, 0)
                SaveReg(CONTENTCONTROLVALUES, String.Join(Convert.ToChar(1), saVals))
                'is the ddmerge property value not = 1 the get from register
                Dim oDDMerge As Object = GetDocProperty("DDMerge", doc)

                If oDDMerge Is Nothing OrElse oDDMerge <> "1" Then
                    SetBlobItemKey(doc, True, bSaveAsUI)
                End If
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides the blob item key for a document and stores it in its BLOB_ITEM_KEY custom property
    ''' and in the registry. A local document keeps an existing property or, with bNewKey, gets a
    ''' new UID; an ODMA document uses the key taken from its name. bSaveAsUI clears the key, so the
    ''' property is removed. The registry gets the key only with bNewKey and is cleared otherwise.
    ''' </summary>
    Public Function SetBlobItemKey(ByVal doc As Object, ByVal bNewKey As Boolean, Optional ByVal bSaveAsUI As Boolean = False) As String
        Dim sBlobItemKey As String = String.Empty
        ' A FullName containing the ODMA marker identifies a document opened through ODMA rather
        ' than from a local file.
        If doc.FullName.IndexOf("::ODMA\DECOSDOC") < 0 Then
            'local document
            Dim docPropvalue As Object = GetDocProperty("BLOB_ITEM_KEY", doc)
            If docPropvalue Is Nothing Then
                If bNewKey Then
                    sBlobItemKey = DornenoGetUID()
                End If
            Else
                sBlobItemKey = docPropvalue
            End If
        Else
            'Odma document
            sBlobItemKey = Odma2Dorneno(doc.FullName)
            ' Template keys, and keys whose length is not DORNENO_STR_LEN (32), are dropped,
            ' so the property is removed below.
            If sBlobItemKey.StartsWith("TEMPLATE_") OrElse sBlobItemKey.Length <> DORNENO_STR_LEN Then
                sBlobItemKey = String.Empty
            End If
        End If

        'If saveAsUI, then force newkey and delete custom property BLOB_ITEM_KEY
        If bSaveAsUI Then
            sBlobItemKey = String.Empty 'force newkey
        End If

        If sBlobItemKey.Length > 0 Then
            AddDocProperty("BLOB_ITEM_KEY", sBlobItemKey, doc)
        Else
            RemoveDocProperty("BLOB_ITEM_KEY", doc)
        End If
        If bNewKey Then
            SaveReg(CONTENTBLOBITEMKEY, sBlobItemKey)
        Else
            SaveReg(CONTENTBLOBITEMKEY, String.Empty)
        End If
    End Function

    ''' <summary>
    ''' Takes the key cached by SetBlobItemKey for a Word window once: it reads it and clears the
    ''' registry value, so a second call gets a fresh UID. A fresh UID is also returned when nothing
    ''' is cached or the handle is not Word's.
    ''' </summary>
    Public Function GetNewBlobItemKey(ByVal iClientHwnd As Integer) As Object
        Dim sBlobItemKey As String = String.Empty

        Try
            If IsWordHwnd(iClientHwnd) Then
                sBlobItemKey = LoadReg(CONTENTBLOBITEMKEY, String.Empty)
                SaveReg(CONTENTBLOBITEMKEY, String.Empty)
            End If
            If sBlobItemKey.Length = 0 Then
                sBlobItemKey = DornenoGetUID()
            End If
        Catch ex As Exception
            Trace.Write(ex)
        End Try
        Return sBlobItemKey
    End Function

    ''' <summary>
    ''' Strips the first non-empty prefix in the list that the field name starts with, e.g. prefixes
    ''' 'DD_' and 'X' turn 'DD_NAME' into 'NAME'; a name with no matching prefix comes back
    ''' unchanged, and a Nothing list is traced and gives an empty name.
    ''' </summary>
    Private Function RemoveMacroFromMergeField(ByVal sFieldName As String, ByVal sMergeFieldMacro() As String) As String
        Dim sRes As String = String.Empty
        Dim sMacro As String = String.Empty
        Dim bHasMacro As Boolean = False

        Try
            For Each sMacro In sMergeFieldMacro
                If sMacro.Length > 0 And sFieldName.StartsWith(sMacro) Then
                    sRes = sFieldName.Substring(sMacro.Length)
                    bHasMacro = True
                    Return sRes
                End If
            Next

            If Not bHasMacro Then
                Return sFieldName
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return sRes
    End Function

    Private Sub GetProfileFieldsfromContentControls(ByVal sFieldName As String, ByVal dsItemProfile As DataSet, ByVal sFieldValue As String)
        Try
            Dim drProfItem As DataRow
            For Each drProfItem In dsItemProfile.Tables(0).Rows
                ' FIELD is compared without case, and every matching row is updated.
                If String.Compare(drProfItem("FIELD"), sFieldName, True) = 0 Then
                    If Not sFieldValue Is Nothing Then
                        drProfItem("DEFAULTVALUE") = sFieldValue
                    End If
                    ' The row is made read-only and marked as not a macro even when no value was
                    ' given, so the form shows it as fixed.
                    drProfItem("READONLY") = "1"
                    drProfItem("DEFAULT_IS_MACRO") = "0"
                End If
            Next drProfItem
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a custom document property holding text. When a String property with the same value
    ''' already exists, nothing is touched and the document stays unchanged. Otherwise any existing
    ''' property is deleted and added again with the new value, and the document is marked unsaved.
    ''' </summary>
    Friend Sub AddDocProperty(ByVal sPropertyName As String, ByVal sValue As String, ByVal oWordDoc As Object)
        Try
            Dim odocProps As Object = oWordDoc.CustomDocumentProperties

            Try
                'Kijken of er al niet een propertyexists : zo ja bepalen of het object ook deze waarde bezithet:
                'zoniet dan verwijderen zodat de property opnieuw kan worden aangemaakt
                Dim oProp As Object = odocProps(sPropertyName).Value
                If TypeOf oProp Is String AndAlso oProp.ToString = (sValue) Then
                    'Zelfde property gevonden : dus niets verwijderen
                    Exit Sub
                End If
                odocProps(sPropertyName).Delete()
            Catch
            End Try
            odocProps.Add(sPropertyName, False, 4, sValue)
            odocProps(sPropertyName).Value = sValue
            'saved = false will prompt the save document question
            oWordDoc.Saved = False
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A property that does not exist is ignored.
    ''' </summary>
    Friend Sub RemoveDocProperty(ByVal sPropertyName As String, ByVal oWordDoc As Object)
        Try
            Dim odocProps As Object = oWordDoc.CustomDocumentProperties

            Try
                odocProps(sPropertyName).Delete()
            Catch
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns Nothing when the property is missing, after tracing the exception.
    ''' </summary>
    Friend Function GetDocProperty(ByVal sName As String, ByVal oDoc As Object) As Object
        Try
            Return oDoc.CustomDocumentProperties(sName).Value
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return Nothing
    End Function

#End Region
#Region "InputMasks"

    ''' <summary>
    ''' Lays a raw value over an input mask, one mask position at a time. A backslash makes the next
    ''' mask character a literal copied into the result, '~' is skipped, and every other mask
    ''' character is replaced by the next value character. iDeleted counts mask positions that use
    ''' no value character, so i - iDeleted indexes the value. Example: mask '99\-99' with value
    ''' '1234' gives '12-34'. An empty mask or value gives an empty string; a value too short
    ''' throws, is logged, and the value is returned unmasked.
    ''' </summary>
    Public Function AddInputMaskToValue(ByVal sInputMask As String, ByVal sValue As String) As String
        Dim sRes As String = String.Empty
        Dim cMaskChar, cValueChar As Char
        Dim iDeleted As Integer = 0
        Dim bAddLiteralChar As Boolean = False

        Try
            If sInputMask.Length > 0 AndAlso sValue.Length > 0 Then
                For i As Integer = 0 To sInputMask.Length - 1
                    cMaskChar = sInputMask.Chars(i)

                    If bAddLiteralChar Then
                        iDeleted += 1
                        bAddLiteralChar = False
                        'Literal
                        sRes &= cMaskChar
                    Else
                        Select Case cMaskChar
                            Case "\"c 'Escape char
                                iDeleted += 1
                                bAddLiteralChar = True
                                Continue For
                            Case "~"c 'Optional char
                                iDeleted += 1
                                Continue For 'by passes Trailing Optional chars.
                            Case Else
                                cValueChar = sValue.Chars(i - iDeleted)
                                sRes &= cValueChar
                        End Select
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "mdlGlobal.AddInputMaskToValue")
            Return sValue
        End Try
        Return sRes
    End Function

    ''' <summary>
    ''' Reverse of AddInputMaskToValue: walks the mask and the masked value together and keeps only
    ''' the characters under ordinary mask positions, dropping escaped literals. Example: mask
    ''' '99\-99' with '12-34' gives '1234'. With bStripPromptMaskCharacter, '_' prompts are dropped,
    ''' and a '~' also skips the following mask position. An empty mask or value, or a value too
    ''' short for the mask, returns the value unchanged.
    ''' </summary>
    Public Function StripInputMaskFromValue(ByVal sInputMask As String, ByVal sValue As String, ByVal bStripPromptMaskCharacter As Boolean) As String
        Dim sRes As String = sValue
        Dim cMaskChar, cValueChar As Char
        Dim iDeleted As Integer = 0
        Dim bAddLiteralChar As Boolean = False

        Try
            If sInputMask.Length > 0 AndAlso sValue.Length > 0 Then
                sRes = String.Empty
                For i As Integer = 0 To sInputMask.Length - 1
                    cMaskChar = sInputMask.Chars(i)
                    ' The value character is read before the escape check; since a backslash
                    ' raises iDeleted, the literal that follows maps to the same value index and
                    ' is skipped.
                    cValueChar = sValue.Chars(i - iDeleted)

                    If bAddLiteralChar Then
                        bAddLiteralChar = False
                    Else
                        Select Case cMaskChar
                            Case "\"c
                                iDeleted += 1
                                bAddLiteralChar = True
                                Continue For
                            Case "~"c 'Optional char
                                iDeleted += 1
                                bAddLiteralChar = bStripPromptMaskCharacter
                                Continue For 'by passes Trailing Optional chars.
                            Case Else
                                If bStripPromptMaskCharacter And CStr(cValueChar) = MASKCHAR Then
                                    Continue For
                                End If
                                sRes &= cValueChar
                        End Select
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "mdlGlobal.StripInputMaskFromValue")
            Return sValue
        End Try

        Return sRes
    End Function

#End Region

#Region "DeleteFile, Environment"
    ''' <summary>
    ''' The process-name check runs once and is cached in m_iActiveInOutlook: -1 not yet checked, 0
    ''' no, 1 yes.
    ''' </summary>
    Public ReadOnly Property ActiveInOutLook() As Boolean
        Get
            If m_iActiveInOutlook = -1 Then
                m_iActiveInOutlook = IIf(UCase$(Process.GetCurrentProcess.ProcessName) = "OUTLOOK", 1, 0)
            End If
            ActiveInOutLook = (m_iActiveInOutlook = 1)
        End Get
    End Property

    Private m_iActiveInOutlook As Integer = -1

    Private m_iActiveInGroupWise As Integer = -1
    ''' <summary>
    ''' Same caching pattern as ActiveInOutLook, for a process named GRPWISE.
    ''' </summary>
    Public ReadOnly Property ActiveInGroupWise() As Boolean
        Get
            If m_iActiveInGroupWise = -1 Then
                m_iActiveInGroupWise = IIf(UCase$(Process.GetCurrentProcess.ProcessName) = "GRPWISE", 1, 0)
            End If
            ActiveInGroupWise = (m_iActiveInGroupWise = 1)
        End Get
    End Property

    ''' <summary>
    ''' Attributes such as read-only are cleared first so File.Delete does not refuse the file.
    ''' Returns True only after a delete, and False when the file is absent or deletion fails, which
    ''' is logged.
    ''' </summary>
    Public Function DeleteFile(ByVal sFile As String) As Boolean
        Try
            If File.Exists(sFile) Then
                File.SetAttributes(sFile, FileAttributes.Normal)
                File.Delete(sFile)
                Return True
            End If
        Catch ex As Exception
            LogError(ex, "mdlGlobal.DeleteFile")
        End Try
    End Function

    Private Sub InitCompression()

        Dorneno.DornenoSec.DisableCompression = clsServerConn.DisableCompression

    End Sub

    ''' <summary>
    ''' Puts back the save format that CorrectDefaultExtension recorded; like that method, it only
    ''' acts for application version 12 and up.
    ''' </summary>
    Public Sub RestoreDefaultExtension(ByRef oWordApp As Object, ByVal sDefaultFormat As String)
        'used the changing format from dorneno?  accept to old format anyway
        Try
            If Val(oWordApp.Version) >= 12 Then
                oWordApp.DefaultSaveFormat = sDefaultFormat
            End If
        Catch ex As Exception
            LogError(ex, "DornenoDirectDot.RestoreDefaultExtension")
        End Try
    End Sub

    ''' <summary>
    ''' When the active document's extension differs, ignoring case, from the extension of the
    ''' application's default save format, the document extension is stored on the current
    ''' environment. The default save format is then switched to match and True is returned.
    ''' sOriginalSaveFormat receives the previous format on every call for version 12 and up, even
    ''' when nothing is switched, so RestoreDefaultExtension can put it back.
    ''' </summary>
    Public Function CorrectDefaultExtension(ByRef oWordApp As Object, ByRef sOriginalSaveFormat As String) As Boolean
        Dim sExt As String
        Dim sDefExt As String

        Try
            If Val(oWordApp.Version) >= 12 Then
                sOriginalSaveFormat = oWordApp.DefaultSaveFormat
                sExt = IO.Path.GetExtension(oWordApp.ActiveDocument.Name)
                If sExt.Length > 0 Then
                    sDefExt = GetDefaultSaveFormat(oWordApp)

                    If sDefExt.Length > 0 And String.Compare(sDefExt, sExt, True) <> 0 Then
                        CurrentEnvironment.OverruleExtension = sExt
                        SetDefaultSaveFormat(oWordApp, sExt)
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "DornenoDirectDot.CorrectDefaultExtension")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps an extension to a DefaultSaveFormat value after removing a leading dot. 'docx' becomes
    ''' the empty string, and an extension equal to the first entry of a file converter's Extensions
    ''' list selects that converter's ClassName. Anything else is assigned as it is.
    ''' </summary>
    Private Sub SetDefaultSaveFormat(ByRef oWordApp As Object, ByVal sExtension As String)
        Dim i As Integer
        Dim sExts As String
        Try
            If sExtension.Length > 0 AndAlso sExtension.StartsWith(".") Then
                sExtension = sExtension.Substring(1)
            End If

            If String.Compare(sExtension, "DOCX", True) = 0 Then
                sExtension = ""
            Else
                For i = 1 To oWordApp.FileConverters.Count
                    sExts = oWordApp.FileConverters(i).Extensions()
                    If sExts.IndexOf(" ") > 0 Then
                        sExts = sExts.Split(" "c)(0)
                        If String.Compare(sExts, sExtension, True) = 0 Then
                            oWordApp.DefaultSaveFormat = oWordApp.FileConverters(i).ClassName()
                            Return
                        End If
                    End If
                Next
            End If
            oWordApp.DefaultSaveFormat = sExtension

        Catch ex As Exception
            LogError(ex, "DornenoDirectDot.SetDefaultSaveFormat")
        End Try
    End Sub

    ''' <summary>
    ''' Reverse mapping: the current DefaultSaveFormat, with empty read as DOCX, is looked up by
    ''' converter ClassName and the first listed extension taken. With no match, the format text
    ''' itself serves as the extension. A dot is prefixed, so an empty setting gives '.DOCX' when no
    ''' converter has that class name.
    ''' </summary>
    Private Function GetDefaultSaveFormat(ByRef oWordApp As Object) As String
        Dim sCurrentExt As String
        Dim i As Integer

        Try
            sCurrentExt = ""
            Dim sCurrentFormat As String = oWordApp.DefaultSaveFormat

            If sCurrentFormat.Length = 0 Then sCurrentFormat = "DOCX"

            For i = 1 To oWordApp.FileConverters.Count
                If String.Compare(oWordApp.FileConverters(i).ClassName, sCurrentFormat, True) = 0 Then
                    sCurrentExt = oWordApp.FileConverters(i).Extensions()
                    If sCurrentExt.IndexOf(" ") > 0 Then sCurrentExt = sCurrentExt.Split(" "c)(0)
                    Exit For
                End If
            Next i

            If sCurrentExt.Length = 0 And sCurrentFormat.Length > 0 Then sCurrentExt = sCurrentFormat
            'this aslo given 'old' extension
            If Not sCurrentExt.StartsWith(".") And sCurrentExt.Length > 0 Then sCurrentExt = "." & sCurrentExt

            Return sCurrentExt

        Catch ex As Exception
            LogError(ex, "DornenoDirectDot.GetDefaultSaveFormat")
        End Try

        Return ""
    End Function

    Public Function IsNullOrEmpty(ByVal sString As String) As Boolean
        Return (sString Is Nothing OrElse sString.Length = 0)
    End Function
    ''' <summary>
    ''' Builds a BookInfo from a book's row and caches it under the item key only if that key is not
    ''' cached yet. The cached entry is what comes back, so a later call with different data still
    ''' returns the first result. Without a table the new BookInfo is returned directly; an empty
    ''' key or missing row gives a default BookInfo.
    ''' </summary>
    Public Function StoreBookInfo(ByVal sItemKey As String, ByVal drData As DataRow, ByRef htBookItemTypes As Hashtable) As BookInfo
        Dim oBookInfo As New BookInfo
        Dim sItemType As String = String.Empty
        Try
            If sItemKey.Length > 0 AndAlso drData IsNot Nothing Then
                sItemType = ConvertNull(drData("ITEMTYPE_KEY2")).TrimEnd()
                oBookInfo.ItemType = sItemType
                If Not IsDBNull(drData("NUM1")) Then
                    ' Example: NUM1 = 4128 (4096 + 32) makes the book hierarchical with a
                    ' mandatory sub book, while 4096 alone sets neither, because the sub-book flag
                    ' requires the hierarchy bit.
                    oBookInfo.HierachicalBook = IIf((Convert.ToInt32(drData("NUM1")) And DORNENO_STR_LEN) = DORNENO_STR_LEN, True, False)
                    oBookInfo.MandatorySubBook = oBookInfo.HierachicalBook AndAlso IIf((Convert.ToInt32(drData("NUM1")) And 4096) = 4096, True, False)
                End If
                oBookInfo.MetaDataBookKey = ConvertNull(drData("METADATABOOKKEY"))
                ' The exclusive-document settings are only read for FOLDER rows, and only from
                ' columns the row's table actually has.
                If String.Compare(sItemType, "FOLDER", True) = 0 Then
                    If drData.Table.Columns.Contains("EXCLUSIVEDOCUMENTBOOK") Then
                        oBookInfo.HasExclusiveDocumentBook = ConvertNullToBool(drData("EXCLUSIVEDOCUMENTBOOK"))
                    End If
                    If drData.Table.Columns.Contains("EXCLUSIVEDOCUMENTBOOKKEY") Then
                        oBookInfo.ExclusiveDocumentBookKey = ConvertNull(drData("EXCLUSIVEDOCUMENTBOOKKEY"))

                    End If
                    If drData.Table.Columns.Contains("HIERARCHICALEXCLUSIVEDOCUMENTBOOK") Then
                        oBookInfo.HierarchicalExclusiveDocumentBook = ConvertNullToBool(drData("HIERARCHICALEXCLUSIVEDOCUMENTBOOK"))
                    End If
                End If

                If htBookItemTypes IsNot Nothing AndAlso Not htBookItemTypes.ContainsKey(sItemKey) Then
                    htBookItemTypes(sItemKey) = oBookInfo
                End If
                If htBookItemTypes Is Nothing Then Return oBookInfo
                Return CType(htBookItemTypes(sItemKey), BookInfo)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the cached BookInfo for the key or, when absent, one whose string fields are empty
    ''' strings rather than Nothing and whose flags are all False.
    ''' </summary>
    Public Function RetrieveBookInfo(ByVal sItemKey As String, ByVal htBookItemTypes As Hashtable) As BookInfo
        Dim oBookInfo As New BookInfo
        oBookInfo.ExclusiveDocumentBookKey = String.Empty
        oBookInfo.MetaDataBookKey = String.Empty
        oBookInfo.ItemType = String.Empty
        Try
            If htBookItemTypes IsNot Nothing AndAlso htBookItemTypes.ContainsKey(sItemKey) Then
                'Key = bookitemkey  
                'Value = BookInfo
                Return CType(htBookItemTypes(sItemKey), BookInfo)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return oBookInfo
    End Function

    ''' <summary>
    ''' Non-string values first go through Convert.ToBoolean, so a Boolean True or a non-zero number
    ''' counts. If that fails or gives False, the text form, trimmed and upper-cased, is compared
    ''' against yes-words in several languages, e.g. ' ja ' and 'y' give True. Nothing gives False.
    ''' </summary>
    Public Function ConvertNullToBool(ByVal o As Object) As Boolean
        Dim bRes As Boolean = False
        Try
            If o IsNot Nothing Then
                If Not o.GetType().Equals(GetType(System.String)) Then
                    Try
                        bRes = Convert.ToBoolean(o)
                    Catch
                    End Try
                End If

                If Not bRes Then
                    Select Case ConvertNull(o).Trim.ToUpper
                        Case "1", "TRUE", "WAHR", "WAAR", "VRAI", "YES", "JA", "ON", "J", "Y"
                            bRes = True
                    End Select
                End If
            Else
                Return False
            End If
        Catch
        End Try
        Return bRes
    End Function
    ''' <summary>
    ''' True for any non-empty type name that is not in the built-in list, compared upper-cased as a
    ''' whole pipe-delimited entry, e.g. 'contact' is built in but 'CONT' is custom; an empty name
    ''' returns False.
    ''' </summary>
    Public Function IsCustomItemType(ByVal sItemType As String) As Boolean
        Dim bCustomItemType As Boolean = False
        Try
            If sItemType.Length > 0 Then
                sItemType = sItemType.ToUpper
                bCustomItemType = Not ("|DOCUMENT|FOLDER|CONTACT|ADDRESS|ACTIVITY|WORKFLOWINSTANCE|WORKFLOWLINKINSTANCE|BLOB|CONTAINER|" & _
                                       "TABLECON|LETTERTEMPLATE|REPORT|ITEMREL_EXTENSION|EXCELREPORT|ACTION|ADDRESSTYPE|STDTABS|FAVORITES|USRINFO|" & _
                                       "ACTION|CATCHWORD|EMAIL|".IndexOf("|" & sItemType & "|") >= 0)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return bCustomItemType
    End Function

#End Region


End Module
