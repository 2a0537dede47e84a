''' <summary>
''' A company (GGData.FindCompany), with the companies that share its configuration.
''' </summary>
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

''' <summary>
''' A cashier logged in by GGData.Connect, with its rights.
''' </summary>
Public Class GCashier

    Friend ReadOnly mRights As New List(Of String)

    Public Function Allow(ByVal Right As String) As Boolean
        Return mRights.Contains(Right)
    End Function

End Class

Public Class GCashDesk
End Class

Public Class GPriceGroup
    Public CompanyCode As New GBString
    Public Code As New GBString
    Public Label As New GBString
End Class
