''' <summary>
''' Reads and writes contract rows and their price-group rows through the shared MDB database
''' helper, and prints a contract list report. Each write method builds one SQL string from the
''' typed fields of its argument. When GCommit is True, it wraps the work in its own transaction. On
''' failure it fills the shared GDCRI.Error_Renamed record for the caller. Contract lookups select
''' the columns named by GetFieldList and copy each row through InitWithResult, while link lookups
''' select a fixed six-column list read by InitContractPriceGroupLink. The two sets of columns must
''' stay in step with their readers. Contract deletion removes dependent ContractPriceGroupLink and
''' ContractPriceGroup rows before the Contract row.
''' </summary>
Friend Class GMRideContract

    ''' <summary>
    ''' Used as indices into the report's formula slots, and ETitle also as the parameter slot;
    ''' values run 0 to 6, and PrintContractList reaches slots 7 to 10 as EFRHSalePG plus 1 to 4.
    ''' </summary>
    Private Enum EReportContractList
        ETitle = 0
        EFRHCustomerCode
        EFRHFactPG
        EFRHValPG
        EFRHSale
        EFRHInvoicing
        EFRHSalePG
    End Enum

    Private Enum Error_Renamed
        EFindContract = 0
    End Enum

    ''' <summary>
    ''' Inserts one Contract row from the given object and returns True when the statement
    ''' succeeded; with GCommit False the caller is expected to own any surrounding transaction.
    ''' </summary>
    Public Function AddNewContract(ByVal Contract As GContract, ByVal GCommit As Boolean) As Boolean
        Dim MyOk As Boolean = True
        Dim MySQL As String

        ' The column list and the VALUES list are built in the same order, so a column added here
        ' needs its value added at the same position below.
        MySQL = "INSERT INTO Contract(CompanyCode,Code,Label,InsertDate,UpdateDate"
        MySQL = MySQL & ",PrivPG_CompanyCode,PrivilegedPriceGroup,InvoiceMode)"
        MySQL = MySQL & "VALUES (" & (Contract.CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (Contract.Code.VBtoSQL)
        MySQL = MySQL & "," & (Contract.Label.VBtoSQL)
        ' Dates go through DateVBtoSQL with MDB.BaseType, so the literal is formatted for
        ' whichever database type the helper is connected to.
        MySQL = MySQL & "," & (Contract.InsertDate.DateVBtoSQL(MDB.BaseType))
        MySQL = MySQL & "," & (Contract.UpdateDate.DateVBtoSQL(MDB.BaseType))
        MySQL = MySQL & "," & (Contract.PriceGroup_CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (Contract.PrivilegedPriceGroup.VBtoSQL)
        ' InvoiceMode is written as a bare number from CStr, with no quoting, unlike the string
        ' fields.
        MySQL = MySQL & "," & (CStr(Contract.InvoiceMode))
        MySQL = MySQL & ")"

        ' MyOk starts True, so with GCommit False the statement runs directly; with GCommit True a
        ' failed BeginTransaction skips the statement and the method returns False.
        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If GCommit Then
            ' EndTransaction receives the outcome, so the transaction this method opened is closed
            ' according to whether the insert succeeded.
            MDB.EndTransaction(MyOk)
        End If

        ' Only the failure path writes the shared error record, identified by company and contract
        ' code; on success the record is left as it was.
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = "GMRideContract"
            GDCRI.Error_Renamed.Method = "AddNewContract"
            GDCRI.Error_Renamed.Info = Contract.CompanyCode.Value & " " & Contract.Code.Value
        End If

        AddNewContract = MyOk
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of the Contract row matching the object's company and code; a
    ''' key that matches no row is not reported as an error here.
    ''' </summary>
    Public Function UpdateContract(ByVal Contract As GContract, ByVal GCommit As Boolean) As Boolean
        Dim MyOk As Boolean
        Dim MySQL As String
        Dim RD_Date As New GBasic.GBDate

        MyOk = True
        RD_Date.Value = Now()

        ' CompanyCode and Code are not in the SET list, so this method cannot move a contract to
        ' another key.
        MySQL = "UPDATE Contract SET Label=" & (Contract.Label.VBtoSQL)
        MySQL = MySQL & ",InsertDate=" & (Contract.InsertDate.DateVBtoSQL(MDB.BaseType))
        MySQL = MySQL & ",UpdateDate=" & (Contract.UpdateDate.DateVBtoSQL(MDB.BaseType))
        MySQL = MySQL & ",PrivPG_CompanyCode=" & (Contract.PriceGroup_CompanyCode.VBtoSQL)
        MySQL = MySQL & ",PrivilegedPriceGroup=" & Contract.PrivilegedPriceGroup.VBtoSQL()
        MySQL = MySQL & ",InvoiceMode=" & (CStr(Contract.InvoiceMode))
        ' No operator is written before VBtoSQLEgal, so that helper supplies both the comparison
        ' and the literal.
        MySQL = MySQL & " WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Code" & (Contract.Code.VBtoSQLEgal)

        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = "GMRideContract"
            GDCRI.Error_Renamed.Method = "UpdateContract"
            GDCRI.Error_Renamed.Info = Contract.CompanyCode.Value & " " & Contract.Code.Value
        End If

        UpdateContract = MyOk
    End Function

    ''' <summary>
    ''' Removes a contract and the rows that refer to it, stopping at the first failed statement and
    ''' returning False.
    ''' </summary>
    Public Function DeleteContract(ByVal Contract As GContract, ByVal GCommit As Boolean) As Boolean
        Dim MyOk As Boolean = True
        Dim MySQL As String

        ' The transaction is opened before any delete, so with GCommit True all three statements
        ' share it.
        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            ' Link rows and price-group rows for this contract are deleted before the Contract row
            ' itself, so no dependent row is left pointing at a removed contract.
            MySQL = "DELETE FROM ContractPriceGroupLink WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
            MySQL = MySQL & " AND Contract_Code" & (Contract.Code.VBtoSQLEgal)
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If MyOk Then
            MySQL = "DELETE FROM ContractPriceGroup WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
            MySQL = MySQL & " AND Contract_Code" & (Contract.Code.VBtoSQLEgal)
            MyOk = MDB.ExecuteQuery(MySQL)
        End If

        If MyOk Then
            MySQL = "DELETE FROM Contract WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
            MySQL = MySQL & " AND Code" & (Contract.Code.VBtoSQLEgal)
            MyOk = MDB.ExecuteQuery(MySQL)
        End If

        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = "GMRideContract"
            GDCRI.Error_Renamed.Method = "DeleteContract"
            GDCRI.Error_Renamed.Info = Contract.CompanyCode.Value & " " & Contract.Code.Value
        End If

        DeleteContract = MyOk
    End Function

    ''' <summary>
    ''' Loads every contract of a company into a new collection; an empty table yields an empty list
    ''' and True, and a failed query yields an empty list and False.
    ''' </summary>
    Public Function FindAllContracts(ByVal Company As GData.GCompany, ByRef List As GData.GCollectionGAbstractGContract) As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim cont As GContract
        Dim Found As Boolean
        Dim Ok As Boolean
        Dim Rows As Integer

        ' The ByRef list is replaced before the query runs, so the caller never sees stale
        ' entries, even on failure.
        List = New GData.GCollectionGAbstractGContract
        Ok = True
        MySQL = "SELECT " & (Me.GetFieldList)
        ' The company filter comes from the company object itself rather than from a code string,
        ' unlike the single-contract lookups below.
        MySQL = MySQL & " FROM Contract WHERE CompanyCode" & (Company.ConfigCodeToSQLEgal(True))

        Ok = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        If Ok Then
            ' The result set is walked with EOF and MoveNext; each row gets its own GContract so
            ' list entries do not share state.
            Found = Not myResult.EOF
            While Found
                cont = New GContract
                Me.InitWithResult(myResult, cont)
                List.Add(cont)
                myResult.MoveNext()
                Found = Not myResult.EOF
            End While
            myResult.Close()
        End If

        FindAllContracts = Ok
    End Function

    ''' <summary>
    ''' Looks up one contract by company and code; Contract is only assigned when exactly one row
    ''' comes back.
    ''' </summary>
    Public Function FindContract(ByVal CompanyCode As GBasic.GBString, ByVal Code As GBasic.GBString, ByRef Contract As GContract) As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Ok As Boolean
        Dim Rows As Integer
        MySQL = "SELECT " & (Me.GetFieldList)
        MySQL = MySQL & " FROM Contract WHERE CompanyCode" & (CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Code" & (Code.VBtoSQLEgal)

        Ok = True
        Ok = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        If Ok Then
            ' Zero rows and several rows are both treated as failure: the error record is
            ' initialised from message 1 of MMessage, and Ok becomes False.
            If Rows <> 1 Then
                Call GDCRI.Error_Renamed.Init(MMessage, 1, 0, GBasic.GDeclaration.EErrorLevel.ELError, "GMRideContract", "FindContract", CompanyCode.Value & " " & Code.Value)
                Ok = False
            Else
                ' A new instance is created here, so the caller may pass Contract as Nothing.
                Contract = New GContract
                Me.InitWithResult(myResult, Contract)
            End If
        End If

        ' Errors from closing the result set are suppressed for the rest of the method, so the
        ' return value depends only on the query and the row count.
        On Error Resume Next
        myResult.Close()

        FindContract = Ok
    End Function

    ''' <summary>
    ''' Looks up the single contract of a company whose ContractCustomer_Code matches the given
    ''' customer, using the same exactly-one-row rule as FindContract.
    ''' </summary>
    Public Function FindContractWithCustomer(ByVal CompanyCode As GBasic.GBString, ByVal CustomerCode As GBasic.GBString, ByRef Contract As GContract) As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Ok As Boolean
        Dim Rows As Integer
        MySQL = "SELECT " & (Me.GetFieldList)
        MySQL = MySQL & " FROM Contract WHERE CompanyCode" & (CompanyCode.VBtoSQLEgal)
        ' ContractCustomer_Code is only used as a filter; it is not in GetFieldList, so it is not
        ' copied into the object.
        MySQL = MySQL & " AND ContractCustomer_Code" & (CustomerCode.VBtoSQLEgal)

        Ok = True
        Ok = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        If Ok Then
            If Rows <> 1 Then
                Call GDCRI.Error_Renamed.Init(MMessage, 1, 0, GBasic.GDeclaration.EErrorLevel.ELError, "GMRideContract", "FindContract", CompanyCode.Value & " " & CustomerCode.Value)
                Ok = False
            Else
                ' No new instance is made here: the caller's Contract must already exist, since
                ' InitWithResult writes into its fields.
                Me.InitWithResult(myResult, Contract)
            End If
        End If

        If myResult IsNot Nothing Then myResult.Close()

        FindContractWithCustomer = Ok
    End Function

    ''' <summary>
    ''' Copies the current row into an existing contract; the column names read here must all be
    ''' present in GetFieldList.
    ''' </summary>
    Private Sub InitWithResult(ByVal result As GBasic.GMDBResultSet, ByRef Contract As GContract)
        Contract.CompanyCode.SQLToVB(result.rdoColumns("CompanyCode"))
        Contract.Code.SQLToVB(result.rdoColumns("Code"))
        Contract.Label.SQLToVB(result.rdoColumns("Label"))
        Contract.InsertDate.SQLToVB(result.rdoColumns("InsertDate"))
        Contract.UpdateDate.SQLToVB(result.rdoColumns("UpdateDate"))
        Contract.PriceGroup_CompanyCode.SQLToVB(result.rdoColumns("PrivPG_CompanyCode"))
        Contract.PrivilegedPriceGroup.SQLToVB(result.rdoColumns("PrivilegedPriceGroup"))
        ' InvoiceMode takes the raw column value, relying on the implicit conversion to the
        ' property's type rather than an SQLToVB helper.
        Contract.InvoiceMode = result.rdoColumns("InvoiceMode").Value
    End Sub

    ''' <summary>
    ''' Collects the company and code pairs stored in ContractPriceGroup for one contract into a new
    ''' collection, in the order the database returns them and without removing duplicates.
    ''' </summary>
    Public Function GetSalePriceGroupeList(ByVal contract As GContract, ByRef PGList As GBasic.GCollectionGCodeAndCompany) As Boolean
        Dim MyOk As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Rows As Integer
        Dim PG As GBasic.GCodeAndCompany
        ' One GBString serves as a converter for every column of every row; only its Value is
        ' copied out, so reusing it does not tie the list items together.
        Dim BS As New GBasic.GBString

        MyOk = True
        PGList = New GBasic.GCollectionGCodeAndCompany


        MySQL = "SELECT PriceGroup_CompanyCode,PriceGroup_Code FROM ContractPriceGroup"
        MySQL = MySQL & " WHERE CompanyCode" & (contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (contract.Code.VBtoSQLEgal)
        MyOk = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)

        If MyOk Then
            While Not myResult.EOF
                PG = New GBasic.GCodeAndCompany
                BS.SQLToVB(myResult.rdoColumns("PriceGroup_Code").Value)
                PG.Code = BS.Value
                BS.SQLToVB(myResult.rdoColumns("PriceGroup_CompanyCode").Value)
                PG.CompanyCode = BS.Value
                PGList.Add(PG)
                myResult.MoveNext()
            End While
            myResult.Close()
        End If

        GetSalePriceGroupeList = MyOk
    End Function

    ''' <summary>
    ''' Shared column list for all Contract SELECTs; its names must match those read in
    ''' InitWithResult.
    ''' </summary>
    Private Function GetFieldList() As String
        GetFieldList = "CompanyCode,Code,Label,InsertDate,UpdateDate,PrivPG_CompanyCode,PrivilegedPriceGroup,InvoiceMode"
    End Function

    ''' <summary>
    ''' Adds one ContractPriceGroup row linking the contract to a price group, passed as company and
    ''' code; no check for an existing row is made before inserting.
    ''' </summary>
    Public Function AddLinkPG(ByVal Contract As GContract, ByVal PriceGroupCompany As GBasic.GBString, ByVal PriceGroupCode As GBasic.GBString, ByVal GCommit As Boolean) As Boolean
        Dim MyOk As Boolean
        Dim MySQL As String

        MyOk = True
        MySQL = "INSERT INTO ContractPriceGroup (CompanyCode,Contract_Code,PriceGroup_CompanyCode,PriceGroup_Code)"
        MySQL = MySQL & " VALUES (" & (Contract.CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (Contract.Code.VBtoSQL)
        MySQL = MySQL & "," & (PriceGroupCompany.VBtoSQL)
        MySQL = MySQL & "," & (PriceGroupCode.VBtoSQL)
        MySQL = MySQL & ")"

        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = "GMRideContract"
            GDCRI.Error_Renamed.Method = "AddLinkPG"
            GDCRI.Error_Renamed.Info = Contract.CompanyCode.Value & " " & Contract.Code.Value
        End If

        AddLinkPG = MyOk
    End Function

    ''' <summary>
    ''' Clears all price-group rows of a contract from both ContractPriceGroup and
    ''' ContractPriceGroupLink, leaving the Contract row in place.
    ''' </summary>
    Public Function DeleteAllPG(ByVal Contract As GContract, ByVal GCommit As Boolean) As Boolean
        Dim MySQL As String
        Dim MyOk As Boolean


        MyOk = True
        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If

        ' The second delete runs only when the first succeeded, so a failure leaves the link table
        ' untouched.
        MySQL = "DELETE FROM ContractPriceGroup"
        MySQL = MySQL & " WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (Contract.Code.VBtoSQLEgal)
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If

        MySQL = "DELETE FROM ContractPriceGroupLink"
        MySQL = MySQL & " WHERE CompanyCode" & (Contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (Contract.Code.VBtoSQLEgal)
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If

        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = "GMRideContract"
            GDCRI.Error_Renamed.Method = "DeleteAllPG"
            GDCRI.Error_Renamed.Info = Contract.CompanyCode.Value & " " & Contract.Code.Value
        End If

        DeleteAllPG = MyOk
    End Function

    ''' <summary>
    ''' Builds and launches the contract list report for one company, optionally narrowed by a code
    ''' pattern, through a report document object configured step by step.
    ''' </summary>
    Private Sub PrintContractList(ByVal Company As GData.GCompany, ByVal ContractFilter As String, ByVal ReportSort As String, ByVal destination As GUI.GReportViewer.DestinationEnum)
        Dim MyFIle As String
        Dim R As GUI.GReportDoc
        Dim SL As String
        Dim T As String
        Dim MyOk As Boolean
        Dim Cont As GContract
        Dim ContFilter As GBasic.GBString

        MyFIle = ""
        Cont = New GContract
        R = New GUI.GReportDoc
        R.Reset()
        R.Destination = destination
        R.WindowState = System.Windows.Forms.FormWindowState.Maximized
        ' The report file name comes from configuration under Report/ContractList, with the given
        ' default, and is resolved under the application path G7Path.
        MyOk = Config.ReadString("Report", "ContractList", "DesignReport\RideContractList.rpt", MyFIle, False)
        R.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & MyFIle
        ' Connect is set twice: first while SubreportToChange names CUSTOMER, then after clearing
        ' it, so the sub-report uses GD.DSN and the main report uses GDCRI.DSN.
        R.SubreportToChange = "CUSTOMER"
        R.Connect = "DSN=" & GDataGDGlobal_definst.GD.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"
        R.SubreportToChange = ""
        R.Connect = "DSN=" & GDCRI.DSN & ";UID=" & GBasicGBGlobal_definst.GB.UserName & ";PWD=" & GBasicGBGlobal_definst.GB.Password & ";"

        ' selection formula
        '   Company
        SL = "{Contract.CompanyCode} " & (Company.ConfigCodeToSQLEgal(True))
        '   Code
        If ContractFilter <> "*" Then
            ContFilter = New GBasic.GBString
            ContFilter.Value = ContractFilter
            ' A filter of "*" adds no code clause, so every contract of the company is listed; any
            ' other filter is turned into a like criterion by TranslateLikeCriteria.
            SL = SL & " AND {Contract.Code} like " & (ContFilter.TranslateLikeCriteria(True))
        End If
        ' The selection formula is in the report's own syntax, with field references in braces,
        ' not SQL.
        R.SelectionFormula = SL

        ' Title
        T = MMessage.FindMessage(4, 0)
        ' A filtered report appends the translated Letter label to the title taken from message
        ' 4,0, and the same text serves as window and report title.
        If ContractFilter <> "*" Then T = T & " " & (GBasicGBGlobal_definst.GB.VBtoCR(GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGUIDGMLetter))))
        R.WindowTitle = T
        R.ReportTitle = T

        ' Each formula entry is "Name='text'", with the text passed through VBtoCR first, so
        ' quotes and similar characters in translated labels do not break the report formula.
        R.FFormulas(EReportContractList.ETitle) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGUIDGMNow))) & " : " & CStr(Now) & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
        R.FFormulas(EReportContractList.EFRHCustomerCode) = "FPFCopyRight='" & (GBasicGBGlobal_definst.GB.VBtoCR(GGPLApplication_definst.GetCopyright())) & "'"
        R.FFormulas(EReportContractList.EFRHFactPG) = "FRHCompany='" & Company.Name.VBtoCR & " (" & Company.Code.Value & ")'"
        R.FFormulas(EReportContractList.EFRHValPG) = "FRHCode='" & (GBasicGBGlobal_definst.GB.VBtoCR(GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGUIDGMCode)))) & "'"
        R.FFormulas(EReportContractList.EFRHSale) = "FRHLabel='" & (GBasicGBGlobal_definst.GB.VBtoCR(GUIGUIGlobal_definst.GU.Translator.GetCleanMessage(GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGGUIDGMLabel)))) & "'"
        R.FFormulas(EReportContractList.EFRHInvoicing) = "FRHCustomerCode='" & (GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 1))) & "'"
        R.FFormulas(EReportContractList.EFRHSalePG) = "FRHSalePG='" & (GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 6))) & "'"
        ' Slots 7 to 10 have no enum members of their own and are addressed as offsets from
        ' EFRHSalePG (6).
        R.FFormulas(EReportContractList.EFRHSalePG + 1) = "FRHFactPG='" & (GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 2))) & "'"
        R.FFormulas(EReportContractList.EFRHSalePG + 2) = "FRHValPG='" & (GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 3))) & "'"
        R.FFormulas(EReportContractList.EFRHSalePG + 3) = "FRHSale='" & UCase(GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 4))) & "'"
        R.FFormulas(EReportContractList.EFRHSalePG + 4) = "FRHInvoicing='" & UCase(GBasicGBGlobal_definst.GB.VBtoCR(MMessage.FindMessage(4, 5))) & "'"
        ' Parameters
        R.ParameterFields(EReportContractList.ETitle) = "PIsOtherConfigSuppliers;" & Company.IsOtherConfigSuppliers.ToString() & ";TRUE"
        ' Action is set last, after the selection formula, the formulas and the parameter entry,
        ' which is written as name;value;TRUE.
        R.Action = 1
    End Sub

    ''' <summary>
    ''' Always shows the report in a window; the filter and sort are passed on to PrintContractList.
    ''' </summary>
    Public Sub PrintReport(ByVal Company As GData.GCompany, ByVal ContractCodes As GBasic.GCollectionGCodeAndCompany, ByVal ContractFilter As String, ByVal ReportSort As String)
        Call Me.PrintContractList(Company, ContractFilter, ReportSort, GUI.GReportViewer.DestinationEnum.EWindow)
    End Sub

    Public Function AddNewContractPriceGroupLink(ByVal ContractPriceGroupLink As GContractPriceGroupLink, ByVal GCommit As Boolean) As Boolean
        Dim MyOk As Boolean = True
        Dim MySQL As String

        MySQL = "INSERT INTO ContractPriceGroupLink(CompanyCode,Contract_Code"
        MySQL = MySQL & ",IPriceGroup_CompanyCode,IPriceGroup_Code"
        MySQL = MySQL & ",RPriceGroup_CompanyCode,RPriceGroup_Code)"
        MySQL = MySQL & " VALUES (" & (ContractPriceGroupLink.CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (ContractPriceGroupLink.ContractCode.VBtoSQL)
        MySQL = MySQL & "," & (ContractPriceGroupLink.IPriceGroup_CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (ContractPriceGroupLink.IPriceGroup_Code.VBtoSQL)
        MySQL = MySQL & "," & (ContractPriceGroupLink.RPriceGroup_CompanyCode.VBtoSQL)
        MySQL = MySQL & "," & (ContractPriceGroupLink.RPriceGroup_Code.VBtoSQL)
        MySQL = MySQL & ")"

        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If

        If Not MyOk Then
            ' Class and method names come from reflection here, so they follow renames
            ' automatically; the info text adds both price-group codes.
            GDCRI.Error_Renamed.Class = Me.GetType.Name
            GDCRI.Error_Renamed.Method = System.Reflection.MethodInfo.GetCurrentMethod.Name
            GDCRI.Error_Renamed.Info = ContractPriceGroupLink.CompanyCode.Value & " " & ContractPriceGroupLink.ContractCode.Value & " " & ContractPriceGroupLink.IPriceGroup_Code.Value & " " & ContractPriceGroupLink.RPriceGroup_Code.Value
        End If

        AddNewContractPriceGroupLink = MyOk
    End Function

    Public Function FindContractPriceGroupLink(ByVal CompanyCode As GBasic.GBString, ByVal ContractCode As GBasic.GBString, _
                                            ByVal IPG_CompanyCode As GBasic.GBString, ByVal IPG_Code As GBasic.GBString, ByRef ContractPGLink As GContractPriceGroupLink) As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Ok As Boolean
        Dim Rows As Integer

        Ok = True
        MySQL = "SELECT CompanyCode,Contract_Code,IPriceGroup_CompanyCode,IPriceGroup_Code,RPriceGroup_CompanyCode,RPriceGroup_Code"
        MySQL = MySQL & " FROM ContractPriceGroupLink WHERE CompanyCode" & (CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (ContractCode.VBtoSQLEgal)
        MySQL = MySQL & " AND IPriceGroup_CompanyCode" & (IPG_CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND IPriceGroup_Code" & (IPG_Code.VBtoSQLEgal)

        Ok = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        ' Any positive row count is accepted, and only the first row is read into ContractPGLink,
        ' which must already exist.
        If Ok AndAlso Rows > 0 Then
            InitContractPriceGroupLink(ContractPGLink, myResult)
            FindContractPriceGroupLink = True
        Else
            FindContractPriceGroupLink = False
        End If
        If myResult IsNot Nothing Then myResult.Close()
    End Function

    ''' <summary>
    ''' Copies the current row of a six-column link query into an existing link object; callers must
    ''' select all six columns under these names.
    ''' </summary>
    Public Sub InitContractPriceGroupLink(ByRef ContractPGLink As GContractPriceGroupLink, ByVal myResult As GBasic.GMDBResultSet)
        ContractPGLink.CompanyCode.SQLToVB(myResult.rdoColumns("CompanyCode").Value)
        ContractPGLink.ContractCode.SQLToVB(myResult.rdoColumns("Contract_Code").Value)
        ContractPGLink.IPriceGroup_CompanyCode.SQLToVB(myResult.rdoColumns("IPriceGroup_CompanyCode").Value)
        ContractPGLink.IPriceGroup_Code.SQLToVB(myResult.rdoColumns("IPriceGroup_Code").Value)
        ContractPGLink.RPriceGroup_CompanyCode.SQLToVB(myResult.rdoColumns("RPriceGroup_CompanyCode").Value)
        ContractPGLink.RPriceGroup_Code.SQLToVB(myResult.rdoColumns("RPriceGroup_Code").Value)
    End Sub


    Public Function DeleteContractPriceGroupLink(ByVal CompanyCode As GBasic.GBString, ByVal ContractCode As GBasic.GBString, _
                                            ByVal IPG_CompanyCode As GBasic.GBString, ByVal IPG_Code As GBasic.GBString, ByVal GCommit As Boolean) As Boolean

        Dim MyOk As Boolean = True
        Dim MySQL As String

        MySQL = "DELETE FROM ContractPriceGroupLink WHERE CompanyCode" & (CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (ContractCode.VBtoSQLEgal)
        MySQL = MySQL & " AND IPriceGroup_CompanyCode" & (IPG_CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND IPriceGroup_Code" & (IPG_Code.VBtoSQLEgal)

        If GCommit Then
            MyOk = MDB.BeginTransaction()
        End If
        If MyOk Then
            MyOk = MDB.ExecuteQuery(MySQL)
        End If
        If GCommit Then
            MDB.EndTransaction(MyOk)
        End If
        If Not MyOk Then
            GDCRI.Error_Renamed.Class = Me.GetType.Name
            GDCRI.Error_Renamed.Method = System.Reflection.MethodInfo.GetCurrentMethod.Name
            GDCRI.Error_Renamed.Info = CompanyCode.Value & " " & ContractCode.Value & " " & IPG_Code.Value
        End If

        DeleteContractPriceGroupLink = MyOk
    End Function


    Public Function GetInvoicePriceGroupeList(ByVal contract As GContract, ByRef List As GCollectionGContractPriceGroupLink) As Boolean
        Dim MyOk As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Rows As Integer
        Dim PriceGroupLink As GContractPriceGroupLink

        MyOk = True
        List = New GCollectionGContractPriceGroupLink

        MySQL = "SELECT CompanyCode,Contract_Code,IPriceGroup_CompanyCode,IPriceGroup_Code,RPriceGroup_CompanyCode,RPriceGroup_Code"
        MySQL = MySQL & " FROM ContractPriceGroupLink WHERE CompanyCode" & (contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (contract.Code.VBtoSQLEgal)
        MyOk = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        If MyOk Then
            While Not myResult.EOF
                PriceGroupLink = New GContractPriceGroupLink
                InitContractPriceGroupLink(PriceGroupLink, myResult)
                List.Add(PriceGroupLink, Trim(PriceGroupLink.IPriceGroup_CompanyCode.Value) & "-" & Trim(PriceGroupLink.IPriceGroup_Code.Value))
                myResult.MoveNext()
            End While
            myResult.Close()
        End If

        GetInvoicePriceGroupeList = MyOk
    End Function

    ''' <summary>
    ''' Collects the distinct R price groups that a contract's links point to, as company and code
    ''' pairs.
    ''' </summary>
    Public Function GetValPriceGroup(ByVal contract As GContract, ByRef List As GBasic.GCollectionGCodeAndCompany) As Boolean
        Dim MyOk As Boolean
        Dim MySQL As String
        Dim myResult As GBasic.GMDBResultSet = Nothing
        Dim Rows As Integer
        Dim PG As GBasic.GCodeAndCompany
        Dim BS As New GBasic.GBString

        MyOk = True
        List = New GBasic.GCollectionGCodeAndCompany

        MySQL = "SELECT RPriceGroup_CompanyCode,RPriceGroup_Code"
        MySQL = MySQL & " FROM ContractPriceGroupLink WHERE CompanyCode" & (contract.CompanyCode.VBtoSQLEgal)
        MySQL = MySQL & " AND Contract_Code" & (contract.Code.VBtoSQLEgal)
        MyOk = MDB.ExecuteQueryWithResult(MySQL, myResult, Rows)
        If MyOk Then
            While Not myResult.EOF
                PG = New GBasic.GCodeAndCompany
                BS.SQLToVB(myResult.rdoColumns("RPriceGroup_CompanyCode").Value)
                PG.CompanyCode = BS.Value
                BS.SQLToVB(myResult.rdoColumns("RPriceGroup_Code").Value)
                PG.Code = BS.Value
                ' Duplicates are skipped by key, so two links that both map to company C1 and code
                ' PG2 give a single "C1-PG2" entry.
                If Not List.ExistItem(Trim(PG.CompanyCode) & "-" & Trim(PG.Code)) Then
                    List.Add(PG, Trim(PG.CompanyCode) & "-" & Trim(PG.Code))
                End If
                myResult.MoveNext()
            End While
            myResult.Close()
        End If

        GetValPriceGroup = MyOk
    End Function


End Class
