Option Strict Off
Option Explicit On
'-------------------------------------------------------------------------------
'*******************************************************************************
'
'   FrmTarifsOrg.vb
'
' Description :
'   Insurance rates per usage duration and organisation, read by the split of
'   the insurances per organisation
'
'-------------------------------------------------------------------------------
'*******************************************************************************
Friend Class FrmTarifsOrg
	Inherits System.Windows.Forms.Form

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FrmTarifsOrg
	Public Shared ReadOnly Property DefInstance() As FrmTarifsOrg
		Get
			' A disposed form cannot be reused, so a fresh one replaces it on the next DefInstance
			' access.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_vb6FormDefInstance = New FrmTarifsOrg()
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
	End Property
#End Region

	''' <summary>
	''' Adds one row per stored rate, in the order FindFirst/FindNext return them. Column 0 is the
	''' duration, columns 1 to 3 are the child rates and columns 4 to 6 are the adult rates.
	''' CMDVAlider_Click reads the cells back by these same indexes.
	''' </summary>
	Private Sub FrmTarifsOrg_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Rate As New GSTATE.GASSU
		Dim Found As Boolean = GSTATEGSGLobal_definst.GSTA.FindFirstInsuranceRate(Rate)
		While Found
			Grid.Rows.Add(Rate.duree, Rate.CLUBEnfant.Value, Rate.STGMEnfant.Value, Rate.SNTFEnfant.Value, Rate.CLUBAdulte.Value, Rate.STGMAdulte.Value, Rate.SNTFAdulte.Value)
			Found = GSTATEGSGLobal_definst.GSTA.FindNextInsuranceRate(Rate)
		End While
	End Sub

	''' <summary>
	''' Deletes all stored rates, then adds one rate per grid row. The first failure sets OK to
	''' False, and the If then skips every remaining row. The error is displayed and the form stays
	''' open, so the entries can be corrected and validated again.
	''' </summary>
	Private Sub CMDVAlider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDVAlider.Click
		Dim Rate As GSTATE.GASSU
		Dim OK As Boolean = GSTATEGSGLobal_definst.GSTA.DeleteAllInsuranceRate(True)
		For Each Row As System.Windows.Forms.DataGridViewRow In Grid.Rows
			' Skips the grid's empty new-row placeholder.
			If OK And Not Row.IsNewRow Then
				Rate = New GSTATE.GASSU
				' The duration is stored as a Short, so the value in the first cell must convert
				' to a whole number in the Short range.
				Rate.duree = CShort(Row.Cells(0).Value)
				Rate.CLUBEnfant.Value = CDbl(Row.Cells(1).Value)
				Rate.STGMEnfant.Value = CDbl(Row.Cells(2).Value)
				Rate.SNTFEnfant.Value = CDbl(Row.Cells(3).Value)
				Rate.CLUBAdulte.Value = CDbl(Row.Cells(4).Value)
				Rate.STGMAdulte.Value = CDbl(Row.Cells(5).Value)
				Rate.SNTFAdulte.Value = CDbl(Row.Cells(6).Value)
				OK = GSTATEGSGLobal_definst.GSTA.AddnewInsuranceRate(Rate, True)
			End If
		Next
		' OK is False when either the delete or one of the adds failed.
		If Not OK Then
			GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "")
			Exit Sub
		End If
		Me.Close()
	End Sub

	Private Sub CMDQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDQuit.Click
		Me.Close()
	End Sub
End Class
