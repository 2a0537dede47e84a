'----------------------------------------------------------------------------------------------
' Stand-in for the report engine's ReportDocument. The rows of a report are those of the data
' source given to SetDataSource (a DataSet: its first table; or a DataTable). The text form of a
' report is its name, a header line and one line per row; ExportToDisk writes that text.
'----------------------------------------------------------------------------------------------
Namespace CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private mDataSource As Object

        Public Sub SetDataSource(ByVal DataSource As Object)
            mDataSource = DataSource
        End Sub

        ''' <summary>
        ''' The rows the report shows.
        ''' </summary>
        Friend Function ReadRows() As DataTable
            If TypeOf mDataSource Is DataSet AndAlso CType(mDataSource, DataSet).Tables.Count > 0 Then Return CType(mDataSource, DataSet).Tables(0)
            If TypeOf mDataSource Is DataTable Then Return CType(mDataSource, DataTable)
            Return New DataTable
        End Function

        Friend Function ToText() As String
            Dim Rows As DataTable = ReadRows()
            Dim Text As New System.Text.StringBuilder
            Text.AppendLine(Me.GetType().Name)
            Text.AppendLine()
            Dim Cells As New List(Of String)
            For Each Column As DataColumn In Rows.Columns
                Cells.Add(Column.ColumnName)
            Next
            Text.AppendLine(String.Join(vbTab, Cells.ToArray()))
            For Each Row As DataRow In Rows.Rows
                Cells.Clear()
                For Each Cell As Object In Row.ItemArray
                    Cells.Add(Convert.ToString(Cell))
                Next
                Text.AppendLine(String.Join(vbTab, Cells.ToArray()))
            Next
            Return Text.ToString()
        End Function

        Public Sub ExportToDisk(ByVal FormatType As [Shared].ExportFormatType, ByVal FileName As String)
            File.WriteAllText(FileName, ToText())
        End Sub

        ''' <summary>
        ''' Releases the data source; the report can be closed and disposed more than once.
        ''' </summary>
        Public Sub Close()
            mDataSource = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

End Namespace

Namespace [Shared]

    Public Enum ExportFormatType
        CrystalReport = 1
    End Enum

End Namespace
