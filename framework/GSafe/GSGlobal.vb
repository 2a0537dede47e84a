''' <summary>
''' Holder of the rights and services framework (GSafe).
''' </summary>
Public Class GSGlobal
End Class
