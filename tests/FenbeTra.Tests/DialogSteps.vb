Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Acts in the dialogs as a user would: each step waits until a visible form of its type shows,
''' then works on it (types, ticks, presses buttons). Message boxes are answered and their texts
''' kept. Also the grid of the related items, worked through its filter bar and check boxes.
''' </summary>
Friend Class DialogSteps
    Private ReadOnly m_oSteps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents m_oTimer As New Timer With {.Interval = 200}
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>Points the client at the server stand-in that tests/run started.</summary>
    Shared Sub New()
        For Each sSetting As String In New String() {"ServerLocation", "DornenoWebLocation"}
            Interaction.SaveSetting("DornenoDirect", "Config", sSetting, ServerUrl)
        Next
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

    Public Function Upon(ByVal sFormType As String, ByVal oAction As Action(Of Form)) As DialogSteps
        m_oSteps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(sFormType, oAction))
        m_oTimer.Start()
        Return Me
    End Function

    Public Function Answer(ByVal iResult As DialogResult) As DialogSteps
        Return Upon("MessageBoxForm", Sub(oBox)
                                          Dim oText = oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                          Messages.Add(If(oText Is Nothing, oBox.Text, CStr(oText.GetValue(oBox))))
                                          oBox.DialogResult = iResult
                                      End Sub)
    End Function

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
        For Each oForm As Form In Application.OpenForms
            If oForm.Visible AndAlso oForm.GetType().Name = m_oSteps.Peek().Key Then
                ' Run after this tick has returned, so that a dialog the step opens gets ticks too.
                oForm.BeginInvoke(m_oSteps.Dequeue().Value, oForm)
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

    ' ---- the related-item grid (the grid stand-in's filter bar and check boxes) ----

    Private Shared Function Member(ByVal oGrid As Object, ByVal sName As String) As MemberInfo
        Return oGrid.GetType().GetMember(sName, BindingFlags.NonPublic Or BindingFlags.Instance)(0)
    End Function

    ''' <summary>Types the text into the filter cell of the field and presses Enter.</summary>
    Public Shared Sub Filter(ByVal oGrid As Object, ByVal sField As String, ByVal sText As String)
        For i As Integer = 0 To oGrid.Columns.Count - 1
            If oGrid.Columns(i).DataField = sField Then oGrid.Columns(i).FilterText = sText
        Next
        CType(Member(oGrid, "_filterActive"), FieldInfo).SetValue(oGrid, True)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oGrid, New Object() {New KeyPressEventArgs(ChrW(13))})
        CType(Member(oGrid, "_filterActive"), FieldInfo).SetValue(oGrid, False)
    End Sub

    ''' <summary>The ITEM_KEYs of the rows listed.</summary>
    Public Shared Function Rows(ByVal oGrid As Object) As List(Of String)
        Dim oKeys As New List(Of String)
        For i As Integer = 0 To oGrid.Splits(0).Rows.Count - 1
            oKeys.Add(CStr(oGrid.Item(i, "ITEM_KEY")).Trim())
        Next
        Return oKeys
    End Function

    ''' <summary>Clicks the check box of the row of that key.</summary>
    Public Shared Sub Tick(ByVal oGrid As Object, ByVal sKey As String)
        CType(Member(oGrid, "FlipCheckBox"), MethodInfo).Invoke(oGrid, New Object() {Rows(oGrid).IndexOf(sKey), 0})
    End Sub

    ' ---- the store ----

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
