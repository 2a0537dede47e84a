'----------------------------------------------------------------------------------------------
' GDGlobal / GGData : the general data of the installation (companies, cashiers and their rights,
' payment types, contract customers, units, tickets, price groups, shared folder), read from the
' general database <GPath>\DB\GData.mdb through the DSN "GData".
'----------------------------------------------------------------------------------------------
Public Class GDGlobal
    ''' <summary>
    ''' Shared, so every GDGlobal instance hands out the same GGData and therefore the same
    ''' connection to the general database.
    ''' </summary>
    Private Shared mGD As New GGData

    Public ReadOnly Property GD() As GGData
        Get
            Return mGD
        End Get
    End Property
End Class

Public Class GGData

    Public Const DSN_GDATA As String = "GData"

    Friend MDB As GMDB
    Private mCompanyCode As New GBString
    Private mGDConfig As New GDConfig

    ' Starts the framework, opens the general database and loads the installation's settings
    Public Function Init() As Boolean
        ' A connection that already exists means Init succeeded before, so repeat calls such as
        ' the one in GetSupport return at once.
        If Not MDB Is Nothing Then Return True
        Dim GB As GGBasic = (New GBGlobal).GB
        If Not GB.Init(True) Then Return False
        Dim Dsn As New GDsn
        ' The DSN has to be set up and saved first, because GMDB.Init connects by DSN name alone.
        ' If saving fails, Init returns False without opening a connection.
        Dsn.InitAccess(DSN_GDATA, GB.GPath & "\DB\GData.mdb")
        If Not Dsn.Save(False) Then Return False

        MDB = New GMDB
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.Init(DSN_GDATA) OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode, TermPayment_Code, NewFontsCodingUnit, ReservedPriceGroup FROM GDConfig", RS) Then
            ' Resetting MDB means a later Init tries again instead of taking the early return with
            ' a half-opened session.
            MDB = Nothing
            Return False
        End If
        ' Only the first row of GDConfig is read. An empty table leaves mCompanyCode and mGDConfig
        ' at their defaults.
        If Not RS.EOF Then
            mCompanyCode.Value = Convert.ToString(RS.rdoColumns("CompanyCode").Value)
            mGDConfig.TermPayment_Code.SQLToVB(RS.rdoColumns("TermPayment_Code"))
            ' Any nonzero number counts as True, so both 1 and -1 give True.
            mGDConfig.NewFontsCodingUnit.Value = Convert.ToInt32(RS.rdoColumns("NewFontsCodingUnit").Value) <> 0
            mGDConfig.ReservedPriceGroup.SQLToVB(RS.rdoColumns("ReservedPriceGroup"))
        End If
        RS.Close()
        Return True
    End Function

    Public Sub DisconnectDB()
        If Not MDB Is Nothing Then
            ' Dispose rolls back a transaction that is still open before it closes the connection.
            MDB.Dispose()
            MDB = Nothing
        End If
    End Sub

    Public ReadOnly Property DSN() As String
        Get
            Return DSN_GDATA
        End Get
    End Property

    Public ReadOnly Property [Error]() As GError
        Get
            Return (New GBGlobal).GB.Error
        End Get
    End Property

    Public ReadOnly Property CompanyCode() As GBString
        Get
            Return mCompanyCode
        End Get
    End Property

    Public ReadOnly Property GDConfig() As GDConfig
        Get
            Return mGDConfig
        End Get
    End Property

    ' Price group of the configuration kept out of the lists
    Public ReadOnly Property ReservedPriceGroup() As GBString
        Get
            ' Returns the same object as GDConfig.ReservedPriceGroup, so a change made through
            ' either one shows in both.
            Return mGDConfig.ReservedPriceGroup
        End Get
    End Property

    ' The cash desk of the company whose workstation lock key is LockKey (table CashDesk)
    Public Function FindCashDeskWithLockKey(ByVal CompanyCode As GBString, ByVal LockKey As GBString, ByRef CashDesk As GCashDesk) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT CompanyCode, Code FROM CashDesk WHERE CompanyCode=? AND LockKey=?", CompanyCode.Value, LockKey.Value)
        If RS Is Nothing Then Return False
        CashDesk.CompanyCode.SQLToVB(RS.rdoColumns("CompanyCode"))
        ' The fields are copied into the caller's CashDesk, which must already exist. If several
        ' rows match, only the first is used.
        CashDesk.Code.SQLToVB(RS.rdoColumns("Code"))
        Return True
    End Function

    Public ReadOnly Property GSharedPath() As String
        Get
            Return (New GBGlobal).GB.GSharedPath
        End Get
    End Property

    Public ReadOnly Property NumberOfCompany() As Integer
        Get
            Dim RS As GMDBResultSet = Nothing
            Dim Count As Integer = 0
            ' Count stays 0 when the query fails, so a database error reads the same as having no
            ' companies.
            MDB.ExecuteQueryWithResult("SELECT Code FROM Company", RS, Count)
            Return Count
        End Get
    End Property

    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef Result As GMDBResultSet, ByRef nbr As Integer) As Boolean
        ' Needs Init to have run first, since MDB is used directly here.
        Return MDB.ExecuteQueryWithResult(SQL, Result, nbr)
    End Function

    ' Code and company list of a query on the general database
    Public Shared Function MakeItemList(ByVal IsSortedByCodeAndCompanyCode As Boolean, ByVal bDisplayCompanyCode As Boolean, ByVal Query As String, ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal LabelField As String) As GItemList
        ' Shared, so it reaches the database through the shared instance; Init must have run, or
        ' the MDB passed on is Nothing.
        Return GItemList.MakeListCodeAndCompany((New GDGlobal).GD.MDB, IsSortedByCodeAndCompanyCode, bDisplayCompanyCode, Query, CodeField, CompanyCodeField, LabelField)
    End Function

    ' The first row that SQL selects with Values, or Nothing
    Friend Function FindRow(ByVal SQL As String, ByVal ParamArray Values() As Object) As GMDBResultSet
        Dim RS As GMDBResultSet = Nothing
        ' Returns Nothing in three cases alike: no connection yet, a failed query, or no matching
        ' row. Otherwise the set is on its first row, ready to read.
        If MDB Is Nothing OrElse Not MDB.ExecuteQueryWithResultNoNbr(SQL, RS, Values) OrElse RS.EOF Then Return Nothing
        Return RS
    End Function

    ' The company of that code, with the companies of its configuration
    Public Function FindCompany(ByVal Code As GBString, ByRef Company As GCompany) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT Code, Name, ConfigCode, OtherConfigSuppliers FROM Company WHERE Code=?", Code.Value)
        If RS Is Nothing Then Return False
        Company.Code.SQLToVB(RS.rdoColumns("Code"))
        Company.Name.SQLToVB(RS.rdoColumns("Name"))
        Company.mIsOtherConfigSuppliers = CInt(RS.rdoColumns("OtherConfigSuppliers").Value) <> 0
        Dim ConfigCode As Object = RS.rdoColumns("ConfigCode").Value
        ' Cleared first, so a reused GCompany holds only this company's configuration.
        Company.mConfigCompanies.Clear()
        ' RS is reused for the second query. When ConfigCode is not NULL, the companies sharing it
        ' include this company itself, in code order; ConfigCodeToSQLEgal turns them into an IN
        ' list.
        If Not MDB.ExecuteQueryWithResultNoNbr("SELECT Code FROM Company WHERE ConfigCode=? ORDER BY Code", RS, ConfigCode) Then Return False
        Do Until RS.EOF
            Company.mConfigCompanies.Add(Convert.ToString(RS.rdoColumns("Code").Value))
            RS.MoveNext()
        Loop
        Return True
    End Function

    ' The price group of that company and code
    Public Function FindPriceGroup(ByRef CompanyCode As GBString, ByRef Code As GBString, ByRef PriceGroup As GPriceGroup) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT Label FROM PriceGroup WHERE CompanyCode=? AND Code=?", CompanyCode.Value, Code.Value)
        If RS Is Nothing Then
            ' A missing price group sets the framework error as well as returning False, unlike
            ' the other Find methods.
            Me.Error.InitWithString("Price group not found", EErrorLevel.Error, "GGData", "FindPriceGroup", CompanyCode.Value & " " & Code.Value, "", 0)
            Return False
        End If
        PriceGroup.CompanyCode.Value = CompanyCode.Value
        PriceGroup.Code.Value = Code.Value
        PriceGroup.Label.SQLToVB(RS.rdoColumns("Label"))
        Return True
    End Function

    ''' <summary>
    ''' Checks the user's code and password in the company and loads the cashier with its rights;
    ''' the cash desk is left as it is (the caller works without one).
    ''' </summary>
    Public Function Connect(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal Password As GBString, ByVal bCashDesk As Boolean, ByRef Cashier As GCashier, ByRef CashDesk As GCashDesk) As Boolean
        ' The password is matched inside the query, so an unknown code and a wrong password give
        ' the same result and the same error.
        Dim RS As GMDBResultSet = FindRow("SELECT Code, Name FROM Cashier WHERE CompanyCode=? AND Code=? AND Password=?", CompanyCode.Value, UserCode.Value, Password.Value)
        If RS Is Nothing Then
            Me.Error.InitWithString("Unknown user or wrong password", EErrorLevel.Error, "GGData", "Connect", UserCode.Value, "", 0)
            Return False
        End If
        Cashier.Code.SQLToVB(RS.rdoColumns("Code"))
        Cashier.Name.SQLToVB(RS.rdoColumns("Name"))
        ' Rights are cleared before they are loaded. If the rights query fails, the cashier still
        ' connects with no rights, and Allow answers False for every right.
        Cashier.Rights.Clear()
        If MDB.ExecuteQueryWithResultNoNbr("SELECT RightCode FROM CashierRight WHERE CompanyCode=? AND CashierCode=?", RS, CompanyCode.Value, UserCode.Value) Then
            Do Until RS.EOF
                Cashier.Rights.Add(Convert.ToString(RS.rdoColumns("RightCode").Value))
                RS.MoveNext()
            Loop
        End If
        Return True
    End Function

    Public Function FindPaymentType(ByVal Code As GBString, ByRef PaymentType As GPaymentType) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT Label FROM PaymentType WHERE Code=?", Code.Value)
        If RS Is Nothing Then Return False
        PaymentType.Code.Value = Code.Value
        PaymentType.Label.SQLToVB(RS.rdoColumns("Label"))
        Return True
    End Function

    Public Function FindContractCustomer(ByVal CompanyCode As GBString, ByVal Code As GBString, ByRef Customer As GContractCustomer) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT Name FROM ContractCustomer WHERE CompanyCode=? AND Code=?", CompanyCode.Value, Code.Value)
        If RS Is Nothing Then Return False
        Customer.Code.Value = Code.Value
        Customer.Name.SQLToVB(RS.rdoColumns("Name"))
        Return True
    End Function

    Public Function FindUnit(ByVal CompanyCode As GBString, ByVal Code As GBString, ByRef Unit As GUnit) As Boolean
        Dim RS As GMDBResultSet = FindRow("SELECT NumberOfRefUnit FROM Unit WHERE CompanyCode=? AND Code=?", CompanyCode.Value, Code.Value)
        If RS Is Nothing Then Return False
        Unit.Code.Value = Code.Value
        Unit.NumberOfRefUnit.Value = Convert.ToDouble(RS.rdoColumns("NumberOfRefUnit").Value)
        Return True
    End Function
End Class

' General settings of the installation (table GDConfig)
Public Class GDConfig
    Public ReadOnly TermPayment_Code As New GBString
    Public ReadOnly ReservedPriceGroup As New GBString
    ' True: the coders draw text with the new fonts, sizes in millimetres
    Public ReadOnly NewFontsCodingUnit As New GBBoolean
End Class

' Media support record (a ticket or keycard stock) and its type (GSupportType)
Public Class GSupport
    ''' <summary>
    ''' Filled by GDataProxy.GetSupport; the SupportType pair is the key that GSupportType.Find
    ''' looks up.
    ''' </summary>
    Public Code As New GBString
    Public CompanyCode As New GBString
    Public SupportType_CompanyCode As New GBString
    Public SupportType_Code As New GBString
End Class
