''' <summary>
''' Example host of the ride contract component (008): it does the part of the program that loads
''' the component. It opens the general data, logs the cashier of the arguments in (none: the
''' rights are those of the installation), creates GGDCRide and calls Init, then shows its MDI main
''' window with the contract list as the dialog that opens, creates, copies and deletes contracts
''' and prints their list.
'''   GDCRideExample [cashier password]
''' </summary>
Module Program

    Friend Component As GDCRide.GGDCRide
    Friend Company As New GData.GCompany
    Friend Cashier As GData.GCashier

    Sub Main(ByVal Args() As String)
        Application.EnableVisualStyles()
        Dim GB As GBasic.GGBasic = (New GBasic.GBGlobal).GB
        Dim GD As GData.GGData = (New GData.GDGlobal).GD
        If Not GB.Init() OrElse Not GD.Init() OrElse Not GD.FindCompany(GD.CompanyCode, Company) Then
            Console.WriteLine("General data not found: " & GB.Error.ToString())
            Environment.Exit(1)
        End If
        If Args.Length >= 2 Then
            Cashier = New GData.GCashier
            If Not GD.Connect(Company.Code, New GBasic.GBString(Args(0)), New GBasic.GBString(Args(1)), False, Cashier, New GData.GCashDesk) Then
                Console.WriteLine("Login refused: " & GD.Error.ToString())
                Environment.Exit(1)
            End If
        End If

        Component = New GDCRide.GGDCRide
        Console.WriteLine("Init: " & Component.Init() & ", DSN " & Component.DSN)
        Console.WriteLine("Type: " & Component.GetContractType().ToString() & " " & Component.GetContractTypeName() & ", icon " & Component.GetIcon().Size.ToString())
        Dim Allowed As Boolean = If(Cashier Is Nothing, Component.IsAllowed(), Component.IsAllowed(Cashier))
        Console.WriteLine("Allowed: " & Allowed & ", update allowed: " & (Cashier IsNot Nothing AndAlso Component.IsUpdateAllowed(Cashier)))
        If Not Allowed Then
            MsgBox(Component.GetContractTypeName() & ": not allowed", MsgBoxStyle.Exclamation)
            Environment.Exit(2)
        End If
        Application.Run(New frmMain)
    End Sub

End Module

''' <summary>
''' The host's main window: the contract windows open in it. The component reaches MDIKey, MDIs
''' and IsOpen late-bound.
''' </summary>
Public Class frmMain
    Inherits Form

    ' Key of the next child window, and the open child windows by key
    Public MDIKey As Integer = 1
    Public MDIs As New Collection

    Public Sub New()
        IsMdiContainer = True
        Text = "Contracts"
        StartPosition = FormStartPosition.Manual
        Bounds = Screen.PrimaryScreen.WorkingArea
    End Sub

    ' A window of that type is still among the open children
    Public Function IsOpen(ByVal FormType As Type) As Boolean
        For Each Child As Form In MDIs
            If Child.GetType() Is FormType Then Return True
        Next
        Return False
    End Function

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        Call (New frmContractList(Me)).ShowDialog()
    End Sub

End Class

''' <summary>
''' The contracts of the host's company and of the companies of its configuration.
''' </summary>
Public Class frmContractList
    Inherits Form

    Private ReadOnly Main As frmMain
    Private ReadOnly lstContracts As New ListBox With {.Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 10)}
    Private ReadOnly lblDetail As New Label With {.Dock = DockStyle.Bottom, .Height = 60}
    Private ReadOnly txtCode As New TextBox With {.Width = 80, .Text = "*"}
    Private Contracts As GData.GCollectionGAbstractGContract

    Public Sub New(ByVal Main As frmMain)
        Me.Main = Main
        Text = Component.GetContractTypeName() & " - " & Company.Name.Value
        Icon = Component.GetIcon()
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.CenterScreen
        Dim Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 36}
        Buttons.Controls.Add(txtCode)
        For Each Command As String In {"Find", "Open", "New", "Copy", "Delete", "Print", "Quit"}
            Dim Button As New Button With {.Text = Command, .Width = 70}
            AddHandler Button.Click, AddressOf Command_Click
            Buttons.Controls.Add(Button)
        Next
        Controls.Add(lstContracts)
        Controls.Add(lblDetail)
        Controls.Add(Buttons)
        AddHandler lstContracts.SelectedIndexChanged, AddressOf ShowDetail
        AddHandler lstContracts.DoubleClick, Sub() Command_Click(Buttons.Controls(2), EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible Then LoadContracts()
    End Sub

    Private Sub LoadContracts()
        lstContracts.Items.Clear()
        Component.FindAllContracts(Company, Contracts)
        For Each Contract As GData.GAbstractGContract In Contracts
            lstContracts.Items.Add(Contract.CompanyCode.Value & " " & Contract.Code.Value.PadRight(6) & Contract.Label.Value)
        Next
        Console.WriteLine("FindAllContracts: " & Contracts.Count & " contract(s)")
    End Sub

    Private ReadOnly Property Selected() As GDCRide.GContract
        Get
            If lstContracts.SelectedIndex < 0 Then Return Nothing
            Return Contracts(lstContracts.SelectedIndex + 1)
        End Get
    End Property

    ' The sale price groups of the contract with their valuation price group
    Private Sub ShowDetail(ByVal sender As Object, ByVal e As EventArgs)
        Dim Contract As GDCRide.GContract = Selected
        If Contract Is Nothing Then Exit Sub
        Dim PGList As GBasic.GCollectionGCodeAndCompany = Nothing
        Dim Text As String = "Sale price groups:"
        Contract.GetSalePriceGroupeList(PGList)
        For Each PG As GBasic.GCodeAndCompany In PGList
            Dim Valuation As GBasic.GCodeAndCompany = Contract.ValorisationPriceGroup(New GBasic.GBString(PG.CompanyCode), New GBasic.GBString(PG.Code))
            Text = Text & " " & PG.CompanyCode & "-" & PG.Code & If(Valuation Is Nothing, "", " -> " & Valuation.CompanyCode & "-" & Valuation.Code)
        Next
        Text = Text & vbCrLf & "Valuation price groups:"
        For Each PG As GBasic.GCodeAndCompany In Contract.ValPriceGroup()
            Text = Text & " " & PG.CompanyCode & "-" & PG.Code
        Next
        lblDetail.Text = Text
        Console.WriteLine(Contract.Code.Value & ": " & Text.Replace(vbCrLf, "; "))
    End Sub

    Private Sub Command_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Contract As GData.GAbstractGContract = Selected
        Select Case CType(sender, Button).Text
            Case "Find"
                Contract = Nothing
                If Not Component.FindContract(Company.Code, New GBasic.GBString(txtCode.Text), Contract) Then
                    Console.WriteLine("FindContract " & txtCode.Text & ": " & Component.Error_Renamed.ToString())
                    GUI.GErrorMessage.Display(Component.Error_Renamed, True, "")
                    Exit Sub
                End If
                Console.WriteLine("FindContract " & txtCode.Text & ": " & Contract.Label.Value)
                OpenContract(Contract, False)
            Case "Open"
                If Contract IsNot Nothing Then OpenContract(Contract, False)
            Case "New"
                OpenContract(Component.CreateContract(), False)
            Case "Copy"
                If Contract IsNot Nothing Then OpenContract(Contract, True)
            Case "Delete"
                If Contract Is Nothing OrElse MsgBox("Delete " & Contract.Code.Value & "?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
                Console.WriteLine("Delete " & Contract.Code.Value & ": " & Contract.Delete(True))
                LoadContracts()
            Case "Print"
                Component.PrintReport(Company, New GBasic.GCollectionGCodeAndCompany, txtCode.Text, "")
            Case "Quit"
                DialogResult = DialogResult.Cancel
                Main.BeginInvoke(New MethodInvoker(AddressOf Main.Close))
        End Select
    End Sub

    ' Ends the dialog (DialogResult: Mono leaves the main window disabled after a dialog that only
    ' hides), then shows the contract's window, or brings its open window to the front
    Private Sub OpenContract(ByVal Contract As GData.GAbstractGContract, ByVal CreateFrom As Boolean)
        Dim Open As Form = Contract.IsOpen(Main.MDIs)
        DialogResult = DialogResult.OK
        If Open IsNot Nothing AndAlso Not CreateFrom Then
            Open.Activate()
        Else
            Contract.Show(Main, Me, Cashier, CreateFrom, Company)
        End If
    End Sub

End Class
