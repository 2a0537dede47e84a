' Builds a sales journal for a date range typed into two date fields. It rebuilds the scratch
' table JournalTmp on the state connection (GSTA), with one amount column per configured
' sale-point group. It then fills the table with per-group totals read from the accounting
' connection (GA) and from ticket groups on the general-data connection (GD). Each query's rows
' are bucketed into arrays indexed by group number and written as one INSERT with a row total. The
' sections must run in the order written, because the arrays carry running figures from one
' section to the next and are cleared only at set points. The three report windows open last, each
' selecting different sections of JournalTmp; pressing Enter in either date field runs the same
' handler as the validate button.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports Torvozo.Internationalization

Friend Class FrmJournal
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		' A new form registers itself as the shared default instance only if none exists yet. It
		' does so in two cases: when it is being built by the DefInstance getter, or when its type
		' declares the assembly's entry point (the startup form).
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' Any exception from the reflection lookup is swallowed by the empty Catch, so
				' construction always goes on to InitializeComponent.
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	''' <summary>
	''' Single shared default instance, handed out by DefInstance and replaced whenever it is
	''' missing or disposed.
	''' </summary>
	Private Shared m_vb6FormDefInstance As FrmJournal
	''' <summary>
	''' True only while the DefInstance getter runs New, so the constructor stores itself without
	''' the entry-point check.
	''' </summary>
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FrmJournal
		Get
			' A disposed form cannot be shown again, so the getter builds a fresh one instead of
			' returning the dead instance.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FrmJournal()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FrmJournal)
			' The setter only swaps the reference; the form it replaces is left as it is.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region

	Private Sub CMDQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDQuit.Click
		
		'Fin du module
        Me.Close()

	End Sub
	''' <summary>
	''' Runs the whole journal build. It validates dates, reads the group configuration, recreates
	''' JournalTmp, fills its sections in a fixed order, then opens three reports. Every error path
	''' shows a message and returns at once; rows already inserted stay in JournalTmp, and no report
	''' is opened.
	''' </summary>
	Private Sub CMDVAlider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDVAlider.Click
		Dim Counter As Integer
		Dim Source As Integer
		
		' One report document per output window: the COMPT detail (Report), the COMPT plus CREDI
		' view (ReportECART) and the summary sections (InterReport).
		Dim Report As New GUI.GReportDoc
        Dim InterReport As New GUI.GReportDoc
		Dim ReportECART As New GUI.GReportDoc
		Dim StringValue As String = ""
		Dim RowTotal As Double
		Dim GDFromDate As New GBasic.GBDate
		Dim GDToDate As New GBasic.GBDate
		' Per-group working buckets, indexed 1 to NumberOfGroup after ReDim, with element 0
		' unused. GroupTypeArray is reused by every section and is zeroed by the control-break
		' flushes, the ASCPT row and the ReDim.
		Dim GroupTypeArray() As Double
		' Holds the credit share per group: first for insurance (ASCRE), then for the divers
		' tickets (DICRE). It is zeroed in the ASCPT loop between the two uses.
		Dim GroupTypeTotalArray() As Double
		' Filled once with total sale revenue per group (CATOT). It is then reduced in place by
		' the insurance revenue (CAASS), and that reduced value feeds the final FANET row.
		Dim GroupTypeTotalYear() As Double
		Dim GDAmount As New GBasic.GBDouble
		Dim GDNumber As String = ""
		Dim IsSuccess As Boolean
		' Serves both as the loop counter over columns 1..NumberOfGroup and as the array index of
		' the group that a sale point belongs to.
		Dim GDPosition As Short
		Dim NumberOfGroup As Short
		
		' In the two control-break loops, GDCurrentCode holds the key of the current row and
		' GDCashDeskModelCode holds the key whose amounts are being gathered. That key is a
		' payment type code in the first loop and a contract customer code in the second.
		Dim GDCurrentCode As New GBasic.GBString
		Dim GDGroup As GBasic.GBString
		Dim SQLQuery As String
        Dim rs As GBasic.GMDBResultSet = Nothing
		Dim NbRows As Integer

        Dim Recordset As GBasic.GMDBResultSet = Nothing

		' Maps each trimmed sale-point code to the GBString holding its group number as text,
		' loaded from the PV_Group ListeN entries.
		Dim CollectionGroupPOS As New GBasic.GCollectionGBString
		Dim GDCashDeskModelCode As New GBasic.GBString
		Dim GDPaymentTypeCode As New GData.GPaymentType
		Dim GroupCode As New GBasic.GBString
		Dim GDContractCustomer As New GData.GContractCustomer
		
        Dim ExcludedCustomers As New GBasic.GBString
        Dim TicketList As String = ""

		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' Both fields must parse as dates before anything is touched. On failure, focus returns to
		' the start field.
		If IsDate(MaskDebut.Text) And IsDate(MaskFin.Text) Then
			GDFromDate.Value = CDate(MaskDebut.Text)
			GDToDate.Value = CDate(MaskFin.Text)

			' The range is rejected when GDFromDate.IsInfTo(GDToDate) is false, with a message
			' saying the start date is after the end date.
			If Not GDFromDate.IsInfTo(GDToDate) Then
				MsgBox("Votre date de début est ultérieure à votre date de fin.")
				MaskDebut.Focus()
				Exit Sub
			Else
				GDToDate.Value = GDToDate.Value
			End If
		Else
			MsgBox("Vos dates ne sont pas valides. Essayez de nouveau!")
			MaskDebut.Focus()
			Exit Sub
		End If

        ' effacer la table temporaire contenant les donnees produites 
        ' par les etats precedents
        SQLQuery = "DROP TABLE JournalTmp"

        ' The DROP result is ignored, so the first run, when the table does not exist yet,
        ' continues. The table is recreated each time because its column count follows the
        ' configured group count.
        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' PV_Group/Nombre must be numeric. For Nombre = 4, the arrays get bounds 0..4 and the
        ' table gets columns Amount1..Amount4.
        IsSuccess = Config.ReadString("PV_Group", "Nombre", "", StringValue)
        If IsSuccess Then
            IsSuccess = IsNumeric(StringValue)
        End If
        If IsSuccess Then
            NumberOfGroup = CShort(StringValue)
            ReDim GroupTypeArray(NumberOfGroup)
            ReDim GroupTypeTotalArray(NumberOfGroup)
            ReDim GroupTypeTotalYear(NumberOfGroup)
        Else
            MsgBox("Votre fichier de configuration est incorrect")
            Exit Sub
        End If

        ' For NumberOfGroup = 2, the statement reads CREATE TABLE JournalTmp (Section char(5)
        ' NULL, Code char(5) NULL,Label varchar(32) NULL, Amount1 double NULL, Amount2 double
        ' NULL, TotalAmount double NULL).
        SQLQuery = "CREATE TABLE JournalTmp (Section char(5) NULL, Code char(5) NULL,"
        SQLQuery = SQLQuery & "Label varchar(32) NULL,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & " double NULL,"
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount double NULL)"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la création de la table temporaire")
            Exit Sub
        End If

        ' Each ListeN entry is a comma list of sale-point codes, all mapped to group N. A new
        ' GBString is made per group so that codes of different groups do not share one object.
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDGroup = New GBasic.GBString
            GDGroup.Value = Trim(CStr(GDPosition))
            IsSuccess = Config.ReadString("PV_Group", "Liste" & GDGroup.Value, "", StringValue)
            If IsSuccess Then
                ' Splitting "A01,B02,C03": Counter=4 adds "A01". Then Source=5 and Counter=8 add
                ' Mid(5,3)="B02". Then Source=9 finds no comma, and Right takes 11-9+1=3
                ' characters, "C03". Only the single-code case is trimmed, and lookups trim the
                ' database code, so multi-code lists match only when written without spaces.
                Counter = InStr(StringValue, ",")
                If Counter Then
                    Call CollectionGroupPOS.Add(GDGroup, Strings.Left(StringValue, Counter - 1))
                    Source = Counter + 1
                    Counter = InStr(Source, StringValue, ",")
                    While Counter
                        Call CollectionGroupPOS.Add(GDGroup, Mid(StringValue, Source, Counter - Source))
                        Source = Counter + 1
                        Counter = InStr(Source, StringValue, ",")
                    End While
                    Call CollectionGroupPOS.Add(GDGroup, Strings.Right(StringValue, (Len(StringValue) - Source + 1)))
                Else
                    Call CollectionGroupPOS.Add(GDGroup, Trim(StringValue))
                End If
            Else
                MsgBox("Erreur sur lecture du fichier de config")
                Exit Sub
            End If
        Next GDPosition

        ' First pass: payments summed per sale point and payment type, on the VBtoSQLDiff side of
        ' the configured term payment code, for accounting dates inside the range with both ends
        ' included. Ordering by payment type keeps rows of one type adjacent, which the
        ' control-break loop below needs.
        SQLQuery = "SELECT CS.CashDeskModelCode, PO.PaymentTypeCode, sum(PO.Amount) as Montant"
        SQLQuery = SQLQuery & " FROM CashState as CS INNER JOIN PaymentOperation AS PO"
        SQLQuery = SQLQuery & " ON (CS.InternalRef = PO.CashState_InternalRef) "
        SQLQuery = SQLQuery & " AND (CS.CompanyCode = PO.CompanyCode) "
        SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " AND CS.AccountingDate>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " AND PO.PaymentTypeCode" & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLDiff
        SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode, PO.PaymentTypeCode"
        SQLQuery = SQLQuery & " ORDER BY PO.PaymentTypeCode"

        IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la consultation de la comptabilité")
            Exit Sub
        End If
        ' Seeding the previous key with the first row's type stops the first row from flushing an
        ' empty line.
        If NbRows > 0 Then
            GDCashDeskModelCode.SQLToVB(rs.rdoColumns("PaymentTypeCode").Value)
        End If
        Do While Not rs.EOF
            GDCurrentCode.SQLToVB(rs.rdoColumns("PaymentTypeCode").Value)
            ' Control break. When the payment type changes, the buckets gathered for the previous
            ' type are written as one COMPT row and zeroed. Example with PV1 in group 1 and PV2 in
            ' group 2, and rows (PV1,CB,100), (PV2,CB,50), (PV1,ES,30): reaching ES inserts CB
            ' with Amount1=100, Amount2=50, Total=150, then ES starts gathering at 30 in group 1.
            If GDCurrentCode.Value <> GDCashDeskModelCode.Value Then
                ' FindPaymentType fills GDPaymentTypeCode so its label can go in the Label column;
                ' its return value is not checked.
                Call GDataGDGlobal_definst.GD.FindPaymentType(GDCashDeskModelCode, GDPaymentTypeCode)
                RowTotal = 0
                SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
                For GDPosition = 1 To CShort(NumberOfGroup)
                    SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
                Next GDPosition
                SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'COMPT'," & GDCashDeskModelCode.VBtoSQL
                SQLQuery = SQLQuery & "," & GDPaymentTypeCode.Label.VBtoSQL
                For GDPosition = 1 To CShort(NumberOfGroup)
                    ' Reading, summing and zeroing each bucket in the same loop leaves
                    ' GroupTypeArray ready for the next key.
                    GDAmount.Value = GroupTypeArray(GDPosition)
                    RowTotal = RowTotal + GroupTypeArray(GDPosition)
                    GroupTypeArray(GDPosition) = 0
                    SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
                Next GDPosition
                GDAmount.Value = RowTotal
                SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

                IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)
                ' Only after the flush does the previous key move forward, so the current row's
                ' amount is added under the new key.
                GDCashDeskModelCode.Value = GDCurrentCode.Value

            End If
            ' The flush above happens before this check, so a row for an unknown sale point still
            ' leaves the previous key's row written. The code is trimmed to match the trimmed keys
            ' stored in CollectionGroupPOS.
            If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                Exit Sub
            End If
            GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
            ' The group number is stored as text in the collection and turned back into an array
            ' index here.
            GDPosition = CShort(GDGroup.Value)
            GroupTypeArray(GDPosition) = GroupTypeArray(GDPosition) + rs.rdoColumns("Montant").Value
            rs.MoveNext()
        Loop

        ' Trailing flush for the last key, which the loop never writes itself. After the loop,
        ' GDCurrentCode and GDCashDeskModelCode both hold that key. This insert runs whatever the
        ' row count.
        Call GDataGDGlobal_definst.GD.FindPaymentType(GDCurrentCode, GDPaymentTypeCode)
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'COMPT'," & GDCashDeskModelCode.VBtoSQL
        SQLQuery = SQLQuery & "," & GDPaymentTypeCode.Label.VBtoSQL
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition)
            RowTotal = RowTotal + GroupTypeArray(GDPosition)
            GroupTypeArray(GDPosition) = 0
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' Avoir tous les paiements des clients
        SQLQuery = "SELECT CS.CashDeskModelCode, PO.ContractCustomerCode, sum(PO.Amount) as Montant"
        SQLQuery = SQLQuery & " FROM CashState as CS INNER JOIN PaymentOperation AS PO"
        SQLQuery = SQLQuery & " ON (CS.InternalRef = PO.CashState_InternalRef) "
        SQLQuery = SQLQuery & " AND (CS.CompanyCode = PO.CompanyCode) "
        SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " And CS.AccountingDate>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " AND PO.PaymentTypeCode" & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLEgal
        SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode, PO.ContractCustomerCode"
        SQLQuery = SQLQuery & " ORDER BY PO.ContractCustomerCode"
        ' Second pass, on the VBtoSQLEgal side of the term payment code, grouped and ordered by
        ' contract customer. It uses the same control break, but writes CREDI rows labelled with
        ' the customer name from FindContractCustomer. GroupTypeArray starts at zero here because
        ' the COMPT trailing flush cleared it.
        IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la consultation de la comptabilité")
            Exit Sub
        End If

        If NbRows > 0 Then
            GDCashDeskModelCode.SQLToVB(rs.rdoColumns("ContractCustomerCode"))
        End If

        Do While Not rs.EOF

            GDCurrentCode.SQLToVB(rs.rdoColumns("ContractCustomerCode"))

            If GDCurrentCode.Value <> GDCashDeskModelCode.Value Then
                ' The customer is looked up within the current company from GD, for the key being
                ' flushed rather than the current row's key.
                GDataGDGlobal_definst.GD.FindContractCustomer(GDataGDGlobal_definst.GD.CompanyCode, GDCashDeskModelCode, GDContractCustomer)
                RowTotal = 0
                SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
                For GDPosition = 1 To CShort(NumberOfGroup)
                    SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
                Next GDPosition
                SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'CREDI'," & GDCashDeskModelCode.VBtoSQL
                SQLQuery = SQLQuery & "," & GDContractCustomer.Name.VBtoSQL
                For GDPosition = 1 To CShort(NumberOfGroup)
                    GDAmount.Value = GroupTypeArray(GDPosition)
                    RowTotal = RowTotal + GroupTypeArray(GDPosition)
                    GroupTypeArray(GDPosition) = 0
                    SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
                Next GDPosition
                GDAmount.Value = RowTotal
                SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

                IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)
                GDCashDeskModelCode.Value = GDCurrentCode.Value

            End If

            If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                Exit Sub
            End If
            GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
            GDPosition = CShort(GDGroup.Value)
            GroupTypeArray(GDPosition) = GroupTypeArray(GDPosition) + rs.rdoColumns("Montant").Value
            rs.MoveNext()
        Loop

        ' Trailing CREDI flush for the last customer. Like the COMPT one, it leaves GroupTypeArray
        ' all zero for the insurance section.
        GDataGDGlobal_definst.GD.FindContractCustomer(GDataGDGlobal_definst.GD.CompanyCode, GDCurrentCode, GDContractCustomer)

        RowTotal = 0

        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'CREDI'," & GDCashDeskModelCode.VBtoSQL
        SQLQuery = SQLQuery & "," & GDContractCustomer.Name.VBtoSQL
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition)
            RowTotal = RowTotal + GroupTypeArray(GDPosition)
            GroupTypeArray(GDPosition) = 0
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' Récup CA Total de chaque point de vente
        SQLQuery = "SELECT CS.CashDeskModelCode, Sum(SO.Amount) as Montant "
        SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN SaleOperation AS SO ON (CS.CompanyCode = SO.CompanyCode)"
        SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
        SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " AND (CS.AccountingDate)>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

        ' Total sale revenue per sale point over all tickets, added into GroupTypeTotalYear, which
        ' is still all zero from ReDim.
        IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la consultation de la comptabilité")
            Exit Sub
        End If

        Do While Not rs.EOF

            If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                Exit Sub
            End If
            GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
            GDPosition = CShort(GDGroup.Value)

            GroupTypeTotalYear(GDPosition) = GroupTypeTotalYear(GDPosition) + rs.rdoColumns("Montant").Value

            rs.MoveNext()
        Loop

        ' The CATOT row does not clear GroupTypeTotalYear, because CAASS and FANET keep building
        ' on it.
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'CATOT','CATOT', 'Total CA'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeTotalYear(GDPosition)
            RowTotal = RowTotal + GroupTypeTotalYear(GDPosition)
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' Récup CA concernant les assurances
        IsSuccess = Config.ReadString("Parameters", "group", "", GDNumber)
        ' Ticket codes of the insurance group named by Parameters/group. Single quotes in the
        ' config value are doubled so they stay inside the string literal. DISTINCT keeps a code
        ' from being counted twice, and Recordset is rewound and read twice more below.
        SQLQuery = "SELECT DISTINCT Ticket_Code FROM GroupTicket "
        SQLQuery = SQLQuery & "WHERE Group_Type = 'COMPT' AND Group_Code= '" & Replace(GDNumber, "'", "''") & "'"

        IsSuccess = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, Recordset, NbRows)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la consultation des Données générales")
            Exit Sub
        End If

        ' For each insurance ticket code, revenue per sale point is added into GroupTypeArray.
        ' After the loop it holds insurance revenue per group, summed over all codes.
        Do While Not Recordset.EOF

            GroupCode.SQLToVB(Recordset.rdoColumns("Ticket_Code"))
            SQLQuery = "SELECT CS.CashDeskModelCode, Sum(SO.Amount) as Montant "
            SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN SaleOperation AS SO ON (CS.CompanyCode = SO.CompanyCode)"
            SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND (CS.AccountingDate)>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND SO.TicketCode" & GroupCode.VBtoSQLEgal
            SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

            IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
            If Not IsSuccess Then
                MsgBox("Erreur lors de la consultation de la comptabilité")
                Exit Sub
            End If

            Do While Not rs.EOF

                GDGroup = Nothing
                ' Like every loop here, this one stops on a sale point missing from the config. It
                ' exits with rows already in JournalTmp and without showing any report.
                If (CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))) Then
                    GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
                Else
                    MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                    Exit Sub
                End If
                GDPosition = CShort(GDGroup.Value)

                GroupTypeArray(GDPosition) = GroupTypeArray(GDPosition) + rs.rdoColumns("Montant").Value

                rs.MoveNext()
            Loop

            Recordset.MoveNext()
        Loop

        ' ASTOT is written without clearing GroupTypeArray, because CAASS and ASCPT still need the
        ' insurance figures.
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'ASSUR','ASTOT', 'Total CA Assurance'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition)
            RowTotal = RowTotal + GroupTypeArray(GDPosition)
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        ' CAASS reduces GroupTypeTotalYear in place: a group with 1000 total and 300 insurance is
        ' stored as 700. That 700 is the base that FANET subtracts the divers revenue from later.
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'CANET','CAASS', 'Total CA Sans Assurance'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GroupTypeTotalYear(GDPosition) = GroupTypeTotalYear(GDPosition) - GroupTypeArray(GDPosition)
            GDAmount.Value = GroupTypeTotalYear(GDPosition)
            RowTotal = RowTotal + GDAmount.Value
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)


        ' Parameters/ccexclus becomes the operand of the NOT LIKE filters through
        ' TranslateLikeCriteria(False). It is reused for the insurance and the divers credit
        ' queries.
        IsSuccess = Config.ReadString("Parameters", "ccexclus", "", StringValue)
        ExcludedCustomers.Value = StringValue


        ' Rewinds the insurance ticket codes, so the credit pass covers exactly the same tickets
        ' as ASTOT.
        Recordset.MoveFirst()

        ' Credit share of insurance: sales on these tickets that carry a contract customer not
        ' matching the exclusion pattern, added into GroupTypeTotalArray, which is zero so far.
        Do While Not Recordset.EOF


            GroupCode.SQLToVB(Recordset.rdoColumns("Ticket_Code"))

            '(on recupere les CA avec assurance)

            SQLQuery = "SELECT CS.CashDeskModelCode, Sum(SO.Amount) as Montant "
            SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN SaleOperation AS SO ON (CS.CompanyCode = SO.CompanyCode)"
            SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND CS.AccountingDate>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND SO.TicketCode" & GroupCode.VBtoSQLEgal
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode IS NOT NULL"
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode NOT LIKE " & ExcludedCustomers.TranslateLikeCriteria(False)
            SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

            IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
            If Not IsSuccess Then
                MsgBox("Erreur lors de la consultation de la comptabilité")
                Exit Sub
            End If

            Do While Not rs.EOF
                GDGroup = Nothing
                If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                    MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                    Exit Sub
                End If
                GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
                GDPosition = CShort(GDGroup.Value)

                GroupTypeTotalArray(GDPosition) = GroupTypeTotalArray(GDPosition) + rs.rdoColumns("Montant").Value
                rs.MoveNext()
            Loop

            Recordset.MoveNext()
        Loop

        '(on recupere ce qui n'est pas en comptant)
        Recordset.MoveFirst()

        ' Joins every insurance ticket code, each rendered by VBtoSQL, into a comma list for the
        ' IN clause below.
        Do While Not Recordset.EOF


            GroupCode.SQLToVB(Recordset.rdoColumns("Ticket_Code"))
            If TicketList <> "" Then TicketList = TicketList & ","
            TicketList = TicketList & GroupCode.VBtoSQL
            Recordset.MoveNext()
        Loop

        ' With no insurance tickets, the subtraction query is skipped because an empty IN list
        ' would not be valid SQL.
        If TicketList <> "" Then
            ' Payments on the VBtoSQLDiff side of the term payment code that share a transaction
            ' and cash state with a qualifying customer insurance sale are subtracted from the
            ' credit share. Example: credit sales 500 and such payments 120 give ASCRE 380.
            SQLQuery = "SELECT CS.CashDeskModelCode, Sum(PO.Amount) as Montant "
            SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN PaymentOperation AS PO ON"
            SQLQuery = SQLQuery & " (CS.InternalRef = PO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " AND (CS.CompanyCode = PO.CompanyCode)"
            SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND (CS.AccountingDate)>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND PO.PaymentTypeCode" & GDataGDGlobal_definst.GD.GDConfig.TermPayment_Code.VBtoSQLDiff
            SQLQuery = SQLQuery & " AND EXISTS (SELECT * FROM SaleOperation AS SO WHERE PO.TransactionCode = SO.TransactionCode"
            SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " AND (CS.CompanyCode = SO.CompanyCode)"
            SQLQuery = SQLQuery & " AND SO.TicketCode IN (" & TicketList & ")"
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode IS NOT NULL"
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode NOT LIKE " & ExcludedCustomers.TranslateLikeCriteria(False) & ")"
            SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

            IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)

            If Not IsSuccess Then
                MsgBox("Erreur lors de la consultation de la comptabilité")
                Exit Sub
            End If

            Do While Not rs.EOF

                If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                    MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                    Exit Sub
                End If
                GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
                GDPosition = CShort(GDGroup.Value)
                GroupTypeTotalArray(GDPosition) = GroupTypeTotalArray(GDPosition) - rs.rdoColumns("Montant").Value

                rs.MoveNext()
            Loop
        End If

        ' ASCRE row from GroupTypeTotalArray. That array is not cleared yet, because ASCPT below
        ' needs it.
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'ASSUR','ASCRE', 'Total Ass crédit'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeTotalArray(GDPosition)
            RowTotal = RowTotal + GroupTypeTotalArray(GDPosition)
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        'Ici, on enregistre ce qui est en comptant
        RowTotal = 0
        ' ASCPT is insurance revenue minus the credit share: with ASTOT 800 and ASCRE 380, the
        ' group gets 420. Both arrays are zeroed in this same loop, so the divers section starts
        ' from zero.
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'ASSUR','ASCPT', 'Total Ass comptant'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition) - GroupTypeTotalArray(GDPosition)
            RowTotal = RowTotal + GDAmount.Value
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
            GroupTypeArray(GDPosition) = 0
            GroupTypeTotalArray(GDPosition) = 0
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)


        ' Récup CA concernant les factures divers
        IsSuccess = Config.ReadString("Parameters", "groupdiv", "", GDNumber)

        ' Ticket codes of the divers group, with Group_Type FACTU, named by Parameters/groupdiv.
        ' Recordset now points at this new result.
        SQLQuery = "SELECT DISTINCT Ticket_Code FROM GroupTicket "
        SQLQuery = SQLQuery & "WHERE Group_Type = 'FACTU' AND Group_Code= '" & Replace(GDNumber, "'", "''") & "'"

        IsSuccess = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, Recordset, NbRows)
        If Not IsSuccess Then
            MsgBox("Erreur lors de la consultation des Données générales")
            Exit Sub
        End If

        ' Divers revenue per group, added into GroupTypeArray for all divers tickets.
        Do While Not Recordset.EOF

            GroupCode.SQLToVB(Recordset.rdoColumns("Ticket_Code"))
            SQLQuery = "SELECT CS.CashDeskModelCode, Sum(SO.Amount) as Montant "
            SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN SaleOperation AS SO ON (CS.CompanyCode = SO.CompanyCode)"
            SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND (CS.AccountingDate)>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND SO.TicketCode" & GroupCode.VBtoSQLEgal
            SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

            IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
            If Not IsSuccess Then
                MsgBox("Erreur lors de la consultation de la comptabilité")
                Exit Sub
            End If

            Do While Not rs.EOF
                GDGroup = Nothing
                If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                    MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                    Exit Sub
                End If
                GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
                GDPosition = CShort(GDGroup.Value)
                GroupTypeArray(GDPosition) = GroupTypeArray(GDPosition) + rs.rdoColumns("Montant").Value
                rs.MoveNext()
            Loop
            Recordset.MoveNext()
        Loop

        ' DITOT is written without clearing GroupTypeArray, because DICPT and FANET read it
        ' afterwards.
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'DIVER','DITOT', 'Total CA Divers'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition)
            RowTotal = RowTotal + GroupTypeArray(GDPosition)
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        Recordset.MoveFirst()

        ' Divers sales to contract customers not matching the exclusion pattern are summed into
        ' GroupTypeTotalArray. No payment subtraction follows, so DICRE is the full customer-sales
        ' figure.
        Do While Not Recordset.EOF

            GroupCode.SQLToVB(Recordset.rdoColumns("Ticket_Code"))
            SQLQuery = "SELECT CS.CashDeskModelCode, Sum(SO.Amount) as Montant "
            SQLQuery = SQLQuery & " FROM CashState AS CS INNER JOIN SaleOperation AS SO ON (CS.CompanyCode = SO.CompanyCode)"
            SQLQuery = SQLQuery & " AND (CS.InternalRef = SO.CashState_InternalRef)"
            SQLQuery = SQLQuery & " WHERE CS.AccountingDate<=" & GDToDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND (CS.AccountingDate)>=" & GDFromDate.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
            SQLQuery = SQLQuery & " AND SO.TicketCode" & GroupCode.VBtoSQLEgal
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode IS NOT NULL"
            SQLQuery = SQLQuery & " AND SO.ContractCustomerCode NOT LIKE " & ExcludedCustomers.TranslateLikeCriteria(False)
            SQLQuery = SQLQuery & " GROUP BY CS.CashDeskModelCode"

            IsSuccess = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(SQLQuery, rs, NbRows)
            If Not IsSuccess Then
                MsgBox("Erreur lors de la consultation de la comptabilité")
                Exit Sub
            End If

            Do While Not rs.EOF
                GDGroup = Nothing
                If Not CollectionGroupPOS.ExistItem(Trim(rs.rdoColumns("CashDeskModelCode").Value)) Then
                    MsgBox("Point de vente : " & Trim(rs.rdoColumns("CashDeskModelCode").Value) & " non présent dans la config")
                    Exit Sub
                End If
                GDGroup = CollectionGroupPOS.FindItem(Trim(rs.rdoColumns("CashDeskModelCode").Value))
                GDPosition = CShort(GDGroup.Value)
                GroupTypeTotalArray(GDPosition) = GroupTypeTotalArray(GDPosition) + rs.rdoColumns("Montant").Value
                rs.MoveNext()
            Loop
            Recordset.MoveNext()
        Loop

        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'DIVER','DICRE', 'Total Divers crédit'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeTotalArray(GDPosition)
            RowTotal = RowTotal + GroupTypeTotalArray(GDPosition)
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        'Ici, on enregistre ce qui est en comptant
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        ' DICPT is divers revenue minus its credit share. For example, DITOT 150 and DICRE 40 give
        ' 110.
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'DIVER','DICPT', 'Total Divers comptant'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeArray(GDPosition) - GroupTypeTotalArray(GDPosition)
            RowTotal = RowTotal + GDAmount.Value
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' Insérer résultat CA sans assurance et sans divers
        RowTotal = 0
        SQLQuery = "INSERT INTO JournalTmp (Section, Code, Label,"
        For GDPosition = 1 To CShort(NumberOfGroup)
            SQLQuery = SQLQuery & " Amount" & Trim(CStr(GDPosition)) & ","
        Next GDPosition
        ' GroupTypeTotalYear already holds total minus insurance. Subtracting divers gives, for
        ' example, 1000 - 300 - 150 = 550 for a group.
        SQLQuery = SQLQuery & " TotalAmount) VALUES ( 'FANET','CADIV', 'Total sans ass et sans div'"
        For GDPosition = 1 To CShort(NumberOfGroup)
            GDAmount.Value = GroupTypeTotalYear(GDPosition) - GroupTypeArray(GDPosition)
            RowTotal = RowTotal + GDAmount.Value
            SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL
        Next GDPosition
        GDAmount.Value = RowTotal
        SQLQuery = SQLQuery & ", " & GDAmount.VBtoSQL & ")"

        IsSuccess = GSTATEGSGLobal_definst.GSTA.ExecuteQuery(SQLQuery)

        ' The state connection is closed and reopened after the last insert, before the reports
        ' read JournalTmp through their own DSN connection.
        GSTATEGSGLobal_definst.GSTA.DisconnectGState()
        GSTATEGSGLobal_definst.GSTA.ConnectGState()

        ' Every report gets the same formulas: the two dates in dd/mm/yyyy, and Liste1..Liste7
        ' from PV_Group Label1..Label7 at formula slots 2..8. All seven labels are passed whatever
        ' Nombre says.
        Report.Reset()
        Report.FFormulas(0) = "DateDebut='" & VB6.Format(GDFromDate.Value, "dd/mm/yyyy") & "'"
        Report.FFormulas(1) = "DateFin='" & VB6.Format(GDToDate.Value, "dd/mm/yyyy") & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label1", "", StringValue)
        Report.FFormulas(2) = "Liste1='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label2", "", StringValue)
        Report.FFormulas(3) = "Liste2='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label3", "", StringValue)
        Report.FFormulas(4) = "Liste3='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label4", "", StringValue)
        Report.FFormulas(5) = "Liste4='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label5", "", StringValue)
        Report.FFormulas(6) = "Liste5='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label6", "", StringValue)
        Report.FFormulas(7) = "Liste6='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label7", "", StringValue)
        Report.FFormulas(8) = "Liste7='" & StringValue & "'"

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        IsSuccess = Config.ReadString("Parameters", "reportJournal1", "", PathFile)

        ' The report file named by reportJournal1 is resolved under the G7Path folder.
        Report.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile

        Report.Destination = GUI.GReportViewer.DestinationEnum.RptToWindow
        ' The first window shows only the COMPT rows.
        Report.SelectionFormula = "{JournalTmp.Section} = 'COMPT'"
        Report.Connect = "DSN=" & GSTATEGSGLobal_definst.GSTA.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"

        ' Setting Action to 1 opens the report. The three reports open one after another in the
        ' order written.
        Report.Action = 1

        ReportECART.Reset()
        ReportECART.FFormulas(0) = "DateDebut='" & VB6.Format(GDFromDate.Value, "dd/mm/yyyy") & "'"
        ReportECART.FFormulas(1) = "DateFin='" & VB6.Format(GDToDate.Value, "dd/mm/yyyy") & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label1", "", StringValue)
        ReportECART.FFormulas(2) = "Liste1='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label2", "", StringValue)
        ReportECART.FFormulas(3) = "Liste2='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label3", "", StringValue)
        ReportECART.FFormulas(4) = "Liste3='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label4", "", StringValue)
        ReportECART.FFormulas(5) = "Liste4='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label5", "", StringValue)
        ReportECART.FFormulas(6) = "Liste5='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label6", "", StringValue)
        ReportECART.FFormulas(7) = "Liste6='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label7", "", StringValue)
        ReportECART.FFormulas(8) = "Liste7='" & StringValue & "'"
        IsSuccess = Config.ReadString("Parameters", "reportJournal2", "", PathFile)

        ReportECART.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile

        ReportECART.Destination = GUI.GReportViewer.DestinationEnum.RptToWindow
        ' The second window combines the COMPT and CREDI sections.
        ReportECART.SelectionFormula = "{JournalTmp.Section} = 'COMPT' OR {JournalTmp.Section} = 'CREDI'"
        ReportECART.Connect = "DSN=" & GSTATEGSGLobal_definst.GSTA.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
        ReportECART.Action = 1

        'Tout le detail
        IsSuccess = Config.ReadString("Parameters", "reportJournal3", "", PathFile)

        ' PathFile was already loaded with reportJournal3 just above. The third window shows every
        ' summary section (ASSUR, CANET, DIVER, FANET), leaving out the detail sections and CATOT.
        InterReport.Reset()
        InterReport.FFormulas(0) = "DateDebut='" & VB6.Format(GDFromDate.Value, "dd/mm/yyyy") & "'"
        InterReport.FFormulas(1) = "DateFin='" & VB6.Format(GDToDate.Value, "dd/mm/yyyy") & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label1", "", StringValue)
        InterReport.FFormulas(2) = "Liste1='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label2", "", StringValue)
        InterReport.FFormulas(3) = "Liste2='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label3", "", StringValue)
        InterReport.FFormulas(4) = "Liste3='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label4", "", StringValue)
        InterReport.FFormulas(5) = "Liste4='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label5", "", StringValue)
        InterReport.FFormulas(6) = "Liste5='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label6", "", StringValue)
        InterReport.FFormulas(7) = "Liste6='" & StringValue & "'"
        IsSuccess = Config.ReadString("PV_Group", "Label7", "", StringValue)
        InterReport.FFormulas(8) = "Liste7='" & StringValue & "'"

        InterReport.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile

        InterReport.Destination = GUI.GReportViewer.DestinationEnum.RptToWindow
        InterReport.SelectionFormula = "{JournalTmp.Section} <> 'COMPT' AND {JournalTmp.Section} <> 'CREDI' AND {JournalTmp.Section} <> 'CATOT'"
        ' Sorting by Section and then Code keeps each summary block together, in code order.
        InterReport.SortFields(0) = "{JournalTmp.Section}+"
        InterReport.SortFields(1) = "{JournalTmp.Code}+"
        InterReport.Connect = "DSN=" & GSTATEGSGLobal_definst.GSTA.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
        InterReport.Action = 1


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
	
	
	''' <summary>
	''' Enter in the end-date field runs the validate handler directly, passing the button as the
	''' sender.
	''' </summary>
	Private Sub MaskFin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaskFin.KeyDown
		If e.KeyCode = System.Windows.Forms.Keys.Return Then
			CMDVAlider_Click(CMDVAlider, New System.EventArgs())
		End If
	End Sub
	
	''' <summary>
	''' Enter in the start-date field behaves the same, so the journal can be built without reaching
	''' the button.
	''' </summary>
	Private Sub MaskDebut_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaskDebut.KeyDown
		If e.KeyCode = System.Windows.Forms.Keys.Return Then
			CMDVAlider_Click(CMDVAlider, New System.EventArgs())
		End If
	End Sub
End Class
