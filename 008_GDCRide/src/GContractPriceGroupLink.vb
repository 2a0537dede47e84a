''' <summary>
''' Record keyed by company code, contract code and an IPriceGroup company and code. It also holds
''' the RPriceGroup company and code that GContract.ValorisationPriceGroup copies out when a cached
''' link matches. Persistence goes through the shared MRideContract module. AddNew stores this
''' object, and Find passes the four keys together with this object to FindContractPriceGroupLink.
''' Delete either takes those four keys explicitly or uses this object's own company, contract and
''' IPriceGroup fields.
''' </summary>
Class GContractPriceGroupLink

    Private mvarCompanyCode As New GBasic.GBString
    Private mvarContractCode As New GBasic.GBString
    Private mvarIPriceGroup_CompanyCode As New GBasic.GBString
    Private mvarIPriceGroup_Code As New GBasic.GBString
    Private mvarRPriceGroup_CompanyCode As New GBasic.GBString
    Private mvarRPriceGroup_Code As New GBasic.GBString
    Private mvarPriceGroup_CompanyCode As New GBasic.GBString


    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCompanyCode = Value
        End Set
    End Property

    Public Property ContractCode() As GBasic.GBString
        Get
            ContractCode = mvarContractCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarContractCode = Value
        End Set
    End Property

    Public Property IPriceGroup_CompanyCode() As GBasic.GBString
        Get
            IPriceGroup_CompanyCode = mvarIPriceGroup_CompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarIPriceGroup_CompanyCode = Value
        End Set
    End Property

    Public Property RPriceGroup_CompanyCode() As GBasic.GBString
        Get
            RPriceGroup_CompanyCode = mvarRPriceGroup_CompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarRPriceGroup_CompanyCode = Value
        End Set
    End Property

    Property IPriceGroup_Code() As GBasic.GBString
        Get
            IPriceGroup_Code = mvarIPriceGroup_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarIPriceGroup_Code = Value
        End Set
    End Property

    Property RPriceGroup_Code() As GBasic.GBString
        Get
            RPriceGroup_Code = mvarRPriceGroup_Code
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarRPriceGroup_Code = Value
        End Set
    End Property

    Public Function AddNew(ByVal GCommit As Boolean) As Boolean

        AddNew = GGlobal.MRideContract.AddNewContractPriceGroupLink(Me, GCommit)

    End Function

    Public Function Find(ByVal CompanyCode As GBasic.GBString, ByVal ContractCode As GBasic.GBString, ByVal IPG_CompanyCode As GBasic.GBString, ByVal IPG_Code As GBasic.GBString) As Boolean

        Find = GGlobal.MRideContract.FindContractPriceGroupLink(CompanyCode, ContractCode, IPG_CompanyCode, IPG_Code, Me)

    End Function

    Public Function Delete(ByVal CompanyCode As GBasic.GBString, ByVal ContractCode As GBasic.GBString, ByVal IPG_CompanyCode As GBasic.GBString, ByVal IPG_Code As GBasic.GBString, ByVal Gcommit As Boolean) As Boolean

        Delete = GGlobal.MRideContract.DeleteContractPriceGroupLink(CompanyCode, ContractCode, IPG_CompanyCode, IPG_Code, Gcommit)

    End Function

    Public Function Delete(ByVal GCommit As Boolean) As Boolean

        Delete = GGlobal.MRideContract.DeleteContractPriceGroupLink(mvarCompanyCode, mvarContractCode, mvarIPriceGroup_CompanyCode, mvarIPriceGroup_Code, GCommit)

    End Function

End Class
