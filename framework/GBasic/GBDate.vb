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
    ''' Loads a database value, or the column that holds it (a date or its ISO text); NULL gives
    ''' the empty date.
    ''' </summary>
    Public Sub SQLToVB(ByVal Source As Object)
        If TypeOf Source Is GMDBColumn Then Source = CType(Source, GMDBColumn).Value
        If IsDBNull(Source) OrElse Source Is Nothing Then
            Value = Nothing
        Else
            Value = Convert.ToDateTime(Source, Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' True when this date comes strictly before Other.
    ''' </summary>
    Public Function IsInfTo(ByVal Other As GBDate) As Boolean
        Return Value < Other.Value
    End Function

    Public Function IsDayEgalTo(ByVal Other As GBDate) As Boolean
        Return Value.Date = Other.Value.Date
    End Function

End Class
