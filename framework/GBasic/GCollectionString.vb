'----------------------------------------------------------------------------------------------
' GCollectionString : 1-based collection of strings
'----------------------------------------------------------------------------------------------
Public Class GCollectionString
    Inherits GGenericCollection(Of String)
End Class
