''' <summary>
''' A number value, with its SQL literal.
''' </summary>
Public Class GBDouble

    Public Value As Double

    Public Function VBtoSQL() As String
        Return Value.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
