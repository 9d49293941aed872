''' <summary>
''' Builds one FilterFieldControl per field in a record book's item profile and combines the user's
''' entries into a single filter.
''' </summary>
Public Class FilterControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Call ScaleUserControl(Me)

    End Sub

    ' Memeber variables
    ' - m_sBookKey : specifies the default stored item need to display while calling this control 
    'and this is property in public scope(i.e can be set outside this class). This specific attribute 
    ' meant for forward refrencing.
    ' - m_bIncludeFolderTabInItemProfile : This property defines whether master book consists of tab able fields
    ' or not
    Dim m_dsItemProf As DataSet
    Dim m_bUseStrictFilterCondition As Boolean = False
    Dim m_bIncludeFolderTabInItemProfile As Boolean = True
    Dim m_sBookKey As String = String.Empty

    Public Property BookKey As String
        Get
            BookKey = m_sBookKey
        End Get
        Set(value As String)
            ' Each assignment discards the current field controls and loads the profile from the
            ' server again. IncludeFolderTabInItemProfile and UseStrictFilterCondition are read
            ' during that load, so set them before BookKey.
            m_sBookKey = Value
            For iCtl As Integer = pnlControls.Controls.Count - 1 To 0 Step -1
                pnlControls.Controls(iCtl).Dispose()
            Next
            LoadItemProfile(m_sBookKey)
        End Set
    End Property

    Public Property IncludeFolderTabInItemProfile As Boolean
        Get
            IncludeFolderTabInItemProfile = m_bIncludeFolderTabInItemProfile
        End Get
        Set(value As Boolean)
            m_bIncludeFolderTabInItemProfile = Value
        End Set
    End Property

    Public Property UseStrictFilterCondition As Boolean
        Get
            UseStrictFilterCondition = m_bUseStrictFilterCondition
        End Get
        Set(value As Boolean)
            m_bUseStrictFilterCondition = Value
        End Set
    End Property

    ' This method load the default item profile from forms package

    Private Sub LoadItemProfile(ByVal sBookKey As String)
        Dim oServerConn As clsServerConn
        Dim oFilterFieldCtrl As FilterFieldControl
        Dim drItemProfile As DataRow
        Dim iTotalCtlHeight As Integer
        Dim iDatabaseType As Integer
        Dim bProcessFlowControlField As Boolean = True
        Dim sFieldName As String
        Try
            ' The exception handler below logs the error. A missing parent form or a server error leaves
            ' the panel holding only the fields added before the failure.
            oServerConn = CObj(ParentForm).Environment.ServerObject
            iDatabaseType = oServerConn.DatabaseType

            m_dsItemProf = oServerConn.GetItemProfile(sBookKey, True, False)

            If m_dsItemProf.Tables.Count > 0 Then
                iTotalCtlHeight = 0
                ' Checked once because some profiles have no INPUTMASK column, and reading a
                ' missing column would throw.
                Dim bFieldHasMask As Boolean = m_dsItemProf.Tables(0).Columns.Contains("INPUTMASK")
                For Each drItemProfile In m_dsItemProf.Tables(0).Select
                    'Note the Field column in the dataset is padded with blanks
                    'Trimming end blanks needed. We also TrimStart them although shouldn't be necessary... This is forms code.
                    bProcessFlowControlField = True
                    sFieldName = ConvertNull(drItemProfile("FIELD").ToString()).TrimEnd.ToUpper()

                    'Need to make sure the control fields are in the Item Profile.
                    'Issue #176: support for master profile fields should not include folderTabs.
                    If (UseStrictFilterCondition AndAlso oServerConn.IndexFieldList.IndexOf(sFieldName) = -1) OrElse
                        (String.Compare(sFieldName, "FOLDERTABS", True) = 0 AndAlso Not m_bIncludeFolderTabInItemProfile) Then
                        ' In strict mode only fields in the server's index field list are shown.
                        ' FOLDERTABS is dropped unless folder tabs are included.
                        bProcessFlowControlField = False
                    End If

                    If bProcessFlowControlField Then
                        oFilterFieldCtrl = New FilterFieldControl
                        oFilterFieldCtrl.FieldName = sFieldName
                        oFilterFieldCtrl.Description = ConvertNull(drItemProfile("DECOSSTRING").ToString()).TrimEnd
                        pnlControls.Controls.Add(oFilterFieldCtrl)
                        ' Convert.ToInt32 throws on a null DISPLAY_WIDTH_LIST, which ends the
                        ' whole load and drops every remaining field.
                        oFilterFieldCtrl.DisplayWidth = Convert.ToInt32(drItemProfile("DISPLAY_WIDTH_LIST"))
                        oFilterFieldCtrl.DataBaseType = iDatabaseType

                        ''If and only if the field has mask defintion then set data to filter control
                        If bFieldHasMask Then
                            ''Normally mask value always with single instance of wild card character('*')
                            If ConvertNull(drItemProfile("INPUTMASK")).Trim().Length > 0 AndAlso
                                (oFilterFieldCtrl.Type = FieldType.DateOnly Or oFilterFieldCtrl.Type = FieldType.DateTime) Then
                                oFilterFieldCtrl.SetMaskField(ConvertNull(drItemProfile("INPUTMASK")).Trim())
                                oFilterFieldCtrl.txtFilter.Text = oFilterFieldCtrl.DisplayValueMask
                            End If
                        End If
                        ' Fields are stacked by accumulating their heights. Heights of 25, 25 and
                        ' 40 place the fourth field at 90.
                        oFilterFieldCtrl.Top = iTotalCtlHeight
                        iTotalCtlHeight += oFilterFieldCtrl.Height
                    End If
                Next
            End If
        Catch ex As Exception
            Call LogError(ex, "FilterControl.LoadItemProfile")
        End Try
    End Sub


    ''' <summary>
    ''' Returns the parts for the checked fields. SQL parts are joined with " AND ", and XML parts
    ''' are concatenated with no separator. The first invalid part stops the scan and returns
    ''' "INVALID value|label", and in strict mode a "StrictFilter" part returns that part plus
    ''' "|label". With nothing checked the result is an empty string.
    ''' </summary>
    Public Function GetFilter(ByVal sTableSqlPrefix As String, Optional ByVal bFilterAsXML As Boolean = False) As String
        Dim p As Object
        Dim sFilter As String
        Dim sCurrentPart As String

        Const conEmpty As String = ""	 'constant for check string is empty or not

        ' DSI-3960: Get XML filter from FilterControl, this is required
        ' - in FilterControl, no "AND" is required (but for SQL it is)
        sFilter = ""

        Try
            ' "T" becomes "T." and "T." is left as it is. An empty prefix becomes ".".
            If Not sTableSqlPrefix.EndsWith(".") Then sTableSqlPrefix = sTableSqlPrefix & "."

            ' Every control in the panel is cast to FilterFieldControl. A failure is logged, and
            ' the filter built so far is returned.
            For Each oFilterFieldCtrl As FilterFieldControl In pnlControls.Controls

                sCurrentPart = ""

                If oFilterFieldCtrl.chkFilter.Checked Then        'If the field is checked-on for filtering
                    Select Case oFilterFieldCtrl.Type                'Take action depending on the field type
                        Case FieldType.DatePicker        'Date/Time
                            p = oFilterFieldCtrl.dtpFilter.Value
                        Case FieldType.checkbox                    'Boolean
                            If String.Compare(oFilterFieldCtrl.FieldName, "PROCESSED", True) = 0 Then
                                ' PROCESSED is stored as J/N, while other boolean fields use 1/0.
                                p = IIf(oFilterFieldCtrl.chkValue.Checked, "J", "N")
                            Else
                                p = IIf(oFilterFieldCtrl.chkValue.Checked, "1", "0")
                            End If
                        Case Else                                'Everything else, plain text
                            p = oFilterFieldCtrl.txtFilter.Text
                    End Select

                    sCurrentPart = GetFilterQuery(p,
                                                  oFilterFieldCtrl.FieldName,
                                                  oFilterFieldCtrl.DataBaseType,
                                                  sTableSqlPrefix,
                                                  oFilterFieldCtrl.cmbOperator.Text,
                                                  UseStrictFilterCondition,
                                                  bFilterAsXML)
                End If

                If sCurrentPart <> conEmpty Then
                    If String.Compare(sCurrentPart, "INVALID", True) = 0 Then
                        ' INC000005026347 Report: Fields are not working correct
                        sFilter = "INVALID " & p & "|" & oFilterFieldCtrl.chkFilter.Text
                        Return sFilter
                    ElseIf UseStrictFilterCondition And sCurrentPart.StartsWith("StrictFilter") Then
                        sFilter = sCurrentPart & "|" & oFilterFieldCtrl.chkFilter.Text
                        Return sFilter
                    Else
                        ' The separator goes only between SQL parts, never before the first one.
                        If sFilter <> conEmpty AndAlso Not bFilterAsXML Then
                            sFilter &= " AND "
                        End If
                        sFilter &= sCurrentPart
                    End If
                End If
            Next oFilterFieldCtrl
        Catch ex As Exception
            Call LogError(ex, "FilterControl.GetFilter")
        End Try

        GetFilter = sFilter

    End Function



    ''' <summary>
    ''' Returns the prefixed field names as a comma-separated list, for example "T.SEQUENCE,
    ''' T.SUBJECT1".
    ''' </summary>
    Public Function GetFields(ByVal sTableSqlPrefix As String) As String
        If Not sTableSqlPrefix.EndsWith(".") Then sTableSqlPrefix = sTableSqlPrefix & "."
        Dim sFields As String = ""
        For Each oFilterFieldCtrl As FilterFieldControl In pnlControls.Controls
            If sFields.Equals("") = False Then
                sFields = sFields & ", "
            End If
            sFields = sFields & sTableSqlPrefix & oFilterFieldCtrl.FieldName
        Next
        GetFields = sFields
        ' This case-sensitive Replace rewrites every occurrence of "SEQUENCE" in the whole list,
        ' so the example becomes "T.IT_SEQUENCE, T.SUBJECT1". Field names are upper-cased at load,
        ' so they match.
        GetFields = Replace(GetFields, "SEQUENCE", "IT_SEQUENCE")
    End Function

    Public ReadOnly Property ItemProfile As DataSet
        Get
            ItemProfile = m_dsItemProf
        End Get
    End Property
End Class
