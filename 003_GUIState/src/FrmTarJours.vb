Option Strict Off
Option Explicit On
'-------------------------------------------------------------------------------
'*******************************************************************************
'
'   FrmTarJours.vb
'
' Description :
'   Values of an insured and of a non-insured day per price group, read by the
'   journal of the insured days
'
'-------------------------------------------------------------------------------
'*******************************************************************************
Friend Class FrmTarJours
	Inherits System.Windows.Forms.Form

#Region "Upgrade Support "
	''' <summary>
	''' Holds the one instance that DefInstance hands out; a new form is built once this one has
	''' been disposed.
	''' </summary>
	Private Shared m_vb6FormDefInstance As FrmTarJours
	Public Shared ReadOnly Property DefInstance() As FrmTarJours
		Get
			' A closed and disposed form cannot be shown again, so IsDisposed makes DefInstance
			' build a fresh form instead of returning the dead one.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_vb6FormDefInstance = New FrmTarJours()
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
	End Property
#End Region

	''' <summary>
	''' Adds one grid row per stored value, in the order FindFirst/FindNext return them. The columns
	''' are code, insured value and non-insured value, and CMDVAlider_Click reads them back by index
	''' 0, 1 and 2, so their order must not change.
	''' </summary>
	Private Sub FrmTarJours_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Value As New GSTATE.GValJourAss
		' The same Value object is reused and refilled by each FindNext, so its three values are
		' taken at each Rows.Add, before the next find.
		Dim Found As Boolean = GSTATEGSGLobal_definst.GSTA.FindFirstValForInsDay(Value)
		While Found
			Grid.Rows.Add(Value.PriceGroup_Code.Value, Value.ValAss.Value, Value.ValSansAss.Value)
			Found = GSTATEGSGLobal_definst.GSTA.FindNextValForInsDay(Value)
		End While
	End Sub

	''' <summary>
	''' Replaces the whole table: every stored value is deleted first, then each grid row is added
	''' again. OK turns False at the first failing step, and every later row is skipped. On failure
	''' the error is shown and the form stays open with the grid unchanged.
	''' </summary>
	Private Sub CMDVAlider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDVAlider.Click
		Dim Value As GSTATE.GValJourAss
		Dim OK As Boolean = GSTATEGSGLobal_definst.GSTA.DeleteAllValForInsDay(True)
		For Each Row As System.Windows.Forms.DataGridViewRow In Grid.Rows
			' The placeholder row at the bottom of an editable grid holds no entry and is skipped.
			If OK And Not Row.IsNewRow Then
				Value = New GSTATE.GValJourAss
				Value.PriceGroup_Code.Value = Trim(CStr(Row.Cells(0).Value))
				Value.ValAss.Value = CDbl(Row.Cells(1).Value)
				Value.ValSansAss.Value = CDbl(Row.Cells(2).Value)
				OK = GSTATEGSGLobal_definst.GSTA.AddnewValForInsDay(Value, True)
			End If
		Next
		If Not OK Then
			GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "")
			Exit Sub
		End If
		Me.Close()
	End Sub

	''' <summary>
	''' Closes without writing, so the stored values stay as they were.
	''' </summary>
	Private Sub CMDQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDQuit.Click
		Me.Close()
	End Sub
End Class
