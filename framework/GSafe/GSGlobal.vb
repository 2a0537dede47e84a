''' <summary>
''' Holder of the rights framework, one per part (UpgradeSupport).
''' </summary>
Public Class GSGlobal
End Class
