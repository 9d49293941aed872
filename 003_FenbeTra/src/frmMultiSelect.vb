Public Class frmMultiSelect
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

	Public Sub New()
		MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

		ReplaceCustomNames(Me)
	End Sub

#End Region

#Region "Declare / Define local variables"

	Private m_sItemType As String
	Private m_nList As Xml.XmlNodeList
	Private m_RelItemList As ArrayList

#End Region

#Region "public methods"

	''' <summary>
	''' Each node needs the KEY and VAL attributes for the given type, e.g. CONTACTKEY and
	''' CONTACTVAL for "CONTACT". The TOOLTIP attribute may be missing.
	''' </summary>
	Public Function SetList(ByVal nList As Xml.XmlNodeList, ByVal sItemType As String) As Boolean
		'
		Dim nNode As Xml.XmlNode
		Dim nIndex As Short
		Dim sKeyListUnique As String = String.Empty
		Dim stToolTip As String
		'
		chklstItems.Items.Clear()
		m_nList = nList
		m_sItemType = sItemType
		'
		' Lock down what items get load into the listbox
		For nIndex = 0 To nList.Count - 1
			nNode = nList(nIndex)

			' Set tooltip value to empty string
			stToolTip = String.Empty

			' Make sure element has required attributes
			' With M-Files, version 19.3, value list definitions can occur more than once for a certain field, therefore 
			' we need to exclude items which occur more than once from the list, otherwise it may be selected more than once.
			If (nNode.Attributes(sItemType & "KEY").Value.Trim <> "") AndAlso (sKeyListUnique.IndexOf("|" & nNode.Attributes(sItemType & "KEY").Value & "|") = -1) Then
				' Add value 
				sKeyListUnique = sKeyListUnique & "|" & nNode.Attributes(sItemType & "KEY").Value & "|"
				' Get tooltip
				If nNode.Attributes(sItemType & "TOOLTIP") IsNot Nothing Then stToolTip = nNode.Attributes(sItemType & "TOOLTIP").Value

				chklstItems.Items.Add(New item(nNode.Attributes(sItemType & "VAL").Value, nNode.Attributes(sItemType & "KEY").Value, stToolTip))
			End If
		Next

		' If there is only one item in the drop down then check it anyway
		If chklstItems.Items.Count > 1 Then
			' True means there is a real choice to offer. False means the list is empty or its one
			' item is already checked.
			Return True
		Else
			If chklstItems.Items.Count = 1 Then chklstItems.SetItemChecked(0, True)
			Return False
		End If

	End Function

	''' <summary>
	''' The result is built on the first call only and kept in a Static list, so later calls return
	''' those same keys even if the checks have changed since.
	''' </summary>
	Public Function SelectedItems(Optional ByVal srelItemType As String = "") As ArrayList

		Static selitems As ArrayList
		Dim sKeyvalue As String

		' Intialize new arraylist to hold selected values of child items.
		If selitems Is Nothing Then
			selitems = New ArrayList

			For nIndex As Short = 0 To chklstItems.CheckedIndices.Count - 1
				sKeyvalue = CType(chklstItems.Items(chklstItems.CheckedIndices(nIndex)), item).Key
				selitems.Add(sKeyvalue)

				' Check if the chlid item type is contact, then check if related item type (address) should be populated
				If m_sItemType = "CONTACT" Then
					' Intialize new arraylist to hold selected values of related items.
					If m_RelItemList Is Nothing Then
						m_RelItemList = New ArrayList
					End If

					' Find address related to contact and populate it in list
					For nIndex1 As Short = 0 To m_nList.Count - 1
						' Only nodes whose parent is an ADDRESS element count. Their CONTACTKEY is
						' trimmed and compared with the checked key, ignoring case.
						If m_nList.Item(nIndex1).ParentNode.Name = "ADDRESS" Then
							' Find address related to selected contact
							If String.Compare(sKeyvalue, m_nList.Item(nIndex1).Attributes("CONTACTKEY").Value.Trim, True) = 0 Then
								m_RelItemList.Add(m_nList.Item(nIndex1).ParentNode.Attributes("ADDRESSKEY").Value.Trim)
							End If
						End If
					Next

				End If

			Next
		End If

		' Now return selected array list based on what type of values are requested.
		If srelItemType = "" Then
			Return selitems
		Else
			' Any non-empty argument returns the related address keys. This list stays Nothing
			' unless the item type is CONTACT and at least one item was checked.
			Return m_RelItemList
		End If

	End Function
#End Region

#Region "Local events"

	''' <summary>
	''' Hiding keeps the form and its checks, so SelectedItems can still be read after the dialog
	''' returns.
	''' </summary>
	Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
		'
		Hide()
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

		' clear the selection
		chklstItems.ClearSelected()
		For nIndex As Integer = 0 To chklstItems.Items.Count - 1
			chklstItems.SetItemChecked(nIndex, False)
		Next
		Hide()
	End Sub
#End Region

#Region "Local Objects"

	Private Structure item
		Private sName As String
		Private sKey As String
		Private sToolTip As String

		''' <summary>
		''' The list box shows each item by this text, so the name is what the user sees.
		''' </summary>
		Public Overrides Function ToString() As String
			Return sName
		End Function

		Public ReadOnly Property Name() As String
			Get
				Return sName
			End Get
		End Property

		Public ReadOnly Property Key() As String
			Get
				Return sKey
			End Get
		End Property

		Public ReadOnly Property ToolTip() As String
			Get
				Return sToolTip
			End Get
		End Property

		Public Sub New(ByVal sItemName As String, ByVal sItemKey As String, ByVal sToolTip As String)
			sName = sItemName
			sKey = sItemKey
			Me.sToolTip = sToolTip
		End Sub
	End Structure

	Private Sub chklstItems_Mousedown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chklstItems.MouseDown
	End Sub

	Private Sub chklstItems_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles chklstItems.MouseMove
		Static curIndex As Integer = -1
		Dim currListItem As item
		Dim currToolTipText As String
		Dim idx As Integer

		idx = chklstItems.IndexFromPoint(chklstItems.PointToClient(MousePosition))
		If idx > -1 Then
			If curIndex <> idx Then
				curIndex = idx
				currListItem = CType(chklstItems.Items(idx), item)
				currToolTipText = currListItem.ToolTip
				ToolTipListBox.SetToolTip(chklstItems, currToolTipText)
			End If
		Else
			' An empty tip hides the tooltip while the pointer is off every item.
			curIndex = -1
			ToolTipListBox.SetToolTip(chklstItems, String.Empty)
		End If
	End Sub
#End Region

End Class
