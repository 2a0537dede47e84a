''' <summary>
''' A yes/no value.
''' </summary>
Public Class GBBoolean

    Public Value As Boolean

End Class
