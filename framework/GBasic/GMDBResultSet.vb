'----------------------------------------------------------------------------------------------
' GMDBResultSet : rows of a query, read forward with EOF/MoveNext (RDO style)
'----------------------------------------------------------------------------------------------
Public Class GMDBResultSet

    Private mTable As DataTable
    ''' <summary>
    ''' Zero-based index of the current row in mTable. It starts at 0, so a new result set is
    ''' already on its first row, and EOF means the index has passed the last row.
    ''' </summary>
    Private mRow As Integer

    Friend Sub New(ByVal Table As DataTable)
        mTable = Table
    End Sub

    Friend ReadOnly Property RowCount() As Integer
        Get
            Return mTable.Rows.Count
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return mRow >= mTable.Rows.Count
        End Get
    End Property

    Public Sub MoveNext()
        mRow += 1
    End Sub

    Public Sub MoveFirst()
        mRow = 0
    End Sub

    Public Sub Close()
        mTable.Dispose()
    End Sub

    Public ReadOnly Property rdoColumns(ByVal Name As String) As GMDBColumn
        Get
            ' Reads the named field of the current row. At EOF the row index is out of range and
            ' the access throws.
            Return New GMDBColumn(mTable.Rows(mRow)(Name))
        End Get
    End Property
End Class

' A field of the current row; Value is DBNull.Value for SQL NULL.
Public Class GMDBColumn
    Private mValue As Object

    Friend Sub New(ByVal Value As Object)
        mValue = Value
    End Sub

    Public ReadOnly Property Value() As Object
        Get
            Return mValue
        End Get
    End Property
End Class
