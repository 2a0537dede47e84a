''' <summary>
''' A 1-based collection of items of one type, each with an optional key (keys are not
''' case-sensitive), like a VB Collection.
''' </summary>
Public Class GGenericCollection(Of T)
    Implements IEnumerable(Of T)

    Private ReadOnly m_Items As New Collection

    Public Sub Add(ByVal Item As T, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
        m_Items.Add(Item, Key, Before, After)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As T
        Get
            Return CType(m_Items(Index), T)
        End Get
    End Property

    ''' <summary>
    ''' The item of that key; Nothing when there is none.
    ''' </summary>
    Public Function FindItem(ByVal Key As String) As T
        If Not m_Items.Contains(Key) Then Return Nothing
        Return CType(m_Items(Key), T)
    End Function

    Public Function ExistItem(ByVal Key As String) As Boolean
        Return m_Items.Contains(Key)
    End Function

    Public Function ToArray() As T()
        Return New List(Of T)(Me).ToArray()
    End Function

    Public Iterator Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        For Each Entry As T In m_Items
            Yield Entry
        Next
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Items.GetEnumerator()
    End Function

End Class
