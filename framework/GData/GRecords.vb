'----------------------------------------------------------------------------------------------
' Records of the general database
'----------------------------------------------------------------------------------------------
' A company, with the companies that share its configuration (FindCompany)
Public Class GCompany
    Public Code As New GBString
    Public Name As New GBString
    Friend mIsOtherConfigSuppliers As Boolean
    Friend ReadOnly mConfigCompanies As New List(Of String)

    ' The company works with the suppliers of other configurations
    Public ReadOnly Property IsOtherConfigSuppliers() As Boolean
        Get
            Return mIsOtherConfigSuppliers
        End Get
    End Property

    ''' <summary>
    ''' The condition to append to a company column: the companies of this company's
    ''' configuration (bConfig), or this company alone.
    ''' </summary>
    Public Function ConfigCodeToSQLEgal(ByVal bConfig As Boolean) As String
        If Not bConfig OrElse mConfigCompanies.Count = 0 Then Return Code.VBtoSQLEgal()
        Return " IN (" & String.Join(",", mConfigCompanies.ConvertAll(Function(c) GBString.VBtoSQL(c))) & ")"
    End Function
End Class

' A user of the cash desks, with the rights (table CashierRight) that Connect loaded
Public Class GCashier
    Public Code As New GBString
    Public Name As New GBString
    Friend ReadOnly Rights As New List(Of String)

    Public Function Allow(ByVal RightName As String) As Boolean
        Return Rights.Contains(RightName)
    End Function
End Class

Public Class GCashDesk
    Public Code As New GBString
    Public CompanyCode As New GBString
End Class

Public Class GPriceGroup
    Public CompanyCode As New GBString
    Public Code As New GBString
    Public Label As New GBString
End Class

Public Class GPaymentType
    Public Code As New GBString
    Public Label As New GBString
End Class

Public Class GContractCustomer
    Public Code As New GBString
    Public Name As New GBString
End Class

' A unit of sale and the number of reference units (days) it counts for
Public Class GUnit
    Public Code As New GBString
    Public NumberOfRefUnit As New GBDouble
End Class

Public Class GTicket
    Public Code As New GBString
    Public CustomerType_Code As New GBString
End Class

' The kind of a support type (table SupportType): a rewritable thermal card (ThermoRewrite) or not
Public Class MediaKind
    Private ReadOnly mThermoRewrite As Boolean

    Friend Sub New(ByVal bThermoRewrite As Boolean)
        mThermoRewrite = bThermoRewrite
    End Sub

    Public ReadOnly Property IsThermoRewrite() As Boolean
        Get
            Return mThermoRewrite
        End Get
    End Property
End Class

Public Class GSupportType
    Private mKind As MediaKind

    Public ReadOnly Property Kind() As MediaKind
        Get
            Return mKind
        End Get
    End Property

    ' The type of that company and code; Nothing when there is none
    Public Shared Function Find(ByVal CompanyCode As String, ByVal Code As String) As GSupportType
        Dim RS As GMDBResultSet = (New GDGlobal).GD.FindRow("SELECT ThermoRewrite FROM SupportType WHERE CompanyCode=? AND Code=?", CompanyCode, Code)
        If RS Is Nothing Then Return Nothing
        Find = New GSupportType
        Find.mKind = New MediaKind(CInt(RS.rdoColumns("ThermoRewrite").Value) <> 0)
    End Function
End Class

Public Class GDataProxy

    ''' <summary>
    ''' The ticket of that company, code and usage; Nothing when there is none.
    ''' </summary>
    Public Shared Function GetTicket(ByVal CompanyCode As GBString, ByVal TicketCode As GBString, ByVal Usage As Short) As GTicket
        Dim RS As GMDBResultSet = (New GDGlobal).GD.FindRow("SELECT Code, CustomerType_Code FROM Ticket WHERE CompanyCode=? AND Code=? AND Usage=?", CompanyCode.Value, TicketCode.Value, Usage)
        If RS Is Nothing Then Return Nothing
        GetTicket = New GTicket
        GetTicket.Code.SQLToVB(RS.rdoColumns("Code"))
        GetTicket.CustomerType_Code.SQLToVB(RS.rdoColumns("CustomerType_Code"))
    End Function

    ''' <summary>
    ''' The support of that code and company; Nothing when there is none. Opens the general
    ''' database for a driver that has not.
    ''' </summary>
    Public Shared Function GetSupport(ByVal Code As GCodeAndCompany) As GSupport
        If Not (New GDGlobal).GD.Init() Then Return Nothing
        Dim RS As GMDBResultSet = (New GDGlobal).GD.FindRow("SELECT SupportType_CompanyCode, SupportType_Code FROM Support WHERE CompanyCode=? AND Code=?", Code.CompanyCode, Code.Code)
        If RS Is Nothing Then Return Nothing
        GetSupport = New GSupport
        GetSupport.CompanyCode.Value = Code.CompanyCode
        GetSupport.Code.Value = Code.Code
        GetSupport.SupportType_CompanyCode.SQLToVB(RS.rdoColumns("SupportType_CompanyCode"))
        GetSupport.SupportType_Code.SQLToVB(RS.rdoColumns("SupportType_Code"))
    End Function
End Class
