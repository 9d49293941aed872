Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports FenbeTra

''' <summary>
''' Plays the user of the ODMA dialogs: each step waits until a visible form of its type shows,
''' then acts on it as a user would (types, picks, presses buttons). Message boxes are answered
''' and their texts kept.
''' </summary>
Friend Class OdmaUser
    Private ReadOnly m_oSteps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents m_oTimer As New Timer With {.Interval = 200}
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>Points the client at the server stand-in that tests/run started.</summary>
    Shared Sub New()
        For Each sSetting As String In New String() {"ServerLocation", "DornenoWebLocation"}
            Interaction.SaveSetting("DornenoDirect", "Config", sSetting, ServerUrl)
        Next
        ' No buttons of the suite in the host program, so GetDocInfo answers the author.
        Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\DornenoDirect").SetValue("DornenoButtons", 0)
    End Sub

    Public Shared ReadOnly Property ServerUrl() As String
        Get
            Return System.Environment.GetEnvironmentVariable("JOINNOW_SERVER")
        End Get
    End Property

    Public Shared ReadOnly Property Store() As String
        Get
            Return System.Environment.GetEnvironmentVariable("JOINNOW_STORE")
        End Get
    End Property

    Private Shared ReadOnly s_lstUsers As New List(Of OdmaUser)

    Public Sub New()
        s_lstUsers.Add(Me)
    End Sub

    ''' <summary>Ends the steps a test left unplayed, so that they answer no dialog of the next test.</summary>
    Public Shared Sub StopAll()
        For Each oUser As OdmaUser In s_lstUsers
            oUser.m_oTimer.Stop()
        Next
        s_lstUsers.Clear()
    End Sub

    Public Function Upon(ByVal sFormType As String, ByVal oAction As Action(Of Form)) As OdmaUser
        m_oSteps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(sFormType, oAction))
        m_oTimer.Start()
        Return Me
    End Function

    ''' <summary>Answers the next message box with the button of that result, keeping its text.</summary>
    Public Function Answer(ByVal iResult As DialogResult) As OdmaUser
        Return Upon("MessageBoxForm", Sub(oBox)
                                          Dim oText = oBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                          Messages.Add(If(oText Is Nothing, oBox.Text, CStr(oText.GetValue(oBox))))
                                          For Each oButton As Button In Controls(Of Button)(oBox)
                                              If oButton.DialogResult = iResult Then oButton.PerformClick() : Return
                                          Next
                                          oBox.DialogResult = iResult
                                      End Sub)
    End Function

    Public Function LogsIn(ByVal sUser As String, ByVal sPassword As String) As OdmaUser
        Return Upon("frmLogin", Sub(oForm)
                                    Find(oForm, "cmbUserName").Text = sUser
                                    Find(oForm, "txtPassWord").Text = sPassword
                                    CType(Find(oForm, "btnLogin"), Button).PerformClick()
                                End Sub)
    End Function

    ''' <summary>
    ''' The save wizard: a new document in the book, with the field values ("FIELD", "value", ...);
    ''' a date field's value (yyyy-MM-dd) is picked in its date picker.
    ''' </summary>
    Public Function SavesNewDocument(ByVal sBookKey As String, ByVal ParamArray asFieldValues() As String) As OdmaUser
        Upon("frmSaveFile", AddressOf PressNext) ' intro
        Upon("frmSaveFile", AddressOf PressNext) ' new document
        Upon("frmSaveFile", Sub(oForm) PicksBook(oForm, sBookKey))
        Return Upon("frmSaveFile", Sub(oForm)
                                       For i As Integer = 0 To asFieldValues.Length - 2 Step 2
                                           Dim oField As Control = Find(oForm, "FormField" & asFieldValues(i))
                                           If asFieldValues(i).StartsWith("DATE") Then
                                               CType(Find(oField, "dtpDate"), DateTimePicker).Checked = True
                                               CType(Find(oField, "dtpDate"), DateTimePicker).Value = Date.ParseExact(asFieldValues(i + 1), "yyyy-MM-dd", Nothing)
                                           Else
                                               Find(oField, "txtField").Text = asFieldValues(i + 1)
                                           End If
                                       Next
                                       PressNext(oForm)
                                   End Sub)
    End Function

    ''' <summary>The save wizard's template step: merge with the template of that file name.</summary>
    Public Function MergesWith(ByVal sTemplate As String) As OdmaUser
        Return Upon("frmSaveFile", Sub(oForm)
                                       CType(Find(oForm, "rdbMerge"), RadioButton).Checked = True
                                       CType(Find(oForm, "cmbTemplates"), ComboBox).SelectedValue = sTemplate
                                       PressNext(oForm)
                                   End Sub)
    End Function

    ''' <summary>The save wizard: a file of the existing document with that key, in the book.</summary>
    Public Function SavesFileOfDocument(ByVal sBookKey As String, ByVal sDocumentKey As String) As OdmaUser
        Upon("frmSaveFile", AddressOf PressNext) ' intro
        Upon("frmSaveFile", Sub(oForm)
                                CType(Find(oForm, "rdbSelectItem"), RadioButton).Checked = True
                                PressNext(oForm)
                            End Sub)
        Upon("frmSaveFile", Sub(oForm) PicksBook(oForm, sBookKey))
        Return Upon("frmSaveFile", Sub(oForm) PicksItem(oForm, sDocumentKey))
    End Function

    Private Shared Sub PicksItem(ByVal oForm As Form, ByVal sItemKey As String)
        Dim oList As SelectRelItemControl = Controls(Of SelectRelItemControl)(oForm).First(Function(c) c.Visible)
        oList.Selection.Add(sItemKey)
        oList.UpdateSelectedItems(sItemKey, True)
        PressNext(oForm)
    End Sub

    ''' <summary>The open wizard: the book, then the document with that key in the list of the book.</summary>
    Public Function OpensDocument(ByVal sBookKey As String, ByVal sDocumentKey As String) As OdmaUser
        Upon("frmSelectFile", AddressOf PressNext) ' intro
        Upon("frmSelectFile", Sub(oForm) PicksBook(oForm, sBookKey))
        Return Upon("frmSelectFile", Sub(oForm) PicksItem(oForm, sDocumentKey))
    End Function

    Private Shared Sub PicksBook(ByVal oForm As Form, ByVal sBookKey As String)
        Dim tvBooks As TreeView = CType(Find(oForm, "tvBooks"), TreeView)
        For Each oNode As TreeNode In tvBooks.Nodes
            If CStr(oNode.Tag) = sBookKey Then tvBooks.SelectedNode = oNode
        Next
        PressNext(oForm)
    End Sub

    Public Function Cancels(ByVal sFormType As String) As OdmaUser
        Return Upon(sFormType, Sub(oForm) CType(Find(oForm, "btnCancel"), Button).PerformClick())
    End Function

    Private Shared Sub PressNext(ByVal oForm As Form)
        Click(oForm, "btnNext")
    End Sub

    Public ReadOnly Property Done() As Boolean
        Get
            Return m_oSteps.Count = 0
        End Get
    End Property

    Private Sub m_oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oTimer.Tick
        If m_oSteps.Count = 0 Then
            m_oTimer.Stop()
            Return
        End If
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If oForm.Visible AndAlso oForm.GetType().Name = m_oSteps.Peek().Key Then
                ' Posted, so that a dialog the step opens does not hold up the timer's next ticks.
                Dim oAction As Action(Of Form) = m_oSteps.Dequeue().Value
                oForm.BeginInvoke(oAction, oForm)
                Return
            End If
        Next
    End Sub

    Public Shared Function Find(ByVal oParent As Control, ByVal sName As String) As Control
        Return oParent.Controls.Find(sName, True)(0)
    End Function

    Public Shared Sub Click(ByVal oParent As Control, ByVal sButton As String)
        CType(Find(oParent, sButton), Button).PerformClick()
    End Sub

    ''' <summary>Raises an event of the control as its own input does (sEvent: "OnKeyDown", "OnClick", ...).</summary>
    Public Shared Sub Raise(ByVal oControl As Control, ByVal sEvent As String, ByVal oArgs As EventArgs)
        GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oControl, New Object() {oArgs})
    End Sub

    Private Shared Iterator Function Controls(Of T As Control)(ByVal oParent As Control) As IEnumerable(Of T)
        For Each oChild As Control In oParent.Controls
            If TypeOf oChild Is T Then Yield CType(oChild, T)
            For Each oInner As T In Controls(Of T)(oChild)
                Yield oInner
            Next
        Next
    End Function

    ''' <summary>The fields of a registered item as the store keeps them (records/KEY.xml).</summary>
    Public Shared Function Record(ByVal sItemKey As String) As Xml.Linq.XElement
        Return Xml.Linq.XElement.Load(Path.Combine(Store, "records", sItemKey & ".xml"))
    End Function

    ''' <summary>A stored file of a document, as the store keeps it (items/KEY.xml and KEY.bin).</summary>
    Public Shared Sub StoreFile(ByVal sKey As String, ByVal sParent As String, ByVal sFileName As String, ByVal sSubject As String, ByVal bReadOnly As Boolean)
        Dim oItem As New Xml.Linq.XElement("ITEM",
            New Xml.Linq.XElement("ITEMKEY", sKey), New Xml.Linq.XElement("PARENTKEY", sParent),
            New Xml.Linq.XElement("FILENAME", sFileName), New Xml.Linq.XElement("EXTENSION", Path.GetExtension(sFileName)),
            New Xml.Linq.XElement("SUBJECT", sSubject), New Xml.Linq.XElement("AUTHOR", "piet"), New Xml.Linq.XElement("DATE", "2026-11-02"),
            New Xml.Linq.XElement("READONLY", If(bReadOnly, "1", "0")))
        Directory.CreateDirectory(Path.Combine(Store, "items"))
        oItem.Save(Path.Combine(Store, "items", sKey & ".xml"))
        File.WriteAllText(Path.Combine(Store, "items", sKey & ".bin"), sSubject)
    End Sub

    Public Shared Function StoredFile(ByVal sKey As String) As Xml.Linq.XElement
        Return Xml.Linq.XElement.Load(Path.Combine(Store, "items", sKey & ".xml"))
    End Function
End Class
