' Component that sets up the module-wide state in GGlobal and exposes ride contracts to the GData
' layer. The constructor creates Config, MMessage, MDB and MRideContract and points GDCRI at
' itself, so the shared globals follow the most recently constructed instance. Init then runs in a
' fixed order and stops at the first failure: shared libraries first, then GDCRide.ini, which
' supplies the message file, the database DSN and the help file. Contract lookups and reports are
' forwarded to MRideContract, and query and transaction calls go to MDB, which ConnectDB replaces.
Option Strict Off
Public Class GGDCRide
    Inherits GData.GAbstractGDCComponent

    Public Error_Renamed As GBasic.GError

    Overrides Function Init() As Boolean
        Dim DsnEntry As GBasic.GDsn
        Dim initret As Boolean
        Dim strMessage, StrHelp As String

        strMessage = ""

        DsnEntry = New GBasic.GDsn

        initret = True

        StrHelp = ""

        ' Setup runs until a call succeeds; later calls return True without touching the globals
        ' again.
        If Not InitOK Then

            ' GB is initialised first. GU and the application object follow only if every earlier
            ' step succeeded, and GU.Init is called a second time after the application init.
            initret = GBasicGBGlobal_definst.GB.Init
            If initret Then
                initret = GUIGUIGlobal_definst.GU.Init
            End If

            ' Assigned from GB even when GB or GU setup failed. GContract.Mandatory reports
            ' validation errors through this field on GDCRI.
            Error_Renamed = GBasicGBGlobal_definst.GB.Error
            If initret Then
                initret = GGPLApplication_definst.Init
            End If
            If initret Then
                initret = GUIGUIGlobal_definst.GU.Init
            End If

            If initret Then
                ' The ini path is fixed under GB.GPath, and every ReadString below reads from this
                ' file.
                Config.Init(GBasicGBGlobal_definst.GB.GPath & "\INI\GDCRide.ini")
            End If

            If initret Then
                ' A missing Message key stops setup after an ini error is reported. The message
                ' file it names is resolved under G7Path, not GPath.
                initret = Config.ReadString("Database", "Message", "", strMessage)
                If Not initret Then
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.EIMErrorIniFile) & " GDCRide.ini", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If

                If initret Then
                    initret = MMessage.Init((GBasicGBGlobal_definst.GB.G7Path & "\") & strMessage)
                    If Not initret Then
                        GBasicGBGlobal_definst.GB.ErrorInitMessage(GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.EIMErrorMessageClass) & " GDCRide", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                    End If
                End If
            End If

            If initret Then
                initret = Config.ReadString("Database", "GDCRide", "", DSN)
                If Not initret Then
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.EIMErrorIniFile) & " GDCRide.ini", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ' A DSN that is not yet registered is added as an Access source on
                    ' DB\GDCRide.MDB under GPath. If AddNew fails, setup stops without a message
                    ' of its own.
                    If Not DsnEntry.Find(DSN, 0) Then
                        DsnEntry.InitAccess(DSN, GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GPath, "DB\GDCRide.MDB"))
                        initret = DsnEntry.AddNew(False)
                    End If
                    If initret Then
                        ' ConnectDB discards the MDB built in the constructor and opens a new one
                        ' on this DSN.
                        initret = ConnectDB
                        If Not initret Then
                            GBasicGBGlobal_definst.GB.ErrorInitMessage(GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.EIMErrorIniFile) & " GDCRide.mdb", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                    End If
                End If
            End If

            If initret Then
                ' Falls back to GUIData.chm when the key is absent, and the file is placed under
                ' GHelpPath.
                initret = Config.ReadString("Help", "HelpFile", "GUIData.chm", StrHelp)
                MHelp.FileName = GBasicGBGlobal_definst.GB.GHelpPath & "\" & StrHelp
            End If

            ' Marked done only when initret is True, so a failed setup is retried on the next
            ' call.
            InitOK = initret

        End If
        Init = initret

    End Function
    'BeginTransaction
    Overrides Function BeginTransaction() As Boolean
        ' These forwarders use whatever MDB holds at the time, so after DisconnectDB, ConnectDB
        ' must run before they are called.
        BeginTransaction = MDB.BeginTransaction
    End Function
    'EndTransaction
    Overrides Function EndTransaction(result As Boolean) As Boolean
        EndTransaction = MDB.EndTransaction(result)
    End Function
    'ExecuteQueryWithResult
    Overrides Function ExecuteQueryWithResult(Query As String, ByRef result As GBasic.GMDBResultSet, ByRef nbr As Integer) As Boolean
        ExecuteQueryWithResult = MDB.ExecuteQueryWithResult(Query, result, nbr)
    End Function
    'ExecuteQuery
    Overrides Function ExecuteQuery(Query As String) As Boolean
        ExecuteQuery = MDB.ExecuteQuery(Query)
    End Function
    'FindAllContracts
    Overrides Function FindAllContracts(Company As GData.GCompany, ByRef List As GData.GCollectionGAbstractGContract) As Boolean
        FindAllContracts = MRideContract.FindAllContracts(Company, List)
    End Function
    'FindContract
    Overrides Function FindContract(ByRef CompanyCode As GBasic.GBString, ByRef Code As GBasic.GBString, ByRef Contract As GData.GAbstractGContract) As Boolean
        FindContract = MRideContract.FindContract(CompanyCode, Code, Contract)
    End Function
    'CreateContract
    Overrides Function CreateContract() As GData.GAbstractGContract
        CreateContract = New GContract
    End Function

    Overrides Function GetContractType() As GData.GDeclaration.EContractCUType
        Return GData.GDeclaration.EContractCUType.ECTDGRideContract
    End Function

    'GetContractTypeName
    Overrides Function GetContractTypeName() As String
        ' Both enum members are the first of their enums, so the type name is message 0 of domain
        ' 0 in the loaded message file.
        GetContractTypeName = MMessage.FindMessage( _
            CInt(GDeclaration.EGDCRDomain.EGDCRDGGlobal), _
            CInt(GDeclaration.EGlobalMessages.EGMContractTypeName))

    End Function

    Overrides Function GetIcon() As System.Drawing.Icon
        ' A throwaway mdiContract is created only to read its Icon, then closed straight away.
        Dim tmp As New mdiContract

        GetIcon = tmp.Icon
        tmp.Close()

    End Function

    Overrides Function IsAllowed(Cashier As GData.GCashier) As Boolean
       ' Checks the cashier's SGDRideContract right. The parameterless overload below instead
       ' passes the same key to GSafe's FindService.
       IsAllowed = Cashier.Allow("SGDRideContract")
    End Function

    Overrides Function IsAllowed() As Boolean
        Dim Ser As GSafe.GService
        Dim Cle As GBasic.GBString

        Ser = New GSafe.GService
        Cle = New GBasic.GBString
        Cle.Value = "SGDRideContract"
        IsAllowed = GSafeGSGlobal_definst.GSA.FindService(Cle, Ser)

    End Function

    Overrides Function IsUpdateAllowed(Cashier As GData.GCashier) As Boolean
        ' Updates check a key, SGDRideContractUpd, that is separate from the one IsAllowed uses.
        IsUpdateAllowed = Cashier.Allow("SGDRideContractUpd")
    End Function

    Overrides Sub PrintReport(ByRef Company As GData.GCompany, ByRef ContractCodes As GBasic.GCollectionGCodeAndCompany, ByRef ContractFilter As String, ByRef ReportSort As String)
        MRideContract.PrintReport(Company, ContractCodes, ContractFilter, ReportSort)

    End Sub

    Overrides Function ConnectDB() As Boolean
        Dim ret As Boolean

        ' Each call replaces MDB with a new GMDB. BaseType is copied even when Init fails, and the
        ' return value reports only the Init outcome.
        MDB = New GBasic.GMDB
        ret = MDB.Init(DSN)
        BaseType = MDB.BaseType

        ConnectDB = ret

    End Function
    Overrides Sub DisconnectDB()
        ' The guard means a second DisconnectDB skips disposal. MDB stays Nothing until ConnectDB
        ' runs again.
        If MDB IsNot Nothing Then
            MDB.Dispose()
        End If
        MDB = Nothing
    End Sub

    Private Sub Class_Initialize_Renamed()

        Config = New GBasic.GConfig
        MMessage = New GBasic.GMMessage

        MDB = New GBasic.GMDB

        MRideContract = New GMRideContract

        ' Publishes this instance as GDCRI, so constructing another GGDCRide replaces it.
        GDCRI = Me
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Overrides Function MakeItemList(IsSortedByCodeAndCompanyCode As Boolean, bDisplayCompanyCode As Boolean, query As String, CodeField As String, CompanyCodeField As String, LabelField As String) As GBasic.GItemList
        Return GBasic.GItemList.MakeListCodeAndCompany(MDB, IsSortedByCodeAndCompanyCode, bDisplayCompanyCode, query, CodeField, CompanyCodeField, LabelField)
    End Function
End Class
