' Provides a filter row for one field: a checkbox turns the filter on, and the field's type
' decides which input stays visible: a text box for text or integer fields, an operator list plus
' date picker for dates, or a checkbox for yes/no values. Setting FieldName derives Type through
' GetFieldType. SetMaskField should be called before typing, because the text box's key and focus
' handlers read the mask strings and position table it fills.
Option Strict On
Option Explicit On 


Public Class FilterFieldControl

   ''' <summary>
   ''' Scaling has to come after InitializeComponent, because the child controls only exist once
   ''' that call has run.
   ''' </summary>
   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call

      'Scale the controls for dpi settings
      ScaleUserControl(Me)

   End Sub

#Region "  Form Variables  "

   Private m_fldType As FieldType       'Type can be Character=0, Number=1, Date=2, Bool=3
   Private m_sField As String          'Name of the field
   Private m_dbType As DbType

   Private Enum DbType

      SqlServer
      MySql
      Oracle

   End Enum

#End Region

#Region "  Event Handlers  "

   Private Sub chkFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
      'When the checkbox is unchecked, hide all other controls.
      'Else show the appropriate control, according to the field's type.

      Dim bChecked As Boolean = Me.chkFilter.Checked

      ' Each input is visible only when the filter is checked and the field type matches, so
      ' unchecking hides them all at once.
      Me.txtFilter.Visible = ((bChecked) And (Me.Type = FieldType.dtm_text Or Me.Type = FieldType.dtm_integer))
      Me.cmbOperator.Visible = ((bChecked) And (Me.Type = FieldType.dtm_date))
      Me.dtpFilter.Visible = ((bChecked) And (Me.Type = FieldType.dtm_date))
      Me.chkValue.Visible = ((bChecked) And (Me.Type = FieldType.dtm_yesno))

      Select Case Me.Type
         Case FieldType.dtm_yesno
            Me.chkValue.Select()

         Case FieldType.dtm_date
            Me.cmbOperator.Select()
            ' Defaults to the first operator, so a date filter never starts without a comparison.
            If Me.cmbOperator.SelectedIndex = -1 Then
               Me.cmbOperator.SelectedIndex = 0
            End If

         Case FieldType.dtm_text, FieldType.dtm_integer
            Me.txtFilter.Select()
      End Select
   End Sub

   Private Sub txtFilter_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilter.KeyPress
      ' Setting Handled to True stops the text box from inserting the key itself, and
      ' HandleMaskTextChange decides whether the keystroke was consumed.
      e.Handled = HandleMaskTextChange(sender, m_sInputMask, m_sDisplayValueMask, ConvertNull(e.KeyChar), m_htInputMaskCharPos)
   End Sub

   Private Sub txtFilter_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFilter.KeyDown
      Select Case e.KeyCode
         Case Keys.Delete
            ' Delete raises no KeyPress event, so it is caught here and sent through the same mask
            ' handling.
            e.Handled = HandleMaskTextChange(sender, m_sInputMask, m_sDisplayValueMask, ConvertNull(e.KeyCode).Trim, m_htInputMaskCharPos)
      End Select
   End Sub

   Private Sub txtFilter_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.Enter
      ' Moves the caret to the first "_" placeholder, the first unfilled slot; for a display mask
      ' "(___)" the caret lands at position 1.
      If m_sInputMask.Length > 0 AndAlso m_sDisplayValueMask.Length > 0 AndAlso m_sDisplayValueMask.IndexOf("_") > -1 Then
         Me.txtFilter.SelectionLength = 0
         Me.txtFilter.SelectionStart = m_sDisplayValueMask.IndexOf("_")
      End If
   End Sub

#End Region

#Region "  Properties  "

   Public Property Type() As FieldType
      Get
         Return (m_fldType)
      End Get
      Set(ByVal Value As FieldType)
         m_fldType = Value
         ' A date field starts with today's date in the picker.
         If m_fldType = FieldType.dtm_date Then
            Me.dtpFilter.Value = Date.Today
         End If
      End Set
   End Property

   Public WriteOnly Property MaxLength() As Integer
      Set(ByVal Value As Integer)
         Me.txtFilter.MaxLength = Value
      End Set
   End Property

   Public WriteOnly Property DisplayWidth() As Integer
      Set(ByVal Value As Integer)
         ' Widths are capped at 40 characters, so a request for 50 is treated as 40.
         Dim WidthMax As Integer = 40
         Dim TextPixelWidth As Single
         Dim ScrollBarWidth As Integer
         Dim Width As Integer

         ScrollBarWidth = SystemInformation.VerticalScrollBarWidth

         If (Me.Type = FieldType.dtm_text Or Me.Type = FieldType.dtm_integer) Then
            If Value > WidthMax Then
               Value = WidthMax
            End If

            Dim oGraphics As Graphics
            oGraphics = Me.txtFilter.CreateGraphics
            ' If "N" measures 8 pixels, 40 characters give 320 pixels, which is then cut down to
            ' the control's own width.
            TextPixelWidth = CInt(Value * oGraphics.MeasureString("N", Me.txtFilter.Font).Width) ' Assume 'N' is the widest character
            oGraphics.Dispose()

            Width = CInt(TextPixelWidth)
            If Width > Me.Width Then
               Width = Me.Width
            End If

            Me.txtFilter.Width = Width

         End If

      End Set
   End Property

   Public Property FieldName() As String
      Get
         Return (m_sField)
      End Get
      Set(ByVal sValue As String)

         m_sField = sValue
         Me.Type = GetFieldType(sValue)
         If Me.Type = FieldType.dtm_date Then
            Me.dtpFilter.Value = Date.Today
         End If

      End Set
   End Property

   Public WriteOnly Property Description() As String
      Set(ByVal sValue As String)

         Me.chkFilter.Text = sValue

      End Set

   End Property

    Public Property DataBaseType() As Integer
      Get
            Return m_dbType
      End Get
      Set(ByVal iValue As Integer)
            ' The integer maps onto DbType by declaration order: 0 is SqlServer, 1 is MySql and 2
            ' is Oracle.
            m_dbType = CType(iValue, DbType)
      End Set
    End Property

   Private m_sInputMask As String = String.Empty
   Public ReadOnly Property InputMask() As String
      Get
         Return Me.m_sInputMask
      End Get
   End Property

   Private m_sDisplayValueMask As String = String.Empty
   Public ReadOnly Property DisplayValueMask() As String
      Get
         Return Me.m_sDisplayValueMask
      End Get
   End Property

   ''' <summary>
   ''' Stays Nothing until SetMaskField runs with a non-empty mask.
   ''' </summary>
   Private m_htInputMaskCharPos As Hashtable

   Public ReadOnly Property InputMaskCharPos() As Hashtable
      Get
         Return m_htInputMaskCharPos
      End Get
   End Property

   Public Sub SetMaskField(ByVal sInputMask As String)

      ' An empty mask is ignored, so any earlier mask and display value stay in place.
      If sInputMask.Length > 0 Then

         Me.m_sInputMask = sInputMask

         ' An existing table is reused across calls rather than replaced.
         If IsNothing(Me.m_htInputMaskCharPos) Then
            Me.m_htInputMaskCharPos = New Hashtable
         End If

         ' Builds the display text with "_" in each input slot and records the slot positions in
         ' the table.
         Me.m_sDisplayValueMask = GetDefaultInputMaskValue(sInputMask, Me.m_htInputMaskCharPos, "_")

      End If

   End Sub

#End Region

End Class
