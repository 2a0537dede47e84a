''' <summary>
''' Holder of the sales framework (GSale).
''' </summary>
Public Class GSLGlobal
End Class
