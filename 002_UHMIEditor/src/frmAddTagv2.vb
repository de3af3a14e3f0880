' Lets the user build an expression in a text box by double-clicking arithmetic operators and
' variable names, then confirm it with OK. On load the dialog restores its saved screen position
' from the user registry. It then fills the operator list and builds a tree of variables from the
' "Variables" table of oDataSet. The position is written back when the dialog closes. oDataSet
' must be set before the form loads.
Imports FendaToCommon
Imports FendaToCommon.WindowsFunctions
Imports FendaToCommon.RegistryFunctions
Imports System.ComponentModel
Imports System.Data.OleDb
Imports UHMIEditor.ExpressionGlobal
Imports UHMIEditor.UHMIEditorGlobal

Public Class frmAddTagv2
	''' <summary>
	''' BuildTagList reads the "Variables" table, linking each row to its parent row through the
	''' parent and Id columns.
	''' </summary>
	Public oDataSet As DataSet

	''' <summary>
	''' Text is what the list shows, and ItemData is what gets inserted, which is the operator
	''' padded with spaces.
	''' </summary>
	Private Class ListBoxItem
		Public Text As String
		Public ItemData As String

		Public Sub New(sText As String, sItemData As String)
			Text = sText
			ItemData = sItemData
		End Sub

		Public Overrides Function ToString() As String
			Return Text
		End Function
	End Class

	''' <summary>
	''' Adds one node for each row whose parent equals nParent. For table-type rows it recurses with
	''' that row's Id, so rows with parent 0 sit under the root node.
	''' </summary>
	Private Sub BuildTagList(oTreeNodeCollection As TreeNodeCollection, nParent As Integer)
		Dim sSelect As String = "[parent]=" & nParent
		Dim rows() As DataRow = oDataSet.Tables("Variables").Select(sSelect)
		If rows.Length = 0 Then Return
		For Each row As DataRow In rows
			Dim node As TreeNode = New TreeNodeE(ADOSupport.GetCleanValue(row("Name")), CInt(row("Type")))
			oTreeNodeCollection.Add(node)
			If row("Type") = CInt(Consts.VariableType.Table) Then
				BuildTagList(node.Nodes, CInt(row("Id")))
			End If
		Next
	End Sub

	Public Class TreeNodeE
		Inherits TreeNode
		''' <summary>
		''' Holds the row's variable type, so a double-click can ignore table nodes.
		''' </summary>
		Public nType As Integer

		Public Sub New(sText As String, pnType As Integer)
			Text = sText
			nType = pnType
		End Sub
	End Class

	Private Sub _Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		SetUserRegistryValue("UHMI\Editor\AddTag", "Left", Left)
		SetUserRegistryValue("UHMI\Editor\AddTag", "Top", Top)
	End Sub

	Private Sub frmAddTagv2_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		Left = CInt(GetUserRegistryValue("UHMI\Editor\AddTag", "Left", Left, False))
		Top = CInt(GetUserRegistryValue("UHMI\Editor\AddTag", "Top", Top, False))
		FixLeftTop(Me)

		Dim nTagsIndex As Integer

		'populate operators listbox
		lstOperators.Items.Add(New ListBoxItem("+", " + "))
		lstOperators.Items.Add(New ListBoxItem("-", " - "))
		lstOperators.Items.Add(New ListBoxItem("*", " * "))
		lstOperators.Items.Add(New ListBoxItem("/", " / "))

		'populate tags treeview
		Dim node As New TreeNodeE("Variables", CInt(Consts.VariableType.Table))
		nTagsIndex = tvTags.Nodes.Add(node)
		BuildTagList(tvTags.Nodes(nTagsIndex).Nodes, 0)

	End Sub

	Private Sub lstOperators_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lstOperators.DoubleClick
		If lstOperators.SelectedIndex < 0 Then Return
		' A caret at position 0 with no selection appends to the end. For example, "A" becomes "A
		' + ". Otherwise the selection is replaced: with "AB" and "B" selected, the result is "A +
		' ".
		If txtExpression.SelectionLength = 0 And txtExpression.SelectionStart = 0 Then
			txtExpression.Text &= DirectCast(lstOperators.Items(lstOperators.SelectedIndex), ListBoxItem).ItemData
		Else
			txtExpression.Text = txtExpression.Text.Substring(0, txtExpression.SelectionStart) & _
			 DirectCast(lstOperators.Items(lstOperators.SelectedIndex), ListBoxItem).ItemData & _
			 txtExpression.Text.Substring(txtExpression.SelectionStart + txtExpression.SelectionLength)
		End If
	End Sub

	Private Sub tvTags_DoubleClick(sender As System.Object, e As System.EventArgs) Handles tvTags.DoubleClick
		If tvTags.SelectedNode Is Nothing Then Return
		Dim node As TreeNodeE = DirectCast(tvTags.SelectedNode, TreeNodeE)
		If node.nType = Consts.VariableType.Table Then Return
		If txtExpression.SelectionLength = 0 And txtExpression.SelectionStart = 0 Then
			txtExpression.Text &= node.Text
		Else
			txtExpression.Text = txtExpression.Text.Substring(0, txtExpression.SelectionStart) & _
			 node.Text & _
			 txtExpression.Text.Substring(txtExpression.SelectionStart + txtExpression.SelectionLength)
		End If
		' Moves the caret to the end, so the next insertion follows the inserted name.
		txtExpression.SelectionStart = txtExpression.Text.Length
	End Sub

	Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
		' An empty expression keeps the dialog open. The message reuses the label's text.
		If txtExpression.Text = "" Then
			MsgBox("You must supply a(n) " & lblExpression.Text & ".")
			Return
		End If
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub

End Class
