' The ride contract component on the test tree (G7ROOT, ODBCINI) as a host joins it: the general
' data of company 59 opened, GGDCRide created and started; its contracts in DB\GDCRide.MDB (seed:
' HOTEL, sale price groups AD and CH, valued as VA and VC), their window in a host main window.
Public Class GDCRideTests

    ''' <summary>
    ''' One shared component instance serves every test; its Error_Renamed holds the last failure,
    ''' and the tests read the message and Info back from it.
    ''' </summary>
    Private Shared ReadOnly Component As New GGDCRide
    Private Shared ReadOnly Company As New GData.GCompany
    ''' <summary>
    ''' Shared fields initialize in declaration order, so Start runs after Component and Company
    ''' exist; declaring this field above them would make Start use Nothing.
    ''' </summary>
    Private Shared ReadOnly Started As Boolean = Start()

    Private Shared Function Start() As Boolean
        Dim GD As GData.GGData = (New GData.GDGlobal).GD
        ' The AndAlso chain stops at the first failing step: the basic layer, then the general
        ' data, then the lookup of the configured company into Company, then the component's own
        ' Init, which registers its database; any failure gives False.
        Return (New GBasic.GBGlobal).GB.Init(True) AndAlso GD.Init() AndAlso GD.FindCompany(GD.CompanyCode, Company) AndAlso Component.Init()
    End Function

    Public Sub New()
        ' Each test's constructor asserts the shared setup, so a failed start fails every test at
        ' once instead of later on a Nothing.
        Assert.True(Started)
    End Sub

    ''' <summary>
    ''' Connect fills the new cashier for the given user and password on Company, with a new cash
    ''' desk each call; the assert stops the test if the logon is refused.
    ''' </summary>
    Private Shared Function Cashier(ByVal User As String, ByVal Password As String) As GData.GCashier
        Cashier = New GData.GCashier
        ' The returned cashier carries the rights that IsAllowed and IsUpdateAllowed read.
        Assert.True((New GData.GDGlobal).GD.Connect(Company.Code, New GBasic.GBString(User), New GBasic.GBString(Password), False, Cashier, New GData.GCashDesk))
    End Function

    Private Shared Function Find(ByVal CompanyCode As String, ByVal Code As String) As GContract
        Dim Contract As GData.GAbstractGContract = Nothing
        ' FindContract returns False for an unknown key, and the test then sees Nothing; the
        ' component's error keeps "Contract not found" with the key as Info, company and code
        ' joined by a space.
        If Not Component.FindContract(New GBasic.GBString(CompanyCode), New GBasic.GBString(Code), Contract) Then Return Nothing
        ' CType throws if the component returns a contract of another class.
        Return CType(Contract, GContract)
    End Function

    ' The rows of the contract database that SQL selects, each as its values joined by spaces
    Private Shared Function Rows(ByVal SQL As String) As List(Of String)
        Dim RS As GBasic.GMDBResultSet = Nothing
        Dim n As Integer
        ' The query must name its one column r, because each row is read by that name; the count
        ' in n is not used.
        Assert.True(Component.ExecuteQueryWithResult(SQL, RS, n))
        Rows = New List(Of String)
        ' An empty result gives an empty list, which Assert.Empty checks after a delete.
        Do Until RS.EOF
            Rows.Add(RS.rdoColumns("r").Value.ToString())
            RS.MoveNext()
        Loop
    End Function

    ' Runs Action answering each message box it shows with Answer; returns their texts
    Private Shared Function Messages(ByVal Answer As DialogResult, ByVal Action As Action) As List(Of String)
        Dim Shown As New List(Of String)
        ' A WinForms timer ticks on the UI thread, so it runs while the modal box of Action pumps
        ' messages; every 100 ms it scans the open forms.
        Using Timer As New Timer With {.Interval = 100}
            AddHandler Timer.Tick, Sub()
                                       ' OpenForms is copied with ToList before the loop, since
                                       ' answering a box closes it and changes that collection
                                       ' during the scan.
                                       For Each Box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If Box.GetType().Name = "MessageBoxForm" Then
                                               ' The box text sits in a non-public instance field
                                               ' read by reflection; if a form of that type name
                                               ' lacks the field, GetField gives Nothing and
                                               ' GetValue throws.
                                               Shown.Add(CStr(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)))
                                               ' Setting DialogResult closes the modal box, and
                                               ' MessageBox.Show returns Answer to the window's
                                               ' code.
                                               Box.DialogResult = Answer
                                           End If
                                       Next
                                   End Sub
            Timer.Start()
            ' Action runs synchronously; disposing the timer right after means no later box is
            ' answered by this call.
            Action()
        End Using
        Return Shown
    End Function

    ' Opens the window of Contract in a new host main window, as the host does
    Private Shared Function Open(ByVal Contract As GData.GAbstractGContract, ByVal CreateFrom As Boolean) As mdiContract
        ' The contract window reads MDIKey, MDIs and IsOpen from its host, and HostForm supplies
        ' them.
        Dim Main As New HostForm
        Main.Show()
        ' CHEF1 has update rights, so the window opens editable for company 59; with CreateFrom
        ' True it starts a new contract filled from Contract, as the copy test shows.
        Open = CType(Contract.Show(Main, Nothing, Cashier("CHEF1", "chef"), CreateFrom, Company), mdiContract)
        ' DoEvents lets the pending load and layout messages run before the test reads the
        ' controls.
        Application.DoEvents()
    End Function

    ' Sets a cell of the price group link grid as a user does
    Private Shared Sub SetCell(ByVal Window As mdiContract, ByVal Row As Integer, ByVal Column As Integer, ByVal Value As Object)
        ' The first child control of TDBGrid1 is the DataGridView behind it; columns used here are
        ' 0 for the price group text, 2 for the used flag (0 or 1) and 3 for the valuation as
        ' "code|company".
        Dim Grid As DataGridView = CType(Window.TDBGrid1.Controls(0), DataGridView)
        ' The cell becomes current before its value changes, as when a user clicks it and types.
        Grid.CurrentCell = Grid.Rows(Row).Cells(Column)
        Grid.Rows(Row).Cells(Column).Value = Value
    End Sub

    <Fact>
    Public Sub InitRegistersTheDatabaseAndFindsItsContracts()
        ' Init adds a [GDCRide] data source section to the ODBC ini file named by ODBCINI.
        Assert.Contains("[GDCRide]", File.ReadAllText(Environment.GetEnvironmentVariable("ODBCINI")))
        Dim List As GData.GCollectionGAbstractGContract = Nothing
        Assert.True(Component.FindAllContracts(Company, List))
        Assert.Contains("HOTEL", List.Select(Function(c) c.Code.Value))
        Assert.Equal("Hotel partners", Find("59", "HOTEL").Label.Value)
        Assert.Equal(GSDControl.IRide.RideForInvoicingModeEnum.emByTicket, Find("59", "HOTEL").InvoiceMode)

        Assert.Null(Find("59", "NONE"))
        Assert.Equal("Contract not found", Component.Error_Renamed.Message.Message)
        Assert.Equal("59 NONE", Component.Error_Renamed.Info)

        Assert.Equal(GData.GDeclaration.EContractCUType.ECTDGRideContract, Component.GetContractType())
        Assert.Equal("Ride contract", Component.GetContractTypeName())
        ' The component icon is 32 pixels wide, and CreateContract gives a contract with an empty
        ' code.
        Assert.Equal(32, Component.GetIcon().Width)
        Assert.Equal("", Component.CreateContract().Code.Value)
    End Sub

    <Fact>
    Public Sub RightsComeFromTheCashierAndWithoutOneFromTheLicensedServices()
        ' CHEF1 may read and update; CAIS1 may only read.
        Assert.True(Component.IsAllowed(Cashier("CHEF1", "chef")))
        Assert.True(Component.IsUpdateAllowed(Cashier("CHEF1", "chef")))
        Assert.True(Component.IsAllowed(Cashier("CAIS1", "caisse")))
        Assert.False(Component.IsUpdateAllowed(Cashier("CAIS1", "caisse")))
        ' no service key is licensed on this installation
        Assert.False(Component.IsAllowed())
    End Sub

    <Fact>
    Public Sub ContractIsSavedWithItsPriceGroupsAndLinksThenValuedUpdatedAndDeleted()
        Dim Contract As GContract = CType(Component.CreateContract(), GContract)
        Contract.CompanyCode.Value = "59"
        Contract.Code.Value = "T1"
        Contract.Label.Value = "Test"
        Contract.PriceGroup_CompanyCode.Value = "59"
        Contract.PrivilegedPriceGroup.Value = "SE"
        ' AddNew(True) writes the contract row; with PrivilegedPriceGroup SE, the same group is
        ' then added as a sale price group.
        Assert.True(Contract.AddNew(True))
        ' AddLinkPG writes one ContractPriceGroup row per sale price group of the contract.
        Assert.True(Contract.AddLinkPG(New GBasic.GBString("59"), New GBasic.GBString("SE"), True))
        Assert.True(Contract.AddLinkPG(New GBasic.GBString("59"), New GBasic.GBString("ST"), True))
        For Each Pair As String() In {New String() {"SE", "VA"}, New String() {"ST", "VA"}}
            ' A link maps a sale price group (IPriceGroup) to its valuation price group
            ' (RPriceGroup); ValorisationPriceGroup looks these rows up.
            Dim Link As New GContractPriceGroupLink
            Link.CompanyCode.Value = "59" : Link.ContractCode.Value = "T1"
            Link.IPriceGroup_CompanyCode.Value = "59" : Link.IPriceGroup_Code.Value = Pair(0)
            Link.RPriceGroup_CompanyCode.Value = "59" : Link.RPriceGroup_Code.Value = Pair(1)
            Assert.True(Link.AddNew(True))
        Next

        Dim Saved As GContract = Find("59", "T1")
        Assert.Equal("SE", Saved.PrivilegedPriceGroup.Value)
        ' Saving stamps InsertDate with the current day.
        Assert.Equal(Date.Today, Saved.InsertDate.Value)
        Dim Sale As GBasic.GCollectionGCodeAndCompany = Nothing
        Assert.True(Saved.GetSalePriceGroupeList(Sale))
        ' The list is sorted before comparing, since the order GetSalePriceGroupeList returns is
        ' not relied on.
        Assert.Equal({"59-SE", "59-ST"}, Sale.Select(Function(p) p.CompanyCode & "-" & p.Code).OrderBy(Function(s) s))
        ' the lookup trims the sale price group; each valuation price group once
        Assert.Equal("VA", Saved.ValorisationPriceGroup(New GBasic.GBString("59"), New GBasic.GBString(" ST ")).Code)
        ' AD is no sale price group of T1, so no valuation is found.
        Assert.Null(Saved.ValorisationPriceGroup(New GBasic.GBString("59"), New GBasic.GBString("AD")))
        ' SE and ST both map to VA, and ValPriceGroup lists VA a single time.
        Assert.Equal({"59-VA"}, Saved.ValPriceGroup().Select(Function(p) p.CompanyCode & "-" & p.Code))

        Saved.Label.Value = "Test 2"
        Assert.True(Saved.Update(True))
        Assert.Equal("Test 2", Find("59", "T1").Label.Value)

        Assert.True(Saved.Delete(True))
        Assert.Null(Find("59", "T1"))
        ' Delete also removes the contract's rows in both link tables; the UNION ALL query returns
        ' any that remain.
        Assert.Empty(Rows("SELECT Contract_Code AS r FROM ContractPriceGroup WHERE Contract_Code='T1' UNION ALL SELECT Contract_Code FROM ContractPriceGroupLink WHERE Contract_Code='T1'"))
    End Sub

    <Fact>
    Public Sub ContractWithoutCodeOrLabelIsNotSaved()
        Dim Contract As GContract = CType(Component.CreateContract(), GContract)
        Contract.CompanyCode.Value = "59"
        Contract.Code.Value = "T2"
        ' AddNew refuses a missing label; Update with an empty code refuses a missing code.
        ' Neither save leaves a T2 row.
        Assert.False(Contract.AddNew(True))
        Assert.Equal("The label is missing", Component.Error_Renamed.Message.Message)
        Contract.Code.Value = ""
        Contract.Label.Value = "No code"
        Assert.False(Contract.Update(True))
        Assert.Equal("The contract code is missing", Component.Error_Renamed.Message.Message)
        Assert.Null(Find("59", "T2"))
    End Sub

    <Fact>
    Public Sub NewContractWindowSavesOnlyWhenItsRulesHold()
        ' A new contract shows the code field and keeps OK off until the rules hold.
        Dim Window As mdiContract = Open(Component.CreateContract(), False)
        Assert.True(Window.mskCode.Visible)
        Assert.False(Window.cmdOK.Enabled)
        Window.mskCode.Text = "NEW1"
        Window.mskLabel.Text = "New contract"
        ' the first price group added is the privileged one, with an unused invoicing row
        For Each Code As String In {"SE", "ST"}
            ' List items start with the code and a space, e.g. "CH Children"; the space keeps a
            ' code from matching a longer code with the same start.
            Window.lstPG.SelectedIndex = Window.lstPG.FindString(Code & " ")
            Window.cmdAddPG.PerformClick()
        Next
        ' Only the first added group, SE, is checked as privileged.
        Assert.Equal(New Integer() {0}, Window.lstPGCustomer.CheckedIndices.Cast(Of Integer))
        Assert.False(Window.cmdOK.Enabled)

        ' a used row needs its valuation price group, which cannot be one of the contract's
        SetCell(Window, 0, 2, 1)
        Assert.False(Window.cmdOK.Enabled)
        ' ST is a price group of this contract, so choosing it as valuation shows one refusal
        ' message, and OK stays off.
        Dim Shown As List(Of String) = Messages(DialogResult.OK, Sub() SetCell(Window, 0, 3, "ST|59"))
        Assert.StartsWith("A valuation price group cannot be a price group of the contract <59-ST>", Shown.Single())
        Assert.False(Window.cmdOK.Enabled)
        SetCell(Window, 0, 3, "VA|59")
        Assert.True(Window.cmdOK.Enabled)
        ' Index 0 of the invoice mode list is by day, as the saved InvoiceMode shows.
        Window.cmbInvoiceMode.SelectedIndex = 0

        Window.cmdOK.PerformClick()
        ' OK saves and hides the window.
        Assert.False(Window.Visible)
        Dim Saved As GContract = Find("59", "NEW1")
        Assert.Equal("New contract", Saved.Label.Value)
        Assert.Equal("SE", Saved.PrivilegedPriceGroup.Value)
        Assert.Equal(GSDControl.IRide.RideForInvoicingModeEnum.emByDay, Saved.InvoiceMode)
        ' Only the used SE row produces a link (SE to VA); the sale groups SE and ST follow from
        ' the second SELECT.
        Assert.Equal({"SE VA", "SE", "ST"}, Rows("SELECT IPriceGroup_Code || ' ' || RPriceGroup_Code AS r FROM ContractPriceGroupLink WHERE Contract_Code='NEW1' UNION ALL SELECT PriceGroup_Code FROM ContractPriceGroup WHERE Contract_Code='NEW1'"))
        Assert.True(Saved.Delete(True))
    End Sub

    <Fact>
    Public Sub CopiedContractKeepsThePriceGroupsOfItsModel()
        ' A copy of HOTEL brings its two sale groups, and OK is on once code and label are filled.
        Dim Window As mdiContract = Open(Find("59", "HOTEL"), True)
        Assert.Equal(2, Window.lstPGCustomer.Items.Count)
        Window.mskCode.Text = "COPY1"
        Window.mskLabel.Text = "Copy of the hotels"
        Assert.True(Window.cmdOK.Enabled)
        Window.cmdOK.PerformClick()
        ' The model keeps its label, and the copy maps CH to VC as HOTEL does.
        Assert.Equal("Hotel partners", Find("59", "HOTEL").Label.Value)
        Dim Copy As GContract = Find("59", "COPY1")
        Assert.Equal("VC", Copy.ValorisationPriceGroup(New GBasic.GBString("59"), New GBasic.GBString("CH")).Code)
        Assert.True(Copy.Delete(True))
    End Sub

    <Fact>
    Public Sub CancelAsksBeforeLosingChanges()
        ' An existing contract hides the code field; Cancel with no change closes without any
        ' message.
        Dim Window As mdiContract = Open(Find("59", "HOTEL"), False)
        Assert.False(Window.mskCode.Visible)
        Assert.Empty(Messages(DialogResult.No, Sub() Window.cmdCancel.PerformClick()))
        Assert.False(Window.Visible)

        Window = Open(Find("59", "HOTEL"), False)
        Window.mskLabel.Text = "Changed"
        ' After a change, Cancel asks; No keeps the window open, and Yes closes it without saving.
        Assert.Equal({"Quit without saving the changes?"}, Messages(DialogResult.No, Sub() Window.cmdCancel.PerformClick()))
        Assert.True(Window.Visible)
        Assert.Single(Messages(DialogResult.Yes, Sub() Window.cmdCancel.PerformClick()))
        Assert.False(Window.Visible)
        Assert.Equal("Hotel partners", Find("59", "HOTEL").Label.Value)
    End Sub

    <Fact>
    Public Sub RemovedPriceGroupTakesItsRowAndTheRowsLeftDecideTheSave()
        Dim Window As mdiContract = Open(Find("59", "HOTEL"), False)
        Dim Grid As DataGridView = CType(Window.TDBGrid1.Controls(0), DataGridView)
        ' CH's row unused: only AD's row is used, and removing AD leaves no used row to save
        SetCell(Window, 1, 2, 0)
        Assert.True(Window.cmdOK.Enabled)
        Window.lstPGCustomer.SelectedIndex = 0
        ' Index 0 is AD; deleting it asks once and, on Yes, also drops AD's grid row.
        Assert.Single(Messages(DialogResult.Yes, Sub() Window.cmdDeletePG.PerformClick()))
        Assert.Equal({"CH Children"}, Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)))
        ' No used row is left, so OK turns off.
        Assert.False(Window.cmdOK.Enabled)
        Assert.Single(Messages(DialogResult.Yes, Sub() Window.cmdCancel.PerformClick()))
    End Sub

    <Fact>
    Public Sub ContractOfAnotherCompanyOpensReadOnlyWithItsLinks()
        ' Raw rows create a company 60 contract whose link maps its group FA to VA of company 59.
        Assert.True(Component.ExecuteQuery("INSERT INTO Contract VALUES ('60', 'OTHER', 'Other company', '2025-11-01', '2025-11-01', '', '', 0, NULL)"))
        Assert.True(Component.ExecuteQuery("INSERT INTO ContractPriceGroupLink VALUES ('60', 'OTHER', '60', 'FA', '59', 'VA')"))
        Try
            Dim Window As mdiContract = Open(Find("60", "OTHER"), False)
            ' A contract of another company opens read-only and shows its company label; its link
            ' row still shows FA and "VA|59".
            Assert.False(Window.mskLabel.Enabled)
            Assert.False(Window.cmdAddPG.Enabled)
            Assert.True(Window.lblCompanyCodeValue.Visible)
            Assert.False(Window.cmdOK.Enabled)
            Dim Row As DataGridViewRow = CType(Window.TDBGrid1.Controls(0), DataGridView).Rows(0)
            Assert.Equal({"FA", "VA|59"}, {Row.Cells(0).Value, Row.Cells(3).Value})
            Window.Close()
        Finally
            ' The Finally block removes the company 60 rows even when an assert fails, links
            ' before the contract.
            Assert.True(Component.ExecuteQuery("DELETE FROM ContractPriceGroupLink WHERE CompanyCode='60'"))
            Assert.True(Component.ExecuteQuery("DELETE FROM Contract WHERE CompanyCode='60'"))
        End Try
    End Sub

    <Fact>
    Public Sub ContractListReportSelectsTheFilteredContractsOfTheConfiguration()
        ' "HO*" filters on contract code; the report shows the filtered title, the company line,
        ' HOTEL and its valuation VA.
        Component.PrintReport(Company, New GBasic.GCollectionGCodeAndCompany, "HO*", "")
        ' The newest viewer is the one this call opened.
        Dim Viewer As GUI.GReportViewer = Application.OpenForms.OfType(Of GUI.GReportViewer).Last()
        Dim Text As String = Viewer.CrystalReportViewer1.Controls(0).Text
        Viewer.Close()
        Assert.StartsWith("Ride contracts (filtered)", Text)
        Assert.Contains("FRHCompany: Station (59)", Text)
        Assert.Contains("HOTEL", Text)
        Assert.Contains("VA", Text)
        ' No contract code here starts with X, so HOTEL is absent.
        Component.PrintReport(Company, New GBasic.GCollectionGCodeAndCompany, "X*", "")
        Viewer = Application.OpenForms.OfType(Of GUI.GReportViewer).Last()
        Assert.DoesNotContain("HOTEL", Viewer.CrystalReportViewer1.Controls(0).Text)
        Viewer.Close()
    End Sub

End Class

''' <summary>
''' The host's main window as the contract window reaches it: MDIKey, MDIs, IsOpen.
''' </summary>
Public Class HostForm
    Inherits Form

    ''' <summary>
    ''' The contract window reads MDIKey, which starts at 1, and MDIs holds the host's child
    ''' windows.
    ''' </summary>
    Public MDIKey As Integer = 1
    Public MDIs As New Collection

    Public Sub New()
        ' As an MDI container, the host can hold the contract window as a child.
        IsMdiContainer = True
    End Sub

    Public Function IsOpen(ByVal FormType As Type) As Boolean
        ' The comparison is on the exact type with Is, so a subclass of FormType does not count as
        ' open.
        Return MDIs.Cast(Of Form).Any(Function(f) f.GetType() Is FormType)
    End Function
End Class
