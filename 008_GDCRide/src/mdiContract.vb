' An MDI child form that edits one ride contract: its code and label, its invoice mode, the
' customer price groups linked to it (one of which may be checked as privileged), and a grid that
' maps price groups to RPriceGroup values. ShowMe must run first. It binds the contract, registers
' the form in the parent's MDIs collection, loads the invoice-mode combo, the RPriceGroup choices,
' the grid array X and both price-group lists, and then shows the form. Every edit sets Modify and
' calls UpdateContext, which enables OK only while the form's rules hold. cmdOK writes the
' contract, its price-group links and the grid's link rows inside one database transaction. The
' add and delete buttons keep X in step with lstPGCustomer.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class mdiContract
	Inherits System.Windows.Forms.Form
	Private Contract As GContract ' The contract
	''' <summary>
	''' Passed to IsUpdateAllowed in ShowMe, which decides AllowUpd.
	''' </summary>
	Private Cashier As GData.GCashier
	Private Modify As Boolean ' The contract has been modified
	Private GCreate As Boolean ' Create a contract
	Private AllowUpd As Boolean ' User can update the contract
	Private Title As String ' Title of the form
	''' <summary>
	''' Indexes into SSTab1.TabPages, used when the tab captions are set.
	''' </summary>
	Private Const TAB_SALE As Short = 0
	Private Const TAB_INVOICE As Short = 1
	''' <summary>
	''' Key under which this form is stored in the parent's MDIs collection. The closing handler
	''' removes the form under the same key.
	''' </summary>
	Private MDIKey As Integer 
	''' <summary>
	''' Form shown modally when this form closes, if no other form of this type is still open.
	''' </summary>
	Private frmList As System.Windows.Forms.Form
	Private frmMain As System.Windows.Forms.Form
	Private MyCompany As GData.GCompany
	''' <summary>
	''' Message ids looked up in message group 3 by GetMessage. Numbering starts at 1, so
	''' ElblInvByDay is 11 and ElblInvByTicket is 12, the same ids LoadCmbInvoiceMode passes to
	''' FindMessage.
	''' </summary>
	Private Enum ELabel
		ELblPG = 1
		ElblPGCustomer
		ETAB_SALE
		ETAB_INVOICE
		ElblRPriceGroup
		ElblIPriceGroup
		ElblIPGCode
		ElblIPGCompany
		ElblUsed
		ElblRPGCode
		ElblInvByDay
		ElblInvByTicket
		ElblInvoiceMode
		EErrInvalidPGVal
	End Enum
	''' <summary>
	''' Column indexes shared by X and TDBGrid1. CRPGCOMPANY is the last column, so each Redim of X
	''' spans columns 0 to 4.
	''' </summary>
	Private Const CIPGCODE As Short = 0
	Private Const CIPGCOMPANY As Short = 1
	Private Const CUSED As Short = 2
	Private Const CRPGCODE As Short = 3
	Private Const CRPGCOMPANY As Short = 4
	''' <summary>
	''' Row-per-price-group array bound to TDBGrid1. It is rebuilt by InitXArray, grown by cmdAddPG,
	''' shrunk by cmdDeletePG and written back by AfterColUpdate.
	''' </summary>
	Private X As New GUI.GXArray
	''' <summary>
	''' Selectable RPriceGroup items. It must be loaded before InitXArray, which looks up labels in
	''' it.
	''' </summary>
	Private RPGList As GBasic.GItemList
	''' <summary>
	''' Returns an empty string while no contract is bound.
	''' </summary>
	Public ReadOnly Property ContractCode() As String
		Get
			If Contract Is Nothing = False Then
				ContractCode = Contract.Code.Value
			Else
				ContractCode = ""
			End If
		End Get
	End Property
	Public ReadOnly Property ContractCompanyCode() As String
		Get
			If Contract Is Nothing = False Then
				ContractCompanyCode = Contract.CompanyCode.Value
			Else
				ContractCompanyCode = ""
			End If
		End Get
	End Property
	''' <summary>
	''' Rebuilds X from the database and binds it to the grid, one row per price group of the
	''' contract.
	''' </summary>
	Private Sub InitXArray()
		Dim SQL, IPGCode As String
		Dim Co As New GBasic.GBString
		Dim Cnt As Integer
		Dim rs As GBasic.GMDBResultSet = Nothing
        Dim Res As Boolean
		Dim item As GBasic.GItem
		Dim Index As Integer
		
		X = New GUI.GXArray
		' The union returns linked price groups with PGUsed 1 and their RPriceGroup, plus the
		' contract's other price groups with PGUsed 0 and NULL RPriceGroup columns. The NOT IN
		' subquery keeps a price group from appearing twice.
		SQL = "SELECT IPriceGroup_Code as IPGCode,IPriceGroup_CompanyCode as IPGCompany,1 as PGUsed,"
		SQL = SQL & "RPriceGroup_Code as RPGCode,RPriceGroup_CompanyCode as RPGCompany"
		SQL = SQL & " FROM ContractPriceGroupLink WHERE CompanyCode" & Contract.CompanyCode.VBtoSQLEgal
		SQL = SQL & " AND Contract_Code" & Contract.Code.VBtoSQLEgal
		SQL = SQL & " UNION SELECT  PriceGroup_Code,PriceGroup_CompanyCode,0, NULL,NULL"
		SQL = SQL & " FROM ContractPriceGroup"
		SQL = SQL & " WHERE ContractPriceGroup.CompanyCode" & Contract.CompanyCode.VBtoSQLEgal
		SQL = SQL & " AND ContractPriceGroup.Contract_Code" & Contract.Code.VBtoSQLEgal
		SQL = SQL & " AND PriceGroup_Code NOT IN (SELECT IPriceGroup_Code"
		SQL = SQL & " FROM ContractPriceGroupLink WHERE CompanyCode" & Contract.CompanyCode.VBtoSQLEgal
		SQL = SQL & " AND Contract_Code" & Contract.Code.VBtoSQLEgal
		SQL = SQL & ")"
		
		Res = GGlobal.MDB.ExecuteQueryWithResult(SQL, rs, Cnt)
		' Sizes X to exactly one row per result row, then reads the result set in step with the
		' row index, advancing once per row.
		X.Redim(0, Cnt - 1, CIPGCODE, CRPGCOMPANY)
		For Index = X.LowerBound(1) To X.UpperBound(1)
			
			Co.SQLToVB(rs.rdoColumns("IPGCode").Value)
			IPGCode = Co.Value
			Co.SQLToVB(rs.rdoColumns("IPGCompany").Value)
			X.Value(Index, CIPGCOMPANY) = Co.Value
			
			' Cnt is reused here as the search result. A positive index means the code was found,
			' and the item's label replaces the code, so the CIPGCODE column holds a display
			' label. cmdOK later splits that label to get the code back.
			Cnt = RPGList.SearchItem(IPGCode, Co.Value)
			If Cnt > 0 Then
				item = RPGList.Item(Cnt)
				IPGCode = item.Label
			End If
			X.Value(Index, CIPGCODE) = IPGCode
			X.Value(Index, CUSED) = rs.rdoColumns("PGUsed").Value
			
			' Only rows that have an RPriceGroup code fill the two RPG columns; unlinked rows keep
			' whatever Redim left there.
			Co.SQLToVB(rs.rdoColumns("RPGCode").Value)
			If Co.Value <> "" Then
				IPGCode = Co.Value
				Co.SQLToVB(rs.rdoColumns("RPGCompany").Value)
				X.Value(Index, CRPGCOMPANY) = Co.Value
				' Stored as "code|company", for example "A1|01". This matches the ValueItem values
				' built by LoadGcmbRPriceGroup, so the grid combo shows the label.
				X.Value(Index, CRPGCODE) = IPGCode & "|" & Co.Value
			End If
			rs.MoveNext()
		Next 
		X.BindToGrid(TDBGrid1)
		TDBGrid1.Refresh()
	End Sub
	''' <summary>
	''' Entry point that binds the form to a contract and shows it maximized as an MDI child of
	''' frmMain.
	''' </summary>
	Public Sub ShowMe(ByRef pContract As GContract, ByRef frmMain As System.Windows.Forms.Form, ByRef frmList As System.Windows.Forms.Form, ByRef pCashier As GData.GCashier, ByRef GCreateFrom As Boolean, Company As GData.GCompany)
		Dim Cont As GBasic.GCollectionGCodeAndCompany
		
		Me.frmList = frmList
		Me.frmMain = frmMain
		Me.MdiParent = frmMain
        MyCompany = Company
		
		' The parent is accessed late-bound (Option Strict Off). Its current MDIKey becomes this
		' form's key, and incrementing it gives the next form a different key.
		MDIKey = Trim(Str(CObj(frmMain).MDIKey))
		CObj(frmMain).MDIs.Add(Me, MDIKey)
		CObj(frmMain).MDIKey = MDIKey + 1
		
		Contract = pContract
		Cashier = pCashier
		
		' Create mode applies when the contract has no code yet or when GCreateFrom asks for a
		' copy.
		GCreate = (Contract.Code.Value = "") Or GCreateFrom
		AllowUpd = GGlobal.GDCRI.IsUpdateAllowed(Cashier)
		Title = GGlobal.GDCRI.GetContractTypeName() & " - "
		' Always True, so the later company test depends only on the company codes.
		Dim MyContract As Boolean = True

        ' Order matters here: RPGList must exist before InitXArray translates codes into labels.
        LoadCmbInvoiceMode()
        LoadGcmbRPriceGroup()

        InitXArray()
		TDBGrid1.Columns.Item(CUSED).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
		TDBGrid1.Columns.Item(CRPGCODE).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
		TDBGrid1.Splits(0).DisplayColumns.Item(CIPGCODE).Width = VB6.TwipsToPixelsX(4500)
		TDBGrid1.Splits(0).DisplayColumns.Item(CUSED).Width = VB6.TwipsToPixelsX(1200)
		TDBGrid1.Splits(0).DisplayColumns.Item(CUSED).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
		TDBGrid1.Splits(0).DisplayColumns.Item(CRPGCOMPANY).Visible = False
		TDBGrid1.Splits(0).DisplayColumns.Item(CIPGCOMPANY).Visible = False

        ' Preselecting the invoice mode raises SelectedIndexChanged, which sets Modify. This is
        ' one reason Modify is reset at the end of ShowMe.
        Dim i As GBasic.GItem
        For Each i In cmbInvoiceMode.Items
            If i.Code = Contract.InvoiceMode Then
                cmbInvoiceMode.SelectedItem = i
            End If
        Next

		' In create mode the code is typed in mskCode, and the title gets the translated copy or
		' new-row message.
		If GCreate Then
			lblCodeValue.Visible = False
			Title = Title & GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(IIf(GCreateFrom, GUI.GDeclaration.EGGUIDglobalMessages.EM_GRID_COPY_ROW, GUI.GDeclaration.EGGUIDglobalMessages.EM_GRID_NEW_ROW))) & " "
			lblCompanyCode.Visible = False
			lblCompanyCodeValue.Visible = False
		Else 
			mskCode.Visible = False
			lblCodeValue.Text = Contract.Code.Value
			mskLabel.Text = Contract.Label.Value
			mskCode.Text = Contract.Code.Value
			' A contract owned by another company is shown with its company code and with editing
			' controls disabled. UpdateContext also keeps OK disabled for such a contract.
			If MyContract And (MyCompany.Code.Value <> Contract.CompanyCode.Value) Then 
				mskLabel.GEnabled = False
				lstPG.Enabled = False
				lstPG.BackColor = System.Drawing.SystemColors.Control
				lstPGCustomer.Enabled = False
				lstPGCustomer.BackColor = System.Drawing.SystemColors.Control
				cmdAddPG.Enabled = False
				cmdDeletePG.Enabled = False
				lblCompanyCode.Visible = True
				lblCompanyCodeValue.Visible = True
				lblCompanyCodeValue.Text = Contract.CompanyCode.Value
                cmbInvoiceMode.Enabled = False
            Else
                lblCompanyCode.Visible = False
                lblCompanyCodeValue.Visible = False
            End If
        End If
		' One list of the contract's price groups feeds both loaders. The customer list is limited
		' to these codes and the available list excludes them, so each price group appears in only
		' one list.
		Cont = MakeLstPGCustomerList()
		LoadLstPGCustomer(Cont)
		LoadLstPG(Cont)
		LoadMessage()
		UpdateContext()
		' Cleared after loading, because setting control values above can raise change handlers
		' that set Modify.
		Modify = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.Show()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
		GGlobal.MHelp.DisplayTopic(Me.Handle.ToInt32, "GUIData_RideContract.htm")
	End Sub
	''' <summary>
	''' When nothing was modified, Res stays True and the form just closes.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim LDCode As New GBasic.GBString
		Dim LDCOmpany As New GBasic.GBString
		Dim PGCode, PGCompany, NewPGCode As String
		Dim Co As GBasic.GItem
		Dim Ind As Short
		Dim Res As Boolean
		Dim LDPG As GData.GPriceGroup
		Dim PGLink As GContractPriceGroupLink
		Dim SplitPGLabel() As String
		Dim i As GBasic.GItem
         
		PGCode = ""
		PGCompany = ""
		NewPGCode = ""
		i = New GBasic.GItem
		Res = True
		If Modify Then
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Finds the checked customer price group. If none is checked, the privileged group
            ' fields are saved as empty strings.
            Ind = GUIGUIGlobal_definst.GU.ExclusiveCheckList.FindSelectedItem(lstPGCustomer)
            If Ind >= 0 Then
                i = lstPGCustomer.Items.Item(Ind)
                PGCode = i.Code
                PGCompany = i.Suffix
            End If
            ' Everything from here to EndTransaction commits or rolls back together, depending on
            ' the final Res.
            GGlobal.MDB.BeginTransaction()
            Contract.Label.Value = mskLabel.Text
            Contract.PrivilegedPriceGroup.Value = PGCode
            Contract.PriceGroup_CompanyCode.Value = PGCompany
            ' UpdateContext requires non-empty combo text before OK is enabled.
            Dim InvItem As GBasic.GItem = cmbInvoiceMode.SelectedItem
            Contract.InvoiceMode = InvItem.Code
            ' A new contract takes the typed code and the current company; an existing one is
            ' updated in place.
            If GCreate Then
                Contract.Code.Value = mskCode.Text
			Contract.CompanyCode.Value = MyCompany.Code.Value
			Res = Contract.AddNew(False)
		Else 
				Res = Contract.Update(False)
			End If
			If Res Then 
				' The price-group links are replaced as a whole: all are deleted, then each listed
				' group is re-added. The first failed lookup or insert stops the loop with Res
				' False.
				Res = Contract.DeleteAllPG(False)
				If Res Then 
					For Ind = 0 To lstPGCustomer.Items.Count - 1
						LDPG = New GData.GPriceGroup
						Co = lstPGCustomer.Items.Item(Ind)
						LDCode.Value = Co.Code
						LDCOmpany.Value = Co.Suffix
						Res = GDataGDGlobal_definst.GD.FindPriceGroup(LDCOmpany, LDCode, LDPG)
						If Res = True Then 
							Res = Contract.AddLinkPG(LDPG.CompanyCode, LDPG.Code, False)
						End If
						If Not Res Then Exit For
					Next 
				End If
			End If
			If Res = True Then 
				' Each grid row marked Used becomes a ContractPriceGroupLink row for this
				' contract.
				For Ind = X.LowerBound(1) To X.UpperBound(1)
					If X.Value(Ind, CUSED) Then 
						PGLink = New GContractPriceGroupLink
						PGLink.CompanyCode.Value = Contract.CompanyCode.Value
						PGLink.ContractCode.Value = Contract.Code.Value
						PGLink.IPriceGroup_CompanyCode.Value = CStr(X.Value(Ind, CIPGCOMPANY))
						NewPGCode = CStr(X.Value(Ind, CIPGCODE))
                        ' The CIPGCODE column holds a label, so the code is taken as the text
                        ' before the first "-" or the first space, depending on the company's
                        ' configuration. For example, "P10 Adults" split on spaces gives "P10".
                        If MyCompany.IsOtherConfigSuppliers() Then
                            SplitPGLabel = NewPGCode.Split("-"c)
                        Else
                            SplitPGLabel = NewPGCode.Split(" "c)
                        End If
                        PGLink.IPriceGroup_Code.Value = SplitPGLabel(0)
                        ' The RPG value "code|company" splits into the code at index 0 and the
                        ' company at index 1.
                        NewPGCode = CStr(X.Value(Ind, CRPGCODE))
						SplitPGLabel = NewPGCode.Split("|"c)
						PGLink.RPriceGroup_CompanyCode.Value = SplitPGLabel(1)
						PGLink.RPriceGroup_Code.Value = SplitPGLabel(0)
						Res = PGLink.AddNew(False)
						If Not Res Then Exit For
					End If
				Next 
			End If
            ' Commits when every step succeeded and rolls back otherwise.
            GGlobal.MDB.EndTransaction(Res)
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
		' On failure the error is shown and the form stays open with its edits.
		If Res Then 
			Modify = False
			Me.Close()
		Else 
			GUI.GErrorMessage.Display(GDataGDGlobal_definst.GD.Error, True, "")
		End If
	End Sub
	''' <summary>
	''' Rejects the data when a used grid row's RPriceGroup is also one of the contract's customer
	''' price groups. Both sides are keyed as "company-code". For example, the RPG value "A1|01"
	''' becomes "01-A1" and matches a list item with Suffix "01" and Code "A1".
	''' </summary>
	Private Function AreDataValid() As Boolean
		Dim Ind, i As Integer
		Dim Co As GBasic.GItem = New GBasic.GItem
		Dim HashPG As New Hashtable
		Dim ColKeyVal() As String

		For i = 0 To lstPGCustomer.Items.Count - 1
			Co = lstPGCustomer.Items.Item(i)
			HashPG.Add(Co.Suffix & "-" & Co.Code, Co)

		Next
		For Ind = X.LowerBound(1) To X.UpperBound(1)
			If X.Value(Ind, CUSED) Then
				If X.Value(Ind, CIPGCODE) <> "" Then
					ColKeyVal = X.Value(Ind, CRPGCODE).Split("|"c)
					If ColKeyVal.Length = 2 Then
						If HashPG.ContainsKey(ColKeyVal(1) & "-" & ColKeyVal(0)) Then
							' Shows the conflicting key in the message and returns at the first
							' conflict found.
							GBasicGBGlobal_definst.GB.Error.InitWithString(GetMessage(mdiContract.ELabel.EErrInvalidPGVal), GBasic.GDeclaration.EErrorLevel.InfoError, "", "", ColKeyVal(1) & "-" & ColKeyVal(0), "", 0, "")
                            GUI.GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error, True, "")
                            Return False
						End If
					End If
				End If
			End If
		Next
		Return True
	End Function
	Private Sub mdiContract_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Modify = False
	End Sub
	''' <summary>
	''' All of this form's texts come from message group 3.
	''' </summary>
	Private Function GetMessage(ByVal code As ELabel) As String
		GetMessage = GGlobal.MMessage.FindMessage(3, code)
	End Function
	''' <summary>
	''' Sets the translated captions. The title is Title plus the contract code, with a read-only
	''' note when updates are not allowed.
	''' </summary>
	Private Sub LoadMessage()
		Dim T As GUI.GTranslator
		
		Me.Text = Title & Contract.Code.Value
		If AllowUpd = False Then Me.Text = Me.Text & " " & GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EM_RIDE_READONLY)
		
		T = GUIGUIGlobal_definst.GU.Translator
		cmdHelp.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.B_HELP)
		cmdOK.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.B_OK)
		cmdCancel.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.B_CANCEL)
		lblLabel.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.L_LABEL)
		fraId.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.L_GROUPID)
		lblCode.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.L_CODE)
		lblCompanyCode.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.L_COMPANYCODE)
		lblLabel.Text = T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.L_LABEL)

		ToolTip1.SetToolTip(cmdAddPG, T.GetCleanMessage((T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.TT_ADD_CODE))))
		ToolTip1.SetToolTip(cmdDeletePG, T.GetCleanMessage((T.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.TT_REMOVE_CODE))))
		T = Nothing

		lblPG.Text = GetMessage(mdiContract.ELabel.ELblPG)
		lblPGCustomer.Text = GetMessage(mdiContract.ELabel.ElblPGCustomer)

		SSTab1.TabPages(TAB_SALE).Text = GetMessage(mdiContract.ELabel.ETAB_SALE)
		SSTab1.TabPages(TAB_INVOICE).Text = GetMessage(mdiContract.ELabel.ETAB_INVOICE)

		TDBGrid1.Columns.Item(CIPGCODE).Caption = GetMessage(mdiContract.ELabel.ElblIPGCode)
		TDBGrid1.Columns.Item(CIPGCOMPANY).Caption = GetMessage(mdiContract.ELabel.ElblIPGCompany)
		TDBGrid1.Columns.Item(CUSED).Caption = GetMessage(mdiContract.ELabel.ElblUsed)
		TDBGrid1.Columns.Item(CRPGCODE).Caption = GetMessage(mdiContract.ELabel.ElblRPGCode)

		lblInvoiceMode.Text = GetMessage(mdiContract.ELabel.ElblInvoiceMode)
	End Sub
	''' <summary>
	''' Enables OK only when updates are allowed, code and label are non-blank, at least one grid
	''' row is used, every used row has a non-DBNull RPriceGroup, an invoice mode is chosen and
	''' AreDataValid passes.
	''' </summary>
	Private Sub UpdateContext()
		Dim OK As Boolean
		Dim NbIPG As Short
		Dim Ind As Integer
		
		NbIPG = 0
		OK = AllowUpd
		OK = OK And GUIGUIGlobal_definst.GU.IsFieldValid(Trim(mskCode.Text) <> "", lblCode)
		OK = OK And GUIGUIGlobal_definst.GU.IsFieldValid(Trim(mskLabel.Text) <> "", lblLabel)
		For Ind = X.LowerBound(1) To X.UpperBound(1)
			If X.Value(Ind, CUSED) Then
				OK = OK And (IsDBNull(X.Value(Ind, CRPGCODE)) = False)
				NbIPG = NbIPG + 1
			End If
		Next 
		OK = OK And (NbIPG > 0)
        OK = OK And (cmbInvoiceMode.Text <> "")
        ' AndAlso means AreDataValid, and the message it may show, runs only after every earlier
        ' check has passed.
        OK = OK AndAlso AreDataValid()

		' An existing contract owned by another company can never be saved from this form.
		If GCreate = False And Not MyCompany.Code.Value = Contract.CompanyCode.Value Then
			OK = False
		End If

		cmdOK.Enabled = OK
	End Sub
	Private Sub GcmbIPriceGroup_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Modify = True
		UpdateContext()
	End Sub
	Private Sub GcmbTicket_Change()
		Modify = True
		UpdateContext()
	End Sub
	Private Sub GcmbRPriceGroup_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Modify = True
		UpdateContext()
	End Sub
	''' <summary>
	''' Selecting a customer price group enables its removal.
	''' </summary>
	Private Sub lstPGCustomer_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPGCustomer.SelectedIndexChanged
		If lstPGCustomer.Items.Count > 0 Then
			cmdDeletePG.Enabled = True
		End If
	End Sub
	''' <summary>
	''' The static flag stops this handler from re-entering when MakeExclusiveNotMandatory changes
	''' check states on the same list.
	''' </summary>
	Private Sub lstPGCustomer_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lstPGCustomer.ItemCheck
		
		Static DontRun As Boolean
		
		If DontRun Then Exit Sub
		Modify = True
		DontRun = True
		GUIGUIGlobal_definst.GU.ExclusiveCheckList.MakeExclusiveNotMandatory(lstPGCustomer, eventArgs)
		DontRun = False
	End Sub
	
	Private Sub mskCode_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskCode.Change
		Modify = True
		UpdateContext()
	End Sub
	Private Sub mskLabel_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskLabel.Change
		Modify = True
		UpdateContext()
	End Sub
	''' <summary>
	''' Moves the selected available price group into the customer list. The first group added is
	''' checked automatically. A matching grid row is appended with Used set to 0 and the label in
	''' the CIPGCODE column.
	''' </summary>
	Private Sub cmdAddPG_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddPG.Click
		Dim Co As GBasic.GItem = New GBasic.GItem
		Dim Index As Integer
		
		Modify = True
		Co = lstPG.SelectedItem
		Dim Ind As Integer = lstPGCustomer.Items.Add(Co)
		lstPG.Items.RemoveAt(lstPG.SelectedIndex)
		lstPG.SelectedIndex = -1
		lstPGCustomer.SelectedIndex = Ind
		If lstPGCustomer.Items.Count = 1 Then
			lstPGCustomer.SetItemChecked(0, True)
		End If
		cmdAddPG.Enabled = False
		cmdDeletePG.Enabled = True
		' Grows X by one row and fills that new last row.
		Index = X.UpperBound(1) + 1
		X.Redim(0, Index, CIPGCODE, CRPGCOMPANY)
		X.Value(Index, CIPGCOMPANY) = Co.Suffix
		X.Value(Index, CIPGCODE) = Co.Label 
		X.Value(Index, CUSED) = 0
		TDBGrid1.Refresh()
		UpdateContext()
	End Sub
	''' <summary>
	''' After the user confirms, moves the selected customer price group back to the available list
	''' and deletes its grid rows.
	''' </summary>
	Private Sub cmdDeletePG_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeletePG.Click
		Dim Checked As Boolean
		Dim Co As GBasic.GItem = New GBasic.GItem
		Dim Ind As Integer
		
		' Any error jumps to the end of the method, skipping UpdateContext.
		On Error GoTo Err_Renamed
		
		If (GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EM_ASERASE) = MsgBoxResult.Yes) Then
			Modify = True
			Checked = lstPGCustomer.GetItemChecked(lstPGCustomer.SelectedIndex)
			Co = lstPGCustomer.SelectedItem
			lstPG.Items.Add(Co)
			lstPGCustomer.Items.RemoveAt(lstPGCustomer.SelectedIndex)
			' When the removed group was the checked one, the first remaining group is checked so
			' that one stays marked.
			If Checked And (lstPGCustomer.Items.Count > 0) Then
				lstPGCustomer.SetItemChecked(0, True)
			End If
			cmdDeletePG.Enabled = (lstPGCustomer.Items.Count > 0)
			' Walks backward so that deleting a row does not shift rows not yet visited. Rows are
			' matched on both label and company.
			For Ind = X.UpperBound(1) To X.LowerBound(1) Step -1
				If X.Value(Ind, CIPGCODE) = Co.Label AndAlso X.Value(Ind, CIPGCOMPANY) = Co.Suffix Then
					X.Delete(1, Ind)
				End If
			Next 
			TDBGrid1.Refresh()
		End If
		UpdateContext()
Err_Renamed: 
	End Sub
	''' <summary>
	''' Returns the contract's price groups as trimmed code and company pairs. If the query fails,
	''' the collection is empty.
	''' </summary>
	Private Function MakeLstPGCustomerList() As GBasic.GCollectionGCodeAndCompany
		Dim RS As GBasic.GMDBResultSet = Nothing
		Dim Ok As Boolean
		Dim i As Integer
		Dim CC As GBasic.GCodeAndCompany
		Dim PGCol As New GBasic.GCollectionGCodeAndCompany
		Dim TStr As New GBasic.GBString
		Dim SQL As String
		
		SQL = "SELECT ltrim(rtrim(PriceGroup_Code)) as PGCode,ltrim(rtrim(PriceGroup_CompanyCode)) as PGCompanyCode"
		SQL = SQL & " FROM ContractPriceGroup"
		SQL = SQL & " WHERE CompanyCode " & Contract.CompanyCode.VBtoSQLEgal
		SQL = SQL & " AND Contract_Code " & Contract.Code.VBtoSQLEgal
		Ok = GGlobal.MDB.ExecuteQueryWithResult(SQL, RS, i)
		If Ok Then 
			Do While Not RS.EOF
                CC = New GBasic.GCodeAndCompany
                TStr.SQLToVB(RS.rdoColumns("PGCode").Value)
                CC.Code = TStr.Value
                TStr.SQLToVB(RS.rdoColumns("PGCompanyCode").Value)
                CC.CompanyCode = TStr.Value
                PGCol.Add(CC, Nothing, Nothing, Nothing)
                RS.MoveNext()
            Loop
		End If
		MakeLstPGCustomerList = PGCol
	End Function
	''' <summary>
	''' Fills the customer list with the contract's price groups, excluding the reserved price
	''' group. When the contract has none, the list stays cleared.
	''' </summary>
	Private Sub LoadLstPGCustomer(ByVal PGCol As GBasic.GCollectionGCodeAndCompany)
		Dim RS As GBasic.GMDBResultSet = Nothing
		Dim i As Integer
		Dim TList As GBasic.GItemList = New GBasic.GItemList(True, True)
		Dim co As New GBasic.GItem
		Dim SQL, CoLimit As String
		lstPGCustomer.Items.Clear()
		if PGCol.Count > 0 Then
			SQL = "SELECT Code, CompanyCode, Label"
            SQL = SQL & " FROM PriceGroup WHERE CompanyCode" & MyCompany.ConfigCodeToSQLEgal(True)
			SQL = SQL & " AND Code " & GDataGDGlobal_definst.GD.ReservedPriceGroup.VBtoSQLDiff
			CoLimit = PGCol.MakeSQLLimitEgal("Code", "CompanyCode", False)
			SQL = SQL & CoLimit
            SQL = SQL & " ORDER BY Code, CompanyCode"
            TList = GData.GGData.MakeItemList(True, MyCompany.IsOtherConfigSuppliers, SQL, "Code", "CompanyCode", "Label")
            lstPGCustomer.Items.Clear()
			lstPGCustomer.Items.AddRange(TList.ToArray)
			i = 0
			For Each co In TList
				' Checks the item that matches the contract's privileged group. It also checks the
				' item when the whole list holds exactly one item, so a single group is always
				' checked.
				If (co.Code = Contract.PrivilegedPriceGroup.Value And co.Suffix = Contract.PriceGroup_CompanyCode.Value) Or lstPGCustomer.Items.Count = 1 Then 
					lstPGCustomer.SetItemChecked(i, True)
				End If
				i = i + 1
			Next 
			If TList.Count = 0 Then
				cmdDeletePG.Enabled = False
			End If
		End If
	End Sub
	''' <summary>
	''' Fills the available list with every non-reserved price group not already linked to the
	''' contract.
	''' </summary>
	Private Sub LoadLstPG(ByVal PGCol As GBasic.GCollectionGCodeAndCompany)
		Dim RS As GBasic.GMDBResultSet = Nothing
		Dim Ok As Boolean
		Dim i As Integer
		Dim SQL, CoLimit As String
		Dim TList As GBasic.GItemList = New GBasic.GItemList(True, True)
		
		SQL = "SELECT Code, CompanyCode, Label"
        SQL = SQL & " FROM PriceGroup WHERE CompanyCode" & MyCompany.ConfigCodeToSQLEgal(True)
		SQL = SQL & " AND Code " & GDataGDGlobal_definst.GD.ReservedPriceGroup.VBtoSQLDiff
		If PGCol.Count > 0 Then
			CoLimit = PGCol.MakeSQLLimitDiff("Code", "CompanyCode", False)
			SQL = SQL & CoLimit
		End If
		Ok = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQL, RS, i)
		SQL = SQL & " ORDER BY Code, CompanyCode "
        TList = GData.GGData.MakeItemList(True, MyCompany.IsOtherConfigSuppliers, SQL, "Code", "CompanyCode", "Label")
        lstPG.Items.AddRange(TList.ToArray)
	End Sub
	''' <summary>
	''' A selection enables the add button and moves focus to it.
	''' </summary>
	Private Sub lstPG_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPG.SelectedIndexChanged
		If lstPG.SelectedIndex <> -1 Then
			cmdAddPG.Enabled = True
			cmdAddPG.Focus()
		End If
	End Sub
	''' <summary>
	''' A double-click adds the item the same way the add button does.
	''' </summary>
	Private Sub lstPG_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPG.DoubleClick
		If lstPG.SelectedIndex <> -1 Then
			cmdAddPG.PerformClick()
		End If
	End Sub
	''' <summary>
	''' Loads RPGList and the grid's RPG combo. Each choice stores "code|suffix" and displays the
	''' label, and Translate makes the grid show the label for a stored value.
	''' </summary>
	Private Sub LoadGcmbRPriceGroup()

        Dim SQL As String

		TDBGrid1.Columns(CRPGCODE).ValueItems.Values.Clear()
        SQL = "SELECT Code, CompanyCode, Label"
        SQL = SQL & " FROM PriceGroup WHERE CompanyCode" & MyCompany.ConfigCodeToSQLEgal(True)
        SQL = SQL & " AND Code" & GDataGDGlobal_definst.GD.ReservedPriceGroup.VBtoSQLDiff
        SQL = SQL & " ORDER BY Code, CompanyCode"
        RPGList = GData.GGData.MakeItemList(True, MyCompany.IsOtherConfigSuppliers, SQL, "Code", "CompanyCode", "Label")

        Dim i As GBasic.GItem, ValueItem As C1.Win.C1TrueDBGrid.ValueItem

        For Each i In RPGList
            ValueItem = New C1.Win.C1TrueDBGrid.ValueItem
            ValueItem.Value = i.Code & "|" & i.Suffix
            ValueItem.DisplayValue = i.Label
            TDBGrid1.Columns(CRPGCODE).ValueItems.Values.Add(ValueItem)
        Next
        TDBGrid1.Columns.Item(CRPGCODE).ValueItems.Translate = True
		TDBGrid1.Columns.Item(CRPGCODE).ValueItems.MaxComboItems = 15
		TDBGrid1.Refresh()
	End Sub
	''' <summary>
	''' Asks before discarding changes, but only when the user could save them; answering No keeps
	''' the form open. It then removes the form from the parent's MDIs and, when it was the last
	''' form of its type, hides itself and shows frmList modally.
	''' </summary>
	Private Sub mdiContract_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		If Modify And AllowUpd Then
            If GUI.GMessageBox.Display(GUI.GDeclaration.ETypeMessageBox.EM_ASQUIT) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
		End If
		' **********************************************
		' Do not report any error because the window will be unloaded since
		' VB does not really stop the unload process
		' **********************************************
		On Error Resume Next
		TDBGrid1.Dispose()
		X = Nothing
		If frmMain Is Nothing = False Then
			CObj(frmMain).MDIs.Remove(CStr(MDIKey))
			If Not CObj(frmMain).IsOpen(Me.GetType) And Not frmList Is Nothing Then
                Me.Hide()
                frmList.ShowDialog()
			End If
		End If
	End Sub
	''' <summary>
	''' The grid bookmark is used as the row index into X. Only the Used and RPG columns are copied
	''' back, and any edit then rechecks the OK state.
	''' </summary>
	Private Sub TDBGrid1_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles TDBGrid1.AfterColUpdate
		Dim Ind As Integer = TDBGrid1.Bookmark
		If e.ColIndex = CUSED Then
			X.Value(Ind, e.ColIndex) = TDBGrid1.Columns.Item(e.ColIndex).Value
		End If
		If e.ColIndex = CRPGCODE Then
			X.Value(Ind, e.ColIndex) = TDBGrid1.Columns.Item(e.ColIndex).Value
		End If
		Modify = True
		UpdateContext()
		TDBGrid1.Refresh()
    End Sub
    ''' <summary>
    ''' Adds the two invoice modes. Their labels use message ids 11 and 12 of group 3, the by-day
    ''' and by-ticket entries of ELabel.
    ''' </summary>
    Private Sub LoadCmbInvoiceMode()

        Dim i As GBasic.GItem

        i = New GBasic.GItem
        i.Code = GSDControl.IRide.RideForInvoicingModeEnum.emByDay
        i.Label = GGlobal.MMessage.FindMessage(3, 11)
        cmbInvoiceMode.Items.Add(i)
        i = New GBasic.GItem
        i.Code = GSDControl.IRide.RideForInvoicingModeEnum.emByTicket
        i.Label = GGlobal.MMessage.FindMessage(3, 12)
        cmbInvoiceMode.Items.Add(i)
    End Sub
    ''' <summary>
    ''' Changing the invoice mode counts as a modification and rechecks the OK state.
    ''' </summary>
    Private Sub cmbInvoiceMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInvoiceMode.SelectedIndexChanged
        Modify = True
        UpdateContext()
    End Sub
End Class
