' Login dialog that lets the user pick a company from a SQL-filled list, checks the user code and
' password, and prepares the session. On load it centres itself, clears the shared continue flag,
' loads caption texts and the company list, and locks the list when there is only one company. OK
' looks up the company, connects the cashier, checks a permission, and then initialises the
' accounting side. Only full success sets the continue flag before closing, and the Closed handler
' reads that flag to decide whether to keep or drop the shared UI object.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmConnect
	Inherits System.Windows.Forms.Form
	Private MyForm As New GUI.GForm
	''' <summary>
	''' Indexes passed with group 2 to the message lookup in LoadMessage, one per caption.
	''' </summary>
	Private Enum ELabel
		ETitle = 0
		ELOK = 1
		ELCancel = 2
		ELlblPassword = 3
		ELlblUserCode = 4
		ELlblCompanyCode = 5
		ELFraUser = 6
		ELe1 = 7
	End Enum
    Private e1 As String
    ''' <summary>
    ''' Count of failed login attempts in this dialog, reset to zero on load.
    ''' </summary>
    Private i As Integer
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Close()
	End Sub
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim mstrUserCode As GBasic.GBString = New GBasic.GBString
        Dim mstrPassword As GBasic.GBString = New GBasic.GBString
        Dim mMsg As GUI.GMessageBox = New GUI.GMessageBox
        Dim MyCompany As GData.GCompany = New GData.GCompany
        Dim MyCash As GData.GCashDesk = New GData.GCashDesk
        Dim OK As Boolean = True
        ' The chosen company code is written into the shared UI state before the lookup, so it
        ' stays set even if login fails.
        GGlobal.UI.Company.Code.Value = GComboExp.BoundText
        mstrUserCode.Value = mskUserCode.Text
        mstrPassword.Value = mskPassword.Text
        OK = UpgradeSupport.GDataGDGlobal_definst.GD.FindCompany(GGlobal.UI.Company.Code, MyCompany)
        If OK Then OK = UpgradeSupport.GDataGDGlobal_definst.GD.Connect(GGlobal.UI.Company.Code, mstrUserCode, mstrPassword, False, GGlobal.UI.Cashier, MyCash)
        If OK Then
            ' A user who connects but lacks this right counts as a failed attempt, the same as a
            ' wrong password.
            OK = GGlobal.UI.Cashier.Allow("SDeviceConfiguration")
        End If
        If Not OK Then
            ' Since i starts at 0, failures 1 to 3 return focus to the user code box and the
            ' fourth ends the whole program.
            i = i + 1
            If i > 3 Then
                End
            End If
            mskUserCode.Focus()
            Exit Sub
        End If
        ' Reached only after login passed; a failure here shows the data error and returns without
        ' touching the attempt counter.
        If OK Then OK = UpgradeSupport.GAccountGAGlobal_definst.GA.Init(GGlobal.UI.Company.Code)
        If Not OK Then
            GUI.GErrorMessage.Display(UpgradeSupport.GDataGDGlobal_definst.GD.Error, True, "")
            Exit Sub
        End If

        ' Set last so that the Closed handler keeps the UI session only when every step passed.
        GGlobal.mContinue = True
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Close()
    End Sub
    Private Sub frmConnect_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        On Error Resume Next
        ' An empty bound text means no company is chosen yet, so focus goes to the list first.
        If GComboExp.BoundText = "" Then
            GComboExp.Focus()
        Else
            mskUserCode.Focus()
        End If
    End Sub
    Private Sub frmConnect_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        i = 0
        MyForm.Frm = Me
        MyForm.CenterScreen()
        GGlobal.mContinue = False
        LoadMessage()
        LoadCombo()
        ' With exactly one company, it is preselected and the list is disabled.
        If UpgradeSupport.GDataGDGlobal_definst.GD.NumberOfCompany = 1 Then
            GComboExp.BoundText = UpgradeSupport.GDataGDGlobal_definst.GD.CompanyCode.Value
            GComboExp.GEnabled = False
        End If
    End Sub
    Private Sub frmConnect_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        If GGlobal.mContinue = True Then
            GComboExp.GConnectClose()
        Else
            ' Cancel or an unfinished login drops the shared UI object.
            GGlobal.UI = Nothing
        End If
        On Error Resume Next
        On Error GoTo 0
        MyForm = Nothing
    End Sub
    Private Sub LoadMessage()
        Me.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ETitle))
        cmdOK.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELOK))
        cmdCancel.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELCancel))
        lblPassword.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELlblPassword))
        lblUserCode.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELlblUserCode))
        lblCompanyCode.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELlblCompanyCode))
        fraUser.Text = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELFraUser))
        e1 = GGlobal.MMessage.FindMessage(2, CInt(ELabel.ELe1))

    End Sub
    Private Sub LoadCombo()
        Dim SQL As String
        ' CCode is the trimmed code used for binding, and CodeLabel shows the code and name
        ' together in the list.
        SQL = " Select trim(Code) as CCode,Code+' '+Name As CodeLabel"
        SQL = SQL & " from Company "
        SQL = SQL & " order by Code,Name"
        GComboExp.DSN = UpgradeSupport.GDataGDGlobal_definst.GD.DSN
        GComboExp.SQL = SQL
        GComboExp.BoundColumn = "CCode"
        GComboExp.ListField = "CodeLabel"
    End Sub
End Class
