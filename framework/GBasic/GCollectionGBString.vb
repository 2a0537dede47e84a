'----------------------------------------------------------------------------------------------
' GCollectionGBString : 1-based collection of GBString, by key (keys not case-sensitive)
'----------------------------------------------------------------------------------------------
Public Class GCollectionGBString
    Inherits GGenericCollection(Of GBString)
End Class
