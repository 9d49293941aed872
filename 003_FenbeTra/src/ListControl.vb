''' <summary>
''' Shows a list of items in a read-only grid and reports which item is selected. FormatDataGrid is
''' reached through ItemProfile: it builds the grid's column style from the profile rows and records
''' the input-masked columns in m_htInputMaskFields. DataSource reads that hashtable to rewrite
''' masked cell values before it binds the first table, so ItemProfile has to be set first.
''' Selecting a row stores the key from the hidden first column and raises SelectedItemChanged.
''' Turning ShowFileDescription on adds a FileDescription control below the grid once.
''' </summary>
Public Class ListControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Carries the trimmed value of column 0 of the selected row.
    ''' </summary>
    Public Event SelectedItemChanged(ByVal sItemKey As String)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ScaleUserControl(Me)

    End Sub

    Public WriteOnly Property ItemProfile() As DataSet
        Set(ByVal Value As DataSet)

            FormatDataGrid(Value)

        End Set
    End Property

    ''' <summary>
    ''' The last selected key, set by both selection paths and returned by SelectedItem.
    ''' </summary>
    Public m_sItemKey As String

    Public WriteOnly Property DataSource() As DataSet
        Set(ByVal Value As DataSet)

            ' A dataset with no tables is ignored, and the current binding stays as it is.
            If Value.Tables.Count > 0 Then


                ' Masking runs only when the last profile had an INPUTMASK column and marked at
                ' least one field as masked.
                If m_bHasInputMask AndAlso m_htInputMaskFields.Count > 0 AndAlso Value.Tables(0).Rows.Count > 0 Then

                    Dim sFieldName As String = String.Empty

                    For Row As Integer = 0 To Value.Tables(0).Rows.Count - 1
                        ' The Try wraps one row, so an error logs and skips the rest of that row,
                        ' then moves on to the next row.
                        Try
                            For Col As Integer = 0 To Value.Tables(0).Columns.Count - 1
                                sFieldName = Value.Tables(0).Columns(Col).ColumnName

                                ' A Hashtable returns Nothing for a missing key, so columns
                                ' without a mask are skipped here.
                                If Not IsNothing(m_htInputMaskFields(sFieldName)) Then
                                    ' Null and empty values are left unmasked.
                                    If ConvertNull(Value.Tables(0).Rows(Row).Item(Col)).Length > 0 Then
                                        Value.Tables(0).Rows(Row).Item(Col) = AddInputMaskToValue(ConvertNull(m_htInputMaskFields(sFieldName)).Trim, ConvertNull(Value.Tables(0).Rows(Row).Item(Col)).Trim)
                                    End If
                                End If

                            Next
                        Catch ex As Exception
                            LogError(ex, "ListControl.DataSource")
                        End Try
                    Next

                End If

                ' Binding the DefaultView lets the grid sort the rows, since the style allows
                ' sorting.
                dgrList.DataSource = Value.Tables(0).DefaultView

            End If
        End Set
    End Property

    Private Sub FormatDataGrid(ByVal dsItemProfile As DataSet)

        Dim d As DataRow
        Dim c As DataGridTextBoxColumn
        Dim grdStyle As New DataGridTableStyle
        Dim p As Object
        Dim iColWidth As Integer
        Dim iCharPixelSize As Integer
        Dim bIsMaskedField As Boolean

        Using g As System.Drawing.Graphics = dgrList.CreateGraphics
            ' The pixel width of "i" is the unit for one character of DISPLAY_WIDTH_LIST.
            iCharPixelSize = CInt(g.MeasureString("i", dgrList.Font).Width)
        End Using

        If dsItemProfile.Tables.Count > 0 Then

            grdStyle.GridColumnStyles.Clear()
            grdStyle.MappingName = "ITEM"

            ' First always add ITEM_KEY column.
            c = New DataGridTextBoxColumn
            ' The key column is always added first, at width 0, so it is hidden yet stays column
            ' 0, which the selection code reads.
            c.MappingName = "ITEM_KEY"
            c.HeaderText = ""
            c.Width = 0
            grdStyle.GridColumnStyles.Add(c)

            ' This flag is later read by DataSource.
            m_bHasInputMask = dsItemProfile.Tables(0).Columns.Contains("INPUTMASK")

            bIsMaskedField = False
            'Clear hash table
            m_htInputMaskFields.Clear()

            For Each d In dsItemProfile.Tables(0).Select

                bIsMaskedField = False

                If ConvertNull(d.Item("FIELD").ToString()).TrimEnd() = "ITEM_APPLIES_TO" Then
                    ' ITEM_APPLIES_TO is the only field shown with CustomGridColumn.
                    c = New CustomGridColumn
                Else
                    c = New DataGridTextBoxColumn
                End If

                ' Replace changes every "SEQUENCE" in the field name, so FIELD "SEQUENCE" maps to
                ' "IT_SEQUENCE".
                c.MappingName = Replace(ConvertNull(d.Item("FIELD").ToString()).TrimEnd(), "SEQUENCE", "IT_SEQUENCE")
                c.HeaderText = ConvertNull(d.Item("DECOSSTRING").ToString()).TrimEnd()

                iColWidth = Convert.ToInt32(d.Item("DISPLAY_WIDTH_LIST"))

                ' The width is clamped to 3..50 characters. With a 6-pixel character, a width of
                ' 80 gives 300 pixels and a width of 1 gives 18.
                If iColWidth < 3 Then
                    iColWidth = 3
                End If

                If iColWidth > 50 Then
                    iColWidth = 50
                End If

                c.Width = iColWidth * iCharPixelSize

                c.NullText = ""

                If GetFieldType(c.MappingName) = FieldType.Number Then
                    Try
                        c.Format = "d"
                        ' ParentForm is late-bound through Object. If it has no User.Culture, the
                        ' empty Catch keeps the "d" format with the default culture.
                        p = Me.ParentForm
                        c.FormatInfo = p.User.Culture
                    Catch ex As Exception
                    End Try
                ElseIf GetFieldType(c.MappingName) = FieldType.Decimal Then
                    Try
                        ' Masked decimals get no Format, because DataSource replaces their values
                        ' with masked text. Otherwise an empty DEFAULTVALUE gives "g19", and a
                        ' filled one is turned into a format by GetFormatCode.
                        If m_bHasInputMask AndAlso ConvertNull(d.Item("INPUTMASK")).Trim().Length > 0 Then
                            bIsMaskedField = True
                        ElseIf ConvertNull(d.Item("DEFAULTVALUE").ToString()).Trim = "" Then
                            c.Format = "g19"
                        Else
                            c.Format = GetFormatCode(ConvertNull(d.Item("DEFAULTVALUE").ToString()).Trim)
                        End If
                    Catch ex As Exception
                    End Try
                ElseIf GetFieldType(c.MappingName) = FieldType.Text Then
                    If m_bHasInputMask AndAlso ConvertNull(d.Item("INPUTMASK")).Trim().Length > 0 Then
                        bIsMaskedField = True
                    End If
                End If

                If bIsMaskedField = True Then
                    ' Hashtable.Add throws on a duplicate key, and outside any Try that would end
                    ' the method before the style is installed.
                    m_htInputMaskFields.Add(c.MappingName.Trim(), ConvertNull(d.Item("INPUTMASK")).Trim())
                End If

                grdStyle.GridColumnStyles.Add(c)

            Next

            grdStyle.RowHeadersVisible = False
            grdStyle.AllowSorting = True
            grdStyle.ReadOnly = True
            grdStyle.AlternatingBackColor = System.Drawing.Color.FromArgb(242, 246, 254)
            grdStyle.BackColor = System.Drawing.Color.White
            grdStyle.HeaderBackColor = System.Drawing.Color.FromArgb(0, 142, 206)
            grdStyle.HeaderForeColor = System.Drawing.Color.White
            grdStyle.GridLineColor = System.Drawing.Color.FromArgb(194, 209, 237)
            grdStyle.SelectionBackColor = System.Drawing.Color.FromArgb(194, 209, 237)
            grdStyle.SelectionForeColor = System.Drawing.Color.Black

            ' Any earlier style is replaced. The style only applies to a bound table named "ITEM".
            dgrList.TableStyles.Clear()
            dgrList.TableStyles.Add(grdStyle)

        End If

    End Sub


    Private m_FileDescControl As FileDescription
    Private m_htInputMaskFields As Hashtable = New Hashtable()
    Private m_bHasInputMask As Boolean = False

    Public Sub SelectSingleRow()

        Try

            ' With no rows this throws; the empty Catch then leaves the selection unchanged and no
            ' event is raised.
            m_sItemKey = dgrList.Item(0, 0).ToString.TrimEnd

            dgrList.[Select](0)

            RaiseEvent SelectedItemChanged(m_sItemKey)

            ' The description control is selected after the event is raised, so handlers run
            ' before focus moves.
            If ShowFileDescription Then
                If Not (FileDescriptionControl Is Nothing) Then
                    FileDescriptionControl.[Select]()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub dgrList_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrList.CurrentCellChanged

        Try
            Dim c As DataGridCell
            Dim rowNum As Integer

            c = dgrList.CurrentCell
            ' Whichever column was clicked, the key is read from column 0 of that row.
            rowNum = c.RowNumber

            m_sItemKey = dgrList.Item(rowNum, 0).ToString.TrimEnd

            dgrList.[Select](rowNum)

            RaiseEvent SelectedItemChanged(m_sItemKey)

            If ShowFileDescription Then
                If Not (FileDescriptionControl Is Nothing) Then
                    FileDescriptionControl.[Select]()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property SelectedItem() As String
        Get
            SelectedItem = m_sItemKey
        End Get
    End Property

    Private m_bShowFileDesc As Boolean

    Public Property ShowFileDescription() As Boolean
        Get
            Return m_bShowFileDesc
        End Get

        Set(ByVal Value As Boolean)
            m_bShowFileDesc = Value

            ' The control is created only once. Setting the property back to False does not remove
            ' it; it only hides it from FileDescriptionControl.
            If m_bShowFileDesc And m_FileDescControl Is Nothing Then
                AddFileDescControl()
            End If
        End Set
    End Property

    Private Sub AddFileDescControl()

        Dim sepLabel As Label

        sepLabel = NewSeparatorControl()

        m_FileDescControl = New FileDescription

        ' The grid shrinks by the description's height, the separator's height and a 4-pixel gap.
        ' The separator and the description are then placed in that freed space.
        dgrList.Height = dgrList.Height - m_FileDescControl.Height - sepLabel.Height - 4

        Panel1.Controls.Add(sepLabel)
        Panel1.Controls.Add(m_FileDescControl)

        sepLabel.Width = Me.Width
        sepLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        sepLabel.Top = dgrList.Top + dgrList.Height

        m_FileDescControl.Top = sepLabel.Top + sepLabel.Height + 4
        m_FileDescControl.Width = Me.Width
        m_FileDescControl.TabStop = True
        ' This puts the description just before chkCheckOut in tab order.
        m_FileDescControl.TabIndex = chkCheckOut.TabIndex - 1
        m_FileDescControl.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        m_FileDescControl.Visible = True

    End Sub

    Public ReadOnly Property FileDescriptionControl() As FileDescription
        Get
            ' Returns Nothing while the flag is off, even when the control already exists.
            If m_bShowFileDesc Then
                Return m_FileDescControl
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
