''' <summary>
''' A date value, with its SQL literal forms for each kind of database.
''' </summary>
Public Class GBDate

    Public Value As Date

    Public Sub New()
    End Sub

    Public Sub New(ByVal Value As Date)
        Me.Value = Value
    End Sub

    Public Function DateVBtoSQL(ByVal BaseType As GDeclaration.EDBJob) As String
        Return "'" & Value.ToString("yyyy-MM-dd") & "'"
    End Function

    Public Function DateTimeVBtoSQL(ByVal BaseType As GDeclaration.EDBJob) As String
        Return "'" & Value.ToString("yyyy-MM-dd HH:mm:ss") & "'"
    End Function

    ''' <summary>
    ''' Takes a value read from the database (a field, or its Value): NULL gives no date.
    ''' </summary>
    Public Sub SQLToVB(ByVal Field As Object)
        If TypeOf Field Is GMDBColumn Then Field = CType(Field, GMDBColumn).Value
        If Field Is Nothing OrElse IsDBNull(Field) Then
            Value = Nothing
        ElseIf TypeOf Field Is Date Then
            Value = CDate(Field)
        Else
            Value = Date.Parse(CStr(Field), Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

End Class
