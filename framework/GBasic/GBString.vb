''' <summary>
''' A text value, with its SQL literal forms.
''' </summary>
Public Class GBString

    Public Value As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal Value As String)
        Me.Value = Value
    End Sub

    ''' <summary>
    ''' Splits Value at the first Separator: Left gets what stands before it, Right what follows
    ''' (all of Value and "" when the separator is absent).
    ''' </summary>
    Public Sub Separate(ByVal Separator As String, ByRef Left As String, ByRef Right As String, ByVal Compare As CompareMethod)
        Dim Pos As Integer = InStr(1, Value, Separator, Compare)
        If Pos = 0 Then
            Left = Value
            Right = ""
        Else
            Left = Mid(Value, 1, Pos - 1)
            Right = Mid(Value, Pos + Len(Separator))
        End If
    End Sub

    Public Function VBtoSQL() As String
        Return VBtoSQL(Value)
    End Function

    Public Shared Function VBtoSQL(ByVal s As String) As String
        Return "'" & Replace(If(s, ""), "'", "''") & "'"
    End Function

    ''' <summary>
    ''' The comparison to append to a column name: ='x', or IS NULL for an empty value.
    ''' </summary>
    Public Function VBtoSQLEgal() As String
        If Value = "" Then Return " IS NULL"
        Return "=" & VBtoSQL()
    End Function

    ''' <summary>
    ''' The comparison to append to a column name: &lt;&gt;'x', or IS NOT NULL for an empty value.
    ''' </summary>
    Public Function VBtoSQLDiff() As String
        If Value = "" Then Return " IS NOT NULL"
        Return "<>" & VBtoSQL()
    End Function

    ''' <summary>
    ''' Value as a quoted LIKE pattern: the user's wildcards * and ? become SQL's % and _, or stay
    ''' as they are for a report selection formula.
    ''' </summary>
    Public Function TranslateLikeCriteria(ByVal bReportFormula As Boolean) As String
        If bReportFormula Then Return VBtoSQL()
        Return VBtoSQL(Value.Replace("*", "%").Replace("?", "_"))
    End Function

    ''' <summary>
    ''' Loads a database value, or the column that holds it; NULL gives "".
    ''' </summary>
    Public Sub SQLToVB(ByVal Source As Object)
        If TypeOf Source Is GMDBColumn Then Source = CType(Source, GMDBColumn).Value
        Value = If(Source Is Nothing OrElse IsDBNull(Source), "", Convert.ToString(Source))
    End Sub

    Public Function VBtoCR() As String
        Return (New GBGlobal).GB.VBtoCR(Value)
    End Function

End Class
