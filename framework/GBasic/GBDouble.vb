''' <summary>
''' A number value.
''' </summary>
Public Class GBDouble

    Public Value As Double

End Class
