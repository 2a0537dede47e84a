''' <summary>
''' An entry of a list control: a code, its company (Suffix) and the text shown (Label).
''' </summary>
Public Class GItem
    Public Code As String = ""
    Public Suffix As String = ""
    Public Label As String = ""

    Public Overrides Function ToString() As String
        Return Label
    End Function
End Class

''' <summary>
''' The entries of a list of codes of companies, as read from a query.
''' </summary>
Public Class GItemList
    Inherits GGenericCollection(Of GItem)

    ' The entries keep the order of the query; the flags say how it was sorted and labelled.
    Public Sub New(ByVal IsSortedByCodeAndCompanyCode As Boolean, ByVal bDisplayCompanyCode As Boolean)
    End Sub

    ''' <summary>
    ''' The index (from 1) of the entry of that code and company; 0 when there is none.
    ''' </summary>
    Public Function SearchItem(ByVal Code As String, ByVal CompanyCode As String) As Integer
        For i As Integer = 1 To Count
            If Item(i).Code = Code AndAlso Item(i).Suffix = CompanyCode Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' One entry per row of Query on MDB. The label shows the code, then "-" and the company when
    ''' bDisplayCompanyCode, then a space and the label field; so the code is the label's text
    ''' before the first "-" or the first space.
    ''' </summary>
    Public Shared Function MakeListCodeAndCompany(ByVal MDB As GMDB, ByVal IsSortedByCodeAndCompanyCode As Boolean, ByVal bDisplayCompanyCode As Boolean, ByVal Query As String, ByVal CodeField As String, ByVal CompanyCodeField As String, ByVal LabelField As String) As GItemList
        Dim List As New GItemList(IsSortedByCodeAndCompanyCode, bDisplayCompanyCode)
        Dim RS As GMDBResultSet = Nothing
        Dim Field As New GBString
        If Not MDB.ExecuteQueryWithResultNoNbr(Query, RS) Then Return List
        Do Until RS.EOF
            Dim Entry As New GItem
            Field.SQLToVB(RS.rdoColumns(CodeField))
            Entry.Code = Trim(Field.Value)
            Field.SQLToVB(RS.rdoColumns(CompanyCodeField))
            Entry.Suffix = Trim(Field.Value)
            Field.SQLToVB(RS.rdoColumns(LabelField))
            Entry.Label = Entry.Code & If(bDisplayCompanyCode, "-" & Entry.Suffix, "") & " " & Trim(Field.Value)
            List.Add(Entry)
            RS.MoveNext()
        Loop
        RS.Close()
        Return List
    End Function

End Class
