'----------------------------------------------------------------------------------------------
' GCollectionGBString : 1-based collection of GBString, by key (keys not case-sensitive)
'----------------------------------------------------------------------------------------------
Public Class GCollectionGBString

    Private mItems As New Collection

    Public Sub Add(ByVal Item As GBString, ByVal Key As String, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        mItems.Add(Item, Key, Before, After)
    End Sub

    ''' <summary>
    ''' The item of that key; Nothing when there is none.
    ''' </summary>
    Public Function FindItem(ByVal Key As String) As GBString
        If Not mItems.Contains(Key) Then Return Nothing
        Return CType(mItems(Key), GBString)
    End Function

    Public Function ExistItem(ByVal Key As String) As Boolean
        Return mItems.Contains(Key)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As GBString
        Get
            Return CType(mItems(Index), GBString)
        End Get
    End Property
End Class
