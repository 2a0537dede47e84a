''' <summary>
''' A two-dimension array of values (rows, columns) that a grid shows: a DataTable of Object
''' columns, so a bound grid follows its changes. New cells hold DBNull.Value.
''' </summary>
Public Class GXArray

    Private ReadOnly m_Table As New System.Data.DataTable
    Private m_Lower1 As Integer
    Private m_Lower2 As Integer

    ' Sets the bounds, keeping the values that stay inside them; Upper1 = Lower1 - 1 is no row
    Public Sub [Redim](ByVal Lower1 As Integer, ByVal Upper1 As Integer, ByVal Lower2 As Integer, ByVal Upper2 As Integer)
        m_Lower1 = Lower1
        m_Lower2 = Lower2
        Do While m_Table.Columns.Count < Upper2 - Lower2 + 1
            m_Table.Columns.Add("C" & m_Table.Columns.Count, GetType(Object))
        Loop
        Do While m_Table.Rows.Count > Upper1 - Lower1 + 1
            m_Table.Rows.RemoveAt(m_Table.Rows.Count - 1)
        Loop
        Do While m_Table.Rows.Count < Upper1 - Lower1 + 1
            m_Table.Rows.Add(m_Table.NewRow())
        Loop
    End Sub

    ' Dimension 1: rows, 2: columns
    Public Function LowerBound(ByVal Dimension As Integer) As Integer
        Return If(Dimension = 1, m_Lower1, m_Lower2)
    End Function

    Public Function UpperBound(ByVal Dimension As Integer) As Integer
        Return If(Dimension = 1, m_Lower1 + m_Table.Rows.Count, m_Lower2 + m_Table.Columns.Count) - 1
    End Function

    Default Public Property Value(ByVal Row As Integer, ByVal Column As Integer) As Object
        Get
            Return m_Table.Rows(Row - m_Lower1)(Column - m_Lower2)
        End Get
        Set(ByVal NewValue As Object)
            m_Table.Rows(Row - m_Lower1)(Column - m_Lower2) = If(NewValue, DBNull.Value)
        End Set
    End Property

    ' Removes a row (Dimension 1); the rows after it move up
    Public Sub Delete(ByVal Dimension As Integer, ByVal Index As Integer)
        m_Table.Rows.RemoveAt(Index - m_Lower1)
    End Sub

    ' The grid shows the array: its column i, column i of the array
    Public Sub BindToGrid(ByVal Grid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Grid.DataSource = m_Table
    End Sub

End Class
