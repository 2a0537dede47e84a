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
