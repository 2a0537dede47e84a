''' <summary>
''' The key of a record that belongs to a company: its code and the company's code.
''' </summary>
Public Class GCodeAndCompany

    Public Code As String = ""
    Public CompanyCode As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal Code As String, ByVal CompanyCode As String)
        Me.Code = Code
        Me.CompanyCode = CompanyCode
    End Sub

End Class

Public Class GCollectionGCodeAndCompany
    Inherits GGenericCollection(Of GCodeAndCompany)

    ''' <summary>
    ''' SQL condition (after WHERE when bWhere, else after AND) selecting the rows whose code and
    ''' company columns hold one of the pairs.
    ''' </summary>
    Public Function MakeSQLLimitEgal(ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal bWhere As Boolean) As String
        Return If(bWhere, " WHERE ", " AND ") & Pairs(CodeField, CompanyCodeField)
    End Function

    ''' <summary>
    ''' SQL condition selecting the rows that hold none of the pairs.
    ''' </summary>
    Public Function MakeSQLLimitDiff(ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal bWhere As Boolean) As String
        Return If(bWhere, " WHERE NOT ", " AND NOT ") & Pairs(CodeField, CompanyCodeField)
    End Function

    Private Function Pairs(ByVal CodeField As String, ByVal CompanyCodeField As String) As String
        Dim Terms As New List(Of String)
        For Each CC As GCodeAndCompany In Me
            Terms.Add("(" & CodeField & "=" & GBString.VBtoSQL(CC.Code) & " AND " & CompanyCodeField & "=" & GBString.VBtoSQL(CC.CompanyCode) & ")")
        Next
        If Terms.Count = 0 Then Return "(1=0)"
        Return "(" & String.Join(" OR ", Terms) & ")"
    End Function

End Class
