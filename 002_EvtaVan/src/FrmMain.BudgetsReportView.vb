' Builds and drives the budgets report view. Create_RP_Budgets lays out two date pickers, two icon
' buttons and the RpAcc11 tree on pWork. The refresh button copies the picked dates into StartDate
' and EndDate, then calls RP_Budgets_Load. The AfterCheck handler keeps the tree's ticks
' consistent around one top node and keeps the running Total and Period sums in step with which of
' that node's children are ticked. Those sums index arrB by child position, so arrB must hold one
' entry per child of that node, in the same order.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports System.Data.OleDb
Imports System.IO.Ports
Imports OpenNETCF.Data
Imports System.ComponentModel
Imports System.Runtime.InteropServices

#End Region

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

	Private Sub RpAcc11_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles RpAcc11.AfterCheck
		Dim check As Boolean
		Dim topAcc As TreeNode
		' Holds the index of the ticked node's parent within its own collection, or -1 for a root
		' node.
		Dim parentIndex As Integer
		' Checks set in code (the load's and this handler's own) raise AfterCheck again here; only
		' the user's ticks are handled, once, or the flips below would recurse without end.
		Static busy As Boolean
		If busy Or e.Action = TreeViewAction.Unknown Then Exit Sub
		busy = True
		If IsNothing(e.Node.Parent) Then
			parentIndex = -1
		Else
			parentIndex = e.Node.Parent.Index
		End If
		' The top node is the first root whose text starts with the localized all-accounts label;
		' its text also carries the sums, so only the prefix is matched.
		For Each t As TreeNode In RpAcc11.Nodes
			If t.Text Like GetControlText("FrmMain", "AccBalAllAccs", CurrentLang) + "*" Then
				topAcc = t
				Exit For
			End If
		Next
		' A tick on any node whose parent index differs from the top node's index is undone at
		' once, so root nodes other than the top one can't be ticked by the user.
		If parentIndex <> topAcc.Index And e.Node IsNot topAcc Then
			If Not e.Node.Checked Then
				e.Node.Checked = True
			Else
				e.Node.Checked = False
			End If
		End If
		' The details entry is forced unticked whatever the user did.
		If e.Node.Text = GetControlText("FrmMain", "AccRevDetails", CurrentLang) Then
			e.Node.Checked = False
		End If
		' check ends True only when every child of the top node is ticked; with no children it
		' stays False.
		For Each t As TreeNode In topAcc.Nodes
			If Not t.Checked Then
				check = False
				Exit For
			Else
				check = True
			End If
		Next
		' Ticking the top node ticks all children and sums all of arrB, e.g. balances 10 and 5
		' give Period 15; unticking clears every child and zeroes both sums.
		If e.Node Is topAcc Then
			If topAcc.Checked Then
				For Each t As TreeNode In topAcc.Nodes
					t.Checked = True
				Next
				Total = 0 : Me.Period = 0
				For i As Integer = 0 To UBound(arrB)
					Total += arrB(i).totalBalance
					Me.Period += arrB(i).Balance
				Next
			Else
				Total = 0 : Me.Period = 0
				For Each t As TreeNode In topAcc.Nodes
					t.Checked = False
				Next
			End If
			If Not Me.HideTotalSdo Then
				topAcc.Text = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang) & Me.Period & " (" & Total & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)
			Else
				topAcc.Text = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang) & Me.Period
			End If
		Else
			' The top node's tick mirrors whether all its children are ticked.
			topAcc.Checked = check
			If e.Node.Parent Is topAcc Then
				If Not e.Node.Checked Then
					' Only direct children of the top node change the sums: unticking the child
					' with balance 5 from Period 15 leaves 10.
					Total -= arrB(e.Node.Index).totalBalance
					Me.Period -= arrB(e.Node.Index).Balance
				Else
					Total += arrB(e.Node.Index).totalBalance
					Me.Period += arrB(e.Node.Index).Balance
				End If
				' A child's own sub-nodes follow its tick, so a branch is always all on or all
				' off.
				For Each t As TreeNode In e.Node.Nodes
					t.Checked = e.Node.Checked
				Next
				If Not Me.HideTotalSdo Then
					topAcc.Text = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang) & Me.Period & " (" & Total & GetControlText("FrmMain", "AccRevTotal1", CurrentLang)
				Else
					topAcc.Text = GetControlText("FrmMain", "AccBalAllAccs", CurrentLang) & Me.Period
				End If
			End If
		End If
		busy = False
	End Sub

#Region "Budgets"

	Private Sub Create_RP_Budgets()
		Me.pWork.BackColor = System.Drawing.Color.Silver
		Me.StDteLab = New System.Windows.Forms.Label
		Me.StDteLab.Bounds = New System.Drawing.Rectangle(0, 5, 30, 15)
		Me.StDteLab.Text = GetControlText("FrmMain", "StDteLab", CurrentLang)
		Me.StDteLab.Font = New Font("Microsoft Sans Serif", 7.25!, FontStyle.Bold)
		Me.StDteLab.Parent = Me.pWork
		Me.lblStDate = New System.Windows.Forms.Label
		Me.lblStDate.Text = "lblStDate"
		Me.lblStDate.Bounds = New System.Drawing.Rectangle(30, 0, 80, 20)
		Me.lblStDate.Parent = Me.pWork

		' The placeholder label only supplies the picker's location and size, and it is removed
		' once the picker takes its place.
		Me.pickStAR = New DalneRio.DateTimePickerControl.DateTimePicker
		Me.pickStAR.Location = Me.lblStDate.Location
		Me.pickStAR.Size = Me.lblStDate.Size
		Me.pickStAR.Value = StartDate
		Me.pickStAR.ForeColor = Color.DarkGreen
		Me.pickStAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Short
		Me.lblStDate.Parent.Controls.Add(Me.pickStAR)
		Me.lblStDate.Parent.Controls.Remove(Me.lblStDate)

		Me.EndDteLab = New System.Windows.Forms.Label
		Me.EndDteLab.Bounds = New System.Drawing.Rectangle(110, 5, 20, 15)
		Me.EndDteLab.Font = New Font("Microsoft Sans Serif", 7.25!, FontStyle.Bold)
		Me.EndDteLab.Text = GetControlText("FrmMain", "EndDteLab", CurrentLang)
		Me.EndDteLab.Parent = Me.pWork
		Me.lblEndDate = New System.Windows.Forms.Label
		Me.lblEndDate.Text = "lblEndDate"
		Me.lblEndDate.Bounds = New System.Drawing.Rectangle(130, 0, 78, 20)
		Me.lblEndDate.Parent = Me.pWork

		Me.pickEnAR = New DalneRio.DateTimePickerControl.DateTimePicker
		Me.pickEnAR.Location = Me.lblEndDate.Location
		Me.pickEnAR.Size = Me.lblEndDate.Size
		Me.pickEnAR.Value = EndDate
		Me.pickEnAR.ForeColor = Color.DarkGreen
		Me.pickEnAR.Format = DalneRio.DateTimePickerControl.DateTimePickerFormat.Short
		Me.lblEndDate.Parent.Controls.Add(Me.pickEnAR)
		Me.lblEndDate.Parent.Controls.Remove(Me.lblEndDate)


		Me.BtnBudRefresh = New AdvancedButton
		Me.BtnBudRefresh.Bounds = New System.Drawing.Rectangle(208, 0, 16, 20)
		' Resource names carry the EvtaVan prefix, and asm must be set before this runs.
		Me.BtnBudRefresh.Icon = New System.Drawing.Bitmap(asm.GetManifestResourceStream("EvtaVan.Refresh.gif"))
		Me.BtnBudRefresh.IconOn = New System.Drawing.Bitmap(asm.GetManifestResourceStream("EvtaVan.RefreshOn.gif"))
		Me.BtnBudRefresh.Parent = Me.pWork

		Me.BtnRepOpt = New AdvancedButton
		Me.BtnRepOpt.Bounds = New System.Drawing.Rectangle(224, 0, 16, 20)
		Me.BtnRepOpt.Icon = New System.Drawing.Bitmap(asm.GetManifestResourceStream("EvtaVan.Repopt.gif"))
		Me.BtnRepOpt.IconOn = New System.Drawing.Bitmap(asm.GetManifestResourceStream("EvtaVan.RepoptOn.gif"))
		Me.BtnRepOpt.Parent = Me.pWork


		Me.RpAcc11 = New System.Windows.Forms.TreeView
		Me.RpAcc11.Bounds = New System.Drawing.Rectangle(0, 20, 240, 193)
		Me.RpAcc11.BackColor = Color.SlateBlue
		Me.RpAcc11.ImageList = Me.IML
		Me.RpAcc11.Parent = Me.pWork
	End Sub

	Private Sub BtnBudRefresh_Click() Handles BtnBudRefresh.Click
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


		' The pickers are read only here, so date changes have no effect until refresh is pressed;
		' Create_RP_Budgets must have run first so the pickers exist.
		StartDate = pickStAR.Value
		EndDate = pickEnAR.Value
		Me.RP_Budgets_Load(Me.ShowTransactions)

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

	End Sub

#End Region

End Class
