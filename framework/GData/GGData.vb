'----------------------------------------------------------------------------------------------
' GDGlobal / GGData : the general data of the installation (companies, cashiers, price groups,
' shared folder), read from the general database <GPath>\DB\GData.mdb through the DSN "GData".
'----------------------------------------------------------------------------------------------
Public Class GDGlobal
    Private Shared mGD As New GGData

    Public ReadOnly Property GD() As GGData
        Get
            Return mGD
        End Get
    End Property
End Class

Public Class GGData

    Public Const DSN_GDATA As String = "GData"

    Private MDB As GMDB
    Private mCompanyCode As New GBString
    Private mReservedPriceGroup As New GBString

    ' Opens the general database and loads the installation's company
    Public Function Init() As Boolean
        If Not MDB Is Nothing Then Return True
        Dim GB As GGBasic = (New GBGlobal).GB
        Dim Dsn As New GDsn
        Dsn.InitAccess(DSN_GDATA, GB.GPath & "\DB\GData.mdb")
        If Not Dsn.Save(False) Then Return False

        MDB = New GMDB
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.Init(DSN_GDATA) OrElse Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode, ReservedPriceGroup FROM GDConfig", RS) Then
            MDB = Nothing
            Return False
        End If
        If Not RS.EOF Then
            mCompanyCode.SQLToVB(RS.rdoColumns("CompanyCode"))
            mReservedPriceGroup.SQLToVB(RS.rdoColumns("ReservedPriceGroup"))
        End If
        RS.Close()
        Return True
    End Function

    Public Sub DisconnectDB()
        If Not MDB Is Nothing Then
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

    ' Price group of the configuration kept out of the lists
    Public ReadOnly Property ReservedPriceGroup() As GBString
        Get
            Return mReservedPriceGroup
        End Get
    End Property

    Public ReadOnly Property GSharedPath() As String
        Get
            Return (New GBGlobal).GB.GSharedPath
        End Get
    End Property

    Public Function ExecuteQueryWithResult(ByVal SQL As String, ByRef RS As GMDBResultSet, ByRef nbr As Integer) As Boolean
        Return MDB.ExecuteQueryWithResult(SQL, RS, nbr)
    End Function

    ' Code and company list of a query on the general database
    Public Shared Function MakeItemList(ByVal IsSortedByCodeAndCompanyCode As Boolean, ByVal bDisplayCompanyCode As Boolean, ByVal Query As String, ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal LabelField As String) As GItemList
        Return GItemList.MakeListCodeAndCompany((New GDGlobal).GD.MDB, IsSortedByCodeAndCompanyCode, bDisplayCompanyCode, Query, CodeField, CompanyCodeField, LabelField)
    End Function

    ' The company of that code, with the companies of its configuration
    Public Function FindCompany(ByVal Code As GBString, ByRef Company As GCompany) As Boolean
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.ExecuteQueryWithResultNoNbr("SELECT Code, Name, ConfigCode, OtherConfigSuppliers FROM Company WHERE Code=?", RS, Code.Value) Then Return False
        FindCompany = Not RS.EOF
        If FindCompany Then
            Company.Code.SQLToVB(RS.rdoColumns("Code"))
            Company.Name.SQLToVB(RS.rdoColumns("Name"))
            Company.mIsOtherConfigSuppliers = CInt(RS.rdoColumns("OtherConfigSuppliers").Value) <> 0
            Dim Config As Object = RS.rdoColumns("ConfigCode").Value
            RS.Close()
            Company.mConfigCompanies.Clear()
            If Not MDB.ExecuteQueryWithResultNoNbr("SELECT Code FROM Company WHERE ConfigCode=? ORDER BY Code", RS, Config) Then Return False
            Do Until RS.EOF
                Company.mConfigCompanies.Add(Convert.ToString(RS.rdoColumns("Code").Value))
                RS.MoveNext()
            Loop
        End If
        RS.Close()
    End Function

    ' The price group of that company and code
    Public Function FindPriceGroup(ByRef CompanyCode As GBString, ByRef Code As GBString, ByRef PriceGroup As GPriceGroup) As Boolean
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.ExecuteQueryWithResultNoNbr("SELECT CompanyCode, Code, Label FROM PriceGroup WHERE CompanyCode=? AND Code=?", RS, CompanyCode.Value, Code.Value) Then Return False
        FindPriceGroup = Not RS.EOF
        If FindPriceGroup Then
            PriceGroup.CompanyCode.SQLToVB(RS.rdoColumns("CompanyCode"))
            PriceGroup.Code.SQLToVB(RS.rdoColumns("Code"))
            PriceGroup.Label.SQLToVB(RS.rdoColumns("Label"))
        Else
            Me.Error.InitWithString("Price group not found", GBasic.GDeclaration.EErrorLevel.Error, "GGData", "FindPriceGroup", CompanyCode.Value & " " & Code.Value, "", 0)
        End If
        RS.Close()
    End Function

    ' Logs a cashier in with its password: fills Cashier with its rights
    Public Function Connect(ByVal CompanyCode As GBString, ByVal UserCode As GBString, ByVal Password As GBString, ByVal bFlag As Boolean, ByRef Cashier As GCashier, ByRef CashDesk As GCashDesk) As Boolean
        Dim RS As GMDBResultSet = Nothing
        If Not MDB.ExecuteQueryWithResultNoNbr("SELECT Code FROM Cashier WHERE CompanyCode=? AND Code=? AND Password=?", RS, CompanyCode.Value, UserCode.Value, Password.Value) Then Return False
        If RS.EOF Then
            RS.Close()
            Me.Error.InitWithString("Wrong user or password", GBasic.GDeclaration.EErrorLevel.Error, "GGData", "Connect", CompanyCode.Value & " " & UserCode.Value, "", 0)
            Return False
        End If
        RS.Close()
        Cashier.mRights.Clear()
        If Not MDB.ExecuteQueryWithResultNoNbr("SELECT Service FROM CashierRight WHERE CompanyCode=? AND Cashier_Code=?", RS, CompanyCode.Value, UserCode.Value) Then Return False
        Do Until RS.EOF
            Cashier.mRights.Add(Convert.ToString(RS.rdoColumns("Service").Value))
            RS.MoveNext()
        Loop
        RS.Close()
        Return True
    End Function
End Class
