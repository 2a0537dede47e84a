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

End Class
