Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class FrmRepOrganismes
	Inherits System.Windows.Forms.Form

    Private Enum ELabel
        Ecopyright = 0
    End Enum
	Dim Copy As String

	Public Sub New()
		MyBase.New()
		' Only the first qualifying instance becomes the shared default instance; instances
		' created later leave it untouched.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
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

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FrmRepOrganismes
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Creates a new form when none exists or the stored one is disposed; raising the initializing
	''' flag makes the constructor register that new form as the default.
	''' </summary>
	Public Shared Property DefInstance() As FrmRepOrganismes
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FrmRepOrganismes()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FrmRepOrganismes)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 

	Private Sub CMDQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDQuit.Click
		
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' Runs the whole report: date check, temporary-table rebuild, then report launch. Any invalid
	''' input exits before the temporary rows are touched.
	''' </summary>
	Private Sub CMDVAlider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMDVAlider.Click
		Dim r As New GUI.GReportDoc
        Dim DateDebut As New GBasic.GBDate
        Dim DateFin As New GBasic.GBDate
        Dim EnteredEndDate As New GBasic.GBDate
		
		Dim SQLQuery As String
        Dim i, j As Integer
		Dim OK As Boolean
		Dim Mont As Single
		Dim Usage As Short
        Dim Qty As Short
		Dim ClauseWhere As String
        Dim RSaleOperation As GBasic.GMDBResultSet = Nothing
        Dim RComptmt As GBasic.GMDBResultSet = Nothing
        Dim AccpacBusiness As New GSTATE.GASSU
        Dim AssTmp As GSTATE.AssTmp
        Dim TicketFound As Boolean
        Dim TicketCode As String
        Dim NbRowComptmt, NbRowSaleOp As Integer
        Dim Ticket As GData.GTicket = New GData.GTicket()

		Cursor.Current = Cursors.WaitCursor 'WaitCursor

		If IsDate(MaskDDebut.Text) And IsDate(MaskDFin.Text) Then
            DateDebut.Value = MaskDDebut.Text
            EnteredEndDate.Value = MaskDFin.Text
            ' One day is added so that a start equal to the entered end still passes IsInfTo; for
            ' example start day N and end day N compare as N against N+1 and are accepted.
            DateFin.Value = DateTime.FromOADate(EnteredEndDate.Value.ToOADate() + 1)
            If Not DateDebut.IsInfTo(DateFin) Then
                MsgBox("Votre date de début est ultérieure à votre date de fin.")
                MaskDDebut.Focus()
                Exit Sub
            End If
            ' Removes the added day again, so the query's upper bound is the end date exactly as
            ' entered.
            DateFin.Value = DateTime.FromOADate(DateFin.Value.ToOADate() - 1)
        Else
            MsgBox("Vos dates ne sont pas valides. Essayez de nouveau!")
            MaskDDebut.Focus()
            Exit Sub
        End If

        ' Empties the temporary rows first so totals from an earlier run are not added into this
        ' one.
        OK = GSTATEGSGLobal_definst.GSTA.DeleteAllTmp(True)

		' group, adulte and enfant are not declared in this form; these reads fill them before
		' they are used in the query and the customer-type test.
		OK = GGlobal.Config.ReadString("Parameters", "group", "", group, False)
        OK = GGlobal.Config.ReadString("Parameters", "adulte", "", adulte, False)
		OK = GGlobal.Config.ReadString("Parameters", "enfant", "", enfant, False)

		OK = True
        SQLQuery = "SELECT DISTINCT Ticket_Code FROM GroupTicket "
        ' Doubling single quotes keeps the configured group code a valid SQL string literal.
        SQLQuery += "WHERE Group_Type = 'COMPT' AND Group_Code= '" & Replace(group, "'", "''") & "'"

		OK = GDataGDGlobal_definst.GD.ExecuteQueryWithResult(SQLQuery, RComptmt, NbRowComptmt)
		' With no ticket codes no report is opened; only the recordset cleanup at the end still
		' runs.
		If NbRowComptmt = 0 Then
			MsgBox("Le groupe des assurances ne contient aucun titre ou n'existe pas")
		Else

            RComptmt.MoveFirst()
            For i = 1 To NbRowComptmt
                TicketCode = RComptmt.rdoColumns("Ticket_Code").Value
                ' The sales recordset is reused for every ticket, so the previous ticket's result
                ' is closed before the next query.
                If (Not RSaleOperation Is Nothing) Then
                    RSaleOperation.Close()
                End If

                ' OK is overwritten by the sales query and by each temporary-row write, so one
                ' failed step stops the queries for all later tickets.
                If OK Then
                    ClauseWhere = "SELECT SaleOperation.TicketUsage, Sum(SaleOperation.TicketQuantity) as Qty, Sum(SaleOperation.Amount) as Mont "

                    ClauseWhere += "FROM CashState INNER JOIN SaleOperation ON "
                    ClauseWhere += "(CashState.InternalRef = SaleOperation.CashState_InternalRef) "
                    ClauseWhere += "AND (CashState.CompanyCode = SaleOperation.CompanyCode) "

                    'la suite de la clause where
                    ClauseWhere += "WHERE SaleOperation.TicketCode= '" & Replace(TicketCode, "'", "''")
                    ClauseWhere += "' AND SaleOperation.TicketCode is not null AND "

                    ' BETWEEN includes both bounds, so sales on the start and end days are
                    ' counted.
                    ClauseWhere += "CashState.AccountingDate between " & DateDebut.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType) & " and " & DateFin.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)

                    ' Grouping gives one row per usage, so each iteration of the inner loop
                    ' handles one usage value.
                    ClauseWhere += " GROUP BY SaleOperation.TicketUsage"

                    OK = GAccountGAGlobal_definst.GA.ExecuteQueryWithResult(ClauseWhere, RSaleOperation, NbRowSaleOp)
                    If NbRowSaleOp > 0 Then
                        RSaleOperation.MoveFirst()
                        For j = 1 To NbRowSaleOp
                            Usage = RSaleOperation.rdoColumns("TicketUsage").Value
                            Qty = RSaleOperation.rdoColumns("Qty").Value
                            Mont = RSaleOperation.rdoColumns("Mont").Value
                            ' The usage must be set before the rate lookup, which supplies the
                            ' unit rates used in the price lines below.
                            AccpacBusiness.duree = Usage
                            If Not GSTATEGSGLobal_definst.GSTA.FindInsuranceRate(AccpacBusiness) Then
                                MsgBox("Veuillez vérifier les durées d'usage par le menu 'Tarifs des répartitions par organismes'.")
                            Else
                                AssTmp = New GSTATE.AssTmp
                                AssTmp.duree = Usage
                                ' Whether a temporary row already exists for this usage decides
                                ' later between updating it and adding a new one.
                                TicketFound = GSTATEGSGLobal_definst.GSTA.FindTmp(AssTmp)
                                Ticket = GData.GDataProxy.GetTicket(New GBasic.GBString("59"), New GBasic.GBString(TicketCode), Usage)
                                If (Ticket Is Nothing) Then
                                    MsgBox(String.Format("Titre non trouvé (code={0})", TicketCode), MsgBoxStyle.Exclamation)
                                Else
                                    ' Only the configured child customer type goes to the child
                                    ' columns; every other type, adult or not, is counted as
                                    ' adult.
                                    If Ticket.CustomerType_Code.Value = enfant Then
                                        AssTmp.QuantiteE = AssTmp.QuantiteE + Qty
                                        AssTmp.MontantE.Value = AssTmp.MontantE.Value + Mont
                                        ' Each price is the running quantity times the unit rate,
                                        ' recomputed after each addition; for example a quantity
                                        ' of 5 at a rate of 4 gives 20.
                                        AssTmp.PrixCLUBEnfant.Value = AssTmp.QuantiteE * AccpacBusiness.CLUBEnfant.Value
                                        AssTmp.PrixSTGMEnfant.Value = AssTmp.QuantiteE * AccpacBusiness.STGMEnfant.Value
                                        AssTmp.PrixSTNFEnfant.Value = AssTmp.QuantiteE * AccpacBusiness.SNTFEnfant.Value
                                    Else
                                        AssTmp.QuantiteA = AssTmp.QuantiteA + Qty
                                        AssTmp.MontantA.Value = AssTmp.MontantA.Value + Mont
                                        AssTmp.PrixCLUBAdulte.Value = AssTmp.QuantiteA * AccpacBusiness.CLUBAdulte.Value
                                        AssTmp.PrixSTGMAdulte.Value = AssTmp.QuantiteA * AccpacBusiness.STGMAdulte.Value
                                        AssTmp.PrixSTNFAdulte.Value = AssTmp.QuantiteA * AccpacBusiness.SNTFAdulte.Value
                                    End If
                                    If TicketFound Then
                                        OK = GSTATEGSGLobal_definst.GSTA.UpdateTmp(AssTmp, True)
                                    Else
                                        OK = GSTATEGSGLobal_definst.GSTA.AddnewTmp(AssTmp, True)
                                    End If
                                End If
                            End If
                            ' Advances in every branch, including failed lookups, so the loop
                            ' stays in step with NbRowSaleOp.
                            RSaleOperation.MoveNext()
                        Next j
                    End If

                End If

                RComptmt.MoveNext()
            Next i

            ' Cycles the state connection after all temporary rows are written and before the
            ' report is opened.
            GSTATEGSGLobal_definst.GSTA.DisconnectGState()
            GSTATEGSGLobal_definst.GSTA.ConnectGState()

            ' Formula values are wrapped in single quotes so the report receives them as strings.
            r.FFormulas(0) = "DateDebut='" & DateDebut.Value & "'"
            ' EnteredEndDate still holds the end date as entered, so that is the date printed on the
            ' report.
            r.FFormulas(1) = "DateFin='" & EnteredEndDate.Value & "'"
            r.FFormulas(2) = "copyright='" & Copy & "'"

            ' PathFile is declared outside this form; the report file is resolved relative to
            ' G7Path.
            OK = GGlobal.Config.ReadString("Parameters", "report", "", PathFile, False)
            r.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & PathFile
            r.WindowState = FormWindowState.Maximized

            r.Destination = GUI.GReportViewer.DestinationEnum.GReportDestinationScreen 'destinary window.
            ' The report connects to the state data source with the current user's credentials, so
            ' it reads the temporary rows written above.
            r.Connect = "DSN=" & GSTATEGSGLobal_definst.GSTA.DSN & _
                    ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & _
                    GBasicGBGlobal_definst.GB.Password & ";"
            r.Action = 1 'print the report "Preview"
        End If

        ' Cleanup runs on both paths, including when the group had no tickets.
        If (Not RSaleOperation Is Nothing) Then
            RSaleOperation.Close()
        End If
        If (Not RComptmt Is Nothing) Then
            RComptmt.Close()
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub FrmRepOrganismes_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Call LoadMessage()

    End Sub

    Private Sub FrmRepOrganismes_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

    End Sub

    ''' <summary>
    ''' Runs at Load, so Copy is already set before any report is produced.
    ''' </summary>
    Private Sub LoadMessage()
        'Procedure to load the messages

        Me.Copy = GGlobal.MMessage.FindMessage(3, 0)

    End Sub

    ''' <summary>
    ''' Pressing Enter in the end-date box runs the same validation as clicking the button.
    ''' </summary>
    Private Sub MaskDFin_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaskDFin.KeyDown
        If e.KeyCode = Keys.Enter Then
            Call CMDVAlider_Click(CMDVAlider, New System.EventArgs())
        End If
    End Sub

	''' <summary>
	''' Enter in the start-date box also runs the full report, even if the end date has not been
	''' typed yet; the date check then rejects it.
	''' </summary>
	Private Sub MaskDDebut_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaskDDebut.KeyDown
		If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            Call CMDVAlider_Click(CMDVAlider, New System.EventArgs())
		End If
	End Sub
End Class
