'----------------------------------------------------------------------------------------------
' Records of the general database
'----------------------------------------------------------------------------------------------
Public Class GCompany
    Public Code As New GBString
    Public Name As New GBString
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
End Class
