'----------------------------------------------------------------------------------------------
' GCollectionString : 1-based collection of strings
'----------------------------------------------------------------------------------------------
Public Class GCollectionString

    Private mItems As New Collection

    Public Sub Add(ByVal Item As String, Optional ByVal Key As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        mItems.Add(Item, DirectCast(Key, String), Before, After)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            Return CStr(mItems(Index))
        End Get
    End Property
End Class
