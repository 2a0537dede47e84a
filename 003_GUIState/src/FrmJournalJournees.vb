' Lets the user choose a start and end date, builds a per-day journal of sales into a temporary
' GSTA table, and then prints a report over that table. The validate handler first gathers three
' key sets: main tickets, price groups and linked tickets. It passes them to MakeJournalJournée,
' which clears the temporary table, reads grouped sale lines for the period and writes one row for
' each day that has a positive amount. After the journal is built, the GState connection is
' dropped and reopened, and the report is sent to the printer. Pressing Enter in either date box
' runs the same handler, and DefInstance keeps one shared form instance.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GUI
Imports System.Windows.Forms
Imports GData
Imports GAccount
Imports GSafe
Imports GSale
Imports GSTATE

Friend Class FrmJournalJournees
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		' Only the first instance can become the default; while DefInstance's getter is creating
		' one, m_InitializingDefInstance is True and the new form registers itself.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' If the entry point cannot be read, the exception is swallowed and this instance
				' is simply not made the default.
				Try 
					'For the start-up form, the first instance created is the default instance.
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

	Private Shared m_vb6FormDefInstance As FrmJournalJournees
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Returns the shared form and creates a fresh one when none exists or the previous one was
	''' disposed, for instance after the user closed it; the setter replaces it without any check.
	''' </summary>
	Public Shared Property DefInstance() As FrmJournalJournees
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag tells the constructor to store this new form as the default; it is
				' cleared right after, so later New calls do not.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FrmJournalJournees()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal _Value As FrmJournalJournees)
			m_vb6FormDefInstance = _Value
		End Set
	End Property
	
	Private Sub CMDQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDQuit.Click
		Me.Close()
	End Sub
	
	Private Sub CMDVAlider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDVAlider.Click
        Dim DateD As GBDate = New GBDate
        Dim DateF As GBDate = New GBDate
        Dim ToBeProceed As Boolean
        Dim CompleteSQL As String
        Dim rs As GMDBResultSet = Nothing
        Dim i As Integer
        Dim Tprs As GCollectionGBString
        Dim GTs As GCollectionGBString
        Dim TLs As GCollectionGBString
        Dim PriceGroupCode As String = ""
        Dim theReport As GReportDoc = New GReportDoc
        Dim PrGCode As GBString
        Dim ValJAS As GValJourAss = New GValJourAss
        Dim TickCode As GBString

        ' Each collection is keyed by its own string value, so ExistItem gives a membership test
        ' and duplicate keys are skipped while loading.
        Tprs = New GCollectionGBString
        GTs = New GCollectionGBString
        TLs = New GCollectionGBString

        Cursor.Current = Cursors.WaitCursor

        'Vérifie la validité des champs
        If (IsDate(Debut.Text) And IsDate(Fin.Text)) Then
            DateD.Value = CDate(Debut.Text)
            DateF.Value = CDate(Fin.Text)
            If Not DateD.IsInfTo(DateF) Then
                MsgBox("Votre date de début est ultérieure à votre date de fin.")
                Debut.Focus()
                GoTo EH
            Else
                ' Moves the end forward by one day so the journal query's strict AccountingDate <
                ' DateF still takes in the whole last day, e.g. an end of 05/03 becomes 06/03; the
                ' report's DateFin formula receives this moved date too.
                DateF.Value = Date.FromOADate(DateF.Value.ToOADate + 1)
            End If
        Else
            MsgBox("Vos dates ne sont pas valides. Essayez de nouveau!")
            Debut.Focus()
            Exit Sub
        End If

        'Recherche des différents titres et groupe tarifaire possibles
        CompleteSQL = "SELECT Ticket_Code, Ticket_MinUnit FROM GroupTicket WHERE "
        ' Main tickets come from group JASS of type TYPE; each key is the right-trimmed ticket
        ' code followed by the left-trimmed minimum unit, the same shape MakeJournalJournée builds
        ' from each sale line.
        CompleteSQL = CompleteSQL + "Group_Type='TYPE' AND Group_Code='JASS'"
        ToBeProceed = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(CompleteSQL, rs, i)
        If ToBeProceed Then
            Do Until rs.EOF
                TickCode = New GBString
                TickCode.SQLToVB(RTrim(rs.rdoColumns("Ticket_Code").Value) + LTrim(rs.rdoColumns("Ticket_MinUnit").Value))
                If Not Tprs.ExistItem(TickCode.Value) Then
                    Tprs.Add(TickCode, TickCode.Value, Nothing, Nothing)
                End If
                rs.MoveNext()
            Loop
        Else
            MsgBox("Erreur lors de la requête de recherche des titres principaux")
            GoTo EH
        End If
        ' The result set is closed here because rs is reused for the linked-ticket query.
        If Not rs Is Nothing Then rs.Close()

        ' Collects every price group found in GSTA's insured-day values; MakeJournalJournée keeps
        ' only sale lines of these groups and applies no group filter when this list is empty.
        ToBeProceed = GSTATEGSGLobal_definst.GSTA.FindFirstValForInsDay(ValJAS)
        While ToBeProceed
            PrGCode = New GBString
            PrGCode.Value = ValJAS.PriceGroup_Code.Value
            If Not GTs.ExistItem(PrGCode.Value) Then
                GTs.Add(PrGCode, PrGCode.Value, Nothing, Nothing)
            End If
            ToBeProceed = GSTATEGSGLobal_definst.GSTA.FindNextValForInsDay(ValJAS)
        End While

        'Recherche des titres liés
        ToBeProceed = GGlobal.Config.ReadString("Parameters", "group", "", PriceGroupCode, False)
        CompleteSQL = "SELECT Ticket_Code, Ticket_MinUnit FROM GroupTicket WHERE "
        ' Linked tickets are the COMPT group whose code comes from the Parameters/group
        ' configuration entry; single quotes are doubled so the value stays one SQL literal.
        CompleteSQL = CompleteSQL + "Group_Type='COMPT' AND Group_Code='" + Replace(PriceGroupCode, "'", "''") + "'"
        ToBeProceed = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(CompleteSQL, rs, i)
        If ToBeProceed Then
            Do Until rs.EOF
                TickCode = New GBString
                TickCode.SQLToVB(RTrim(rs.rdoColumns("Ticket_Code").Value) + LTrim(rs.rdoColumns("Ticket_MinUnit").Value))
                If Not TLs.ExistItem(TickCode.Value) Then
                    TLs.Add(TickCode, TickCode.Value, Nothing, Nothing)
                End If
                rs.MoveNext()
            Loop
        Else
            MsgBox("Erreur lors de la requête de recherche des titres liés")
            GoTo EH
        End If
        If Not rs Is Nothing Then rs.Close()


        'Fait le journal
        ToBeProceed = MakeJournalJournée(DateD, DateF, Tprs, GTs, TLs)

        ' When the journal could not be built, no report is printed.
        If Not ToBeProceed Then
            Exit Sub
        End If


        ' The GState connection is closed and reopened between filling the temporary table and
        ' printing, and the report then opens its own ODBC connection from GSTA's DSN and the
        ' current user's credentials.
        GSTATEGSGLobal_definst.GSTA.DisconnectGState()
        GSTATEGSGLobal_definst.GSTA.ConnectGState()

        'Lance l'état
        theReport.Reset()
        ' These formulas pass the period to the report; DateFin carries the end date that was
        ' already moved forward by one day.
        theReport.FFormulas(0) = "DateDebut='" & CDate(DateD.Value) & "'"
        theReport.FFormulas(1) = "DateFin='" & CDate(DateF.Value) & "'"
        ' The report file is read from the Parameters/reportJournalJournee entry and resolved
        ' relative to the G7Path folder.
        ToBeProceed = GGlobal.Config.ReadString("Parameters", "reportJournalJournee", "", PathFile, False)
        theReport.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile
        theReport.Destination = GReportViewer.DestinationEnum.DestinationToPrinter
        theReport.Connect = "DSN=" & GSTATEGSGLobal_definst.GSTA.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName() & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
        ' Setting Action to 1 starts the report toward the chosen printer destination.
        theReport.Action = 1

        Cursor.Current = Cursors.Default

' Validation and query errors jump to this label to leave the handler.
EH:
	End Sub

	''' <summary>
	''' Accumulates quantities and amounts day by day into one GinsuredDay, which is written to the
	''' temporary table whenever the accounting date changes and once more after the last row. DateD
	''' is inclusive and DateF exclusive. It returns False when clearing the table, the query or an
	''' insert fails, and shows a message for table errors.
	''' </summary>
	Private Function MakeJournalJournée(ByRef DateD As GBDate, ByRef DateF As GBDate, ByRef Tprs As GCollectionGBString, ByRef GTs As GCollectionGBString, ByRef TLs As GCollectionGBString) As Boolean
        Dim rs As GMDBResultSet = Nothing
        Dim CompleteSQL As String
        Dim i As Integer
        Dim j As Integer
        Dim ToBeProceed As Boolean
        Dim Found As Boolean
        Dim DJA As GinsuredDay = New GinsuredDay
        Dim LastDate As GBDate = New GBDate
        Dim TickCode As String
        Dim TickMin As GBString = New GBString
        Dim ValJ As GValJourAss = New GValJourAss
        Dim PrGr As GBString = New GBString
        Dim Unit As GUnit = New GUnit

        'remet à zéro la table temporaire
        ToBeProceed = GSTATEGSGLobal_definst.GSTA.DelAllInsuredDay(True)
        If Not ToBeProceed Then
            MsgBox("Erreur lors de la remise à zéro de la table temporaire")
            MakeJournalJournée = False
            Exit Function
        End If

        'Effectue la recherche des lignes de vente répondant aux critères
        CompleteSQL = "SELECT CS.AccountingDate, SO.TicketCode as MainCode, SO.TicketUsage as MainUsage, "
        CompleteSQL = CompleteSQL & "SO.TicketMinUnit as MainMinUnit, SO.PriceGroupCode, "
        CompleteSQL = CompleteSQL & "SO_1.TicketCode as LinkedCode, SO_1.TicketUsage as LinkedUsage, "
        CompleteSQL = CompleteSQL & "SO_1.TicketMinUnit as LinkedMinUnit, Sum(SO.TicketQuantity) AS MainQuantity, "
        CompleteSQL = CompleteSQL & "Sum(SO_1.TicketQuantity) AS LinkedQuantity"
        ' The self join pairs each main sale line with its child lines through
        ' MSaleOperation_InternalRef within the same cash state and company; the LEFT JOIN keeps
        ' main lines that have no linked ticket, and their Linked columns are then NULL.
        CompleteSQL = CompleteSQL & " FROM CashState AS CS INNER JOIN (SaleOperation AS SO LEFT JOIN SaleOperation AS SO_1 ON"
        CompleteSQL = CompleteSQL & " (SO.InternalRef = SO_1.MSaleOperation_InternalRef)"
        CompleteSQL = CompleteSQL & " AND (SO.CashState_InternalRef = SO_1.CashState_InternalRef)"
        CompleteSQL = CompleteSQL & " AND (SO.CompanyCode = SO_1.CompanyCode)) ON"
        CompleteSQL = CompleteSQL & " (CS.InternalRef = SO.CashState_InternalRef) AND"
        CompleteSQL = CompleteSQL & " (CS.CompanyCode = SO.CompanyCode)"
        CompleteSQL = CompleteSQL & " GROUP BY CS.AccountingDate, SO.TicketCode, SO.TicketUsage, SO.TicketMinUnit, SO.PriceGroupCode,"
        CompleteSQL = CompleteSQL & " SO_1.TicketCode, SO_1.TicketUsage, SO_1.TicketMinUnit"
        ' The period filter sits in HAVING on the grouped AccountingDate, and both bounds are
        ' formatted for GA's database type.
        CompleteSQL = CompleteSQL & " HAVING CS.AccountingDate>=" & DateD.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        CompleteSQL = CompleteSQL & " AND CS.AccountingDate<" & DateF.DateVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
        ' With one price group the clause uses VBtoSQLEgal; with several it builds a
        ' comma-separated IN list of VBtoSQL values; with none, no group condition is added.
        If GTs.Count > 0 Then
            CompleteSQL = CompleteSQL & " AND SO.PriceGroupCode"
            If GTs.Count = 1 Then
                PrGr = GTs(1)
                CompleteSQL = CompleteSQL & PrGr.VBtoSQLEgal
            Else
                CompleteSQL = CompleteSQL & " IN("
                For j = 1 To GTs.Count
                    If j > 1 Then
                        CompleteSQL = CompleteSQL & ","
                    End If
                    PrGr = GTs(j)
                    CompleteSQL = CompleteSQL & PrGr.VBtoSQL
                Next
                CompleteSQL = CompleteSQL & ")"
            End If
        End If
        ' Ordering by date keeps each day's rows together, which the day-break test in the loop
        ' depends on.
        CompleteSQL = CompleteSQL & " ORDER BY AccountingDate"
        ToBeProceed = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(CompleteSQL, rs, i)
        If Not ToBeProceed Then
            MakeJournalJournée = False
            Exit Function
        End If

        ' i is the row count from the query; seeding the day with the first row's date keeps that
        ' first row from counting as a day change.
        If i > 0 Then
            DJA.DateAnalyse.SQLToVB(rs.rdoColumns("AccountingDate"))
        End If

        Do While Not rs.EOF
            LastDate.SQLToVB(rs.rdoColumns("AccountingDate"))

            'Vérifie s'il s'agit d'un jour différent du jour analysé
            If Not LastDate.IsDayEgalTo(DJA.DateAnalyse) Then
                'ajoute le journal dans la table temporaire s'il y a vente
                If DJA.Montant.Value > 0 Then
                    ' Only days with a positive amount are written, and QteTotale is the sum of
                    ' the insured and non-insured quantities.
                    DJA.QteTotale = DJA.QteAss + DJA.QteNonAss
                    ToBeProceed = GSTATEGSGLobal_definst.GSTA.AddnewInsDay(DJA, True)
                    If Not ToBeProceed Then
                        rs.Close()
                        MsgBox("Erreur sur l'insertion dans la table temporaire")
                        MakeJournalJournée = False
                        Exit Function
                    End If
                End If
                'redémarre avec un jour vide s'il y a un autre jour dans la base
                DJA = New GinsuredDay
                ' Starts an empty accumulator dated with the current row, which still has to be
                ' processed below.
                DJA.DateAnalyse.SQLToVB(rs.rdoColumns("AccountingDate"))
            End If

            'Vérifie si la ligne de vente répond aux besoins
            TickCode = Trim(rs.rdoColumns("MainCode").Value) & Trim(rs.rdoColumns("MainMinUnit").Value)
            ' Sale lines whose main ticket key is not among the JASS tickets add nothing to the
            ' day.
            If Tprs.ExistItem(TickCode) Then
                ' The third character of the combined code and min-unit key is passed to FindUnit
                ' as the unit code; the returned NumberOfRefUnit multiplies every quantity and
                ' amount below.
                TickMin.Value = Mid(TickCode, 3, 1)
                'Cherche le nombre d'unités référentes par unité
                Found = GDataGDGlobal_definst.GD.FindUnit(GDataGDGlobal_definst.GD.CompanyCode, TickMin, Unit)

                'cherche la définition du titre lié
                If Not IsDBNull(rs.rdoColumns("LinkedCode").Value) Then
                    ' Linked keys are trimmed on both sides so they match the keys loaded into
                    ' TLs.
                    TickCode = Trim(rs.rdoColumns("LinkedCode").Value) & Trim(rs.rdoColumns("LinkedMinUnit").Value)
                    If TLs.ExistItem(TickCode) Then
                        'Si oui, recherche la valeur assurée
                        ValJ.PriceGroup_Code.SQLToVB(rs.rdoColumns("PriceGroupCode"))
                        ' The sale line's price group selects the ValAss and ValSansAss rates;
                        ' when no values exist for that group, the line is left out of the totals.
                        Found = GSTATEGSGLobal_definst.GSTA.FindValForInsDayByPG(ValJ)
                        If Found Then
                            ' The linked quantity is counted at the ValAss rate, and any remainder
                            ' of MainQuantity at ValSansAss. For example, with MainQuantity 5,
                            ' LinkedQuantity 3, NumberOfRefUnit 2, MainUsage 1, ValAss 4 and
                            ' ValSansAss 3: QteAss += 6 and Montant += 24, then QteNonAss += 4 and
                            ' Montant += 12, for a day amount of 36.
                            DJA.QteAss = DJA.QteAss + CInt(rs.rdoColumns("LinkedQuantity").Value) * CInt(Unit.NumberOfRefUnit.Value) * CInt(rs.rdoColumns("MainUsage").Value)
                            DJA.Montant.Value = DJA.Montant.Value + CInt(rs.rdoColumns("LinkedQuantity").Value) * ValJ.ValAss.Value * Unit.NumberOfRefUnit.Value * CInt(rs.rdoColumns("MainUsage").Value)
                            If CInt(rs.rdoColumns("LinkedQuantity").Value) <> CInt(rs.rdoColumns("MainQuantity").Value) Then
                                DJA.QteNonAss = DJA.QteNonAss + (CInt(rs.rdoColumns("MainQuantity").Value) - CInt(rs.rdoColumns("LinkedQuantity").Value)) * CInt(Unit.NumberOfRefUnit.Value) * CInt(rs.rdoColumns("MainUsage").Value)
                                DJA.Montant.Value = DJA.Montant.Value + (CInt(rs.rdoColumns("MainQuantity").Value) - CInt(rs.rdoColumns("LinkedQuantity").Value)) * ValJ.ValSansAss.Value * Unit.NumberOfRefUnit.Value * CInt(rs.rdoColumns("MainUsage").Value)
                            End If
                        End If
                    Else
                        'Sinon, recherche la valeur assurée
                        ValJ.PriceGroup_Code.SQLToVB(rs.rdoColumns("PriceGroupCode"))
                        ' A linked ticket outside TLs counts as having none, so the whole
                        ' MainQuantity goes to the non-insured total at the ValSansAss rate.
                        Found = GSTATEGSGLobal_definst.GSTA.FindValForInsDayByPG(ValJ)
                        If Found Then
                            DJA.QteNonAss = DJA.QteNonAss + CInt(rs.rdoColumns("MainQuantity").Value) * CInt(Unit.NumberOfRefUnit.Value) * CInt(rs.rdoColumns("MainUsage").Value)
                            DJA.Montant.Value = DJA.Montant.Value + CInt(rs.rdoColumns("MainQuantity").Value) * ValJ.ValSansAss.Value * Unit.NumberOfRefUnit.Value * CInt(rs.rdoColumns("MainUsage").Value)
                        End If
                    End If
                Else
                    'Sinon, recherche la valeur assurée
                    ValJ.PriceGroup_Code.SQLToVB(rs.rdoColumns("PriceGroupCode"))
                    ' A main line with no linked line is likewise entirely non-insured.
                    Found = GSTATEGSGLobal_definst.GSTA.FindValForInsDayByPG(ValJ)
                    If Found Then
                        DJA.QteNonAss = DJA.QteNonAss + CInt(rs.rdoColumns("MainQuantity").Value) * CInt(Unit.NumberOfRefUnit.Value) * CInt(rs.rdoColumns("MainUsage").Value)
                        DJA.Montant.Value = DJA.Montant.Value + CInt(rs.rdoColumns("MainQuantity").Value) * ValJ.ValSansAss.Value * Unit.NumberOfRefUnit.Value * CInt(rs.rdoColumns("MainUsage").Value)
                    End If
                End If
            End If
            rs.MoveNext()
        Loop


        rs.Close()

        ' The last day never meets a date change inside the loop, so it is written here under the
        ' same positive-amount rule.
        If DJA.Montant.Value > 0 Then
            'ajoute le dernier journal dans la table temporaire
            DJA.QteTotale = DJA.QteAss + DJA.QteNonAss
            ToBeProceed = GSTATEGSGLobal_definst.GSTA.AddnewInsDay(DJA, True)
            If Not ToBeProceed Then
                MsgBox("Erreur sur l'insertion dans la table temporaire")
                MakeJournalJournée = False
                Exit Function
            End If
        End If

        ' ToBeProceed holds the last insert's result, or the query's success when no final day had
        ' to be written.
        MakeJournalJournée = ToBeProceed
End Function

''' <summary>
''' Enter in the end date box runs the same validation and printing as the validate button.
''' </summary>
Private Sub Fin_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fin.KeyDown
    If e.KeyCode = Keys.Return Then
        CMDVAlider_Click(CMDVAlider, New System.EventArgs())
    End If
End Sub

''' <summary>
''' Enter in the start date box does the same.
''' </summary>
Private Sub Debut_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Debut.KeyDown
	If e.KeyCode = Keys.Return Then
        CMDVAlider_Click(CMDVAlider, New System.EventArgs())
	End If
End Sub

End Class
