'----------------------------------------------------------------------------------------------
' Stand-in for the report engine's ReportDocument. The rows of a report are those of the data
' source given to SetDataSource (a DataSet: its first table; or a DataTable), or those its report
' file selects. A report file here is plain text:
'   [Report]
'   Title=...            title written above the rows
'   Table=...            table the rows come from
'   Fields=A,B,C         its columns shown
' The rows are read through the ODBC DSN given to SetDatabaseLogon (as server name), filtered by
' RecordSelectionFormula ({Table.Field} names, = <> AND OR IN, like with * and ?, and quoted
' texts) and ordered by the sort fields. A subreport takes its own logon. The text form of a
' report is its title (SummaryInfo's, else the file's), each formula set (name: value), each
' parameter (name: value), a header line and one line per row; ExportToDisk writes it.
'----------------------------------------------------------------------------------------------
Namespace CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private mDataSource As Object
        Private mFileName As String = ""
        Private mTitle As String = ""
        Private mTable As String = ""
        Private mFields As String = ""
        Private mConnect As String = ""
        Private ReadOnly mSubreports As New Dictionary(Of String, ReportDocument)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly mParameters As New List(Of String)

        Public RecordSelectionFormula As String = ""
        Public ReadOnly DataDefinition As New DataDefinition
        Public ReadOnly PrintOptions As New PrintOptions
        Public ReadOnly SummaryInfo As New SummaryInfo

        Public ReadOnly Property FileName() As String
            Get
                Return mFileName
            End Get
        End Property

        Public Sub Load(ByVal FileName As String)
            mFileName = FileName
            For Each Line As String In File.ReadAllLines(FileName.Replace("\"c, Path.DirectorySeparatorChar))
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos < 0 Then Continue For
                Dim Value As String = Line.Substring(Pos + 1).Trim()
                Select Case Line.Substring(0, Pos).Trim().ToLowerInvariant()
                    Case "title" : mTitle = Value
                    Case "table" : mTable = Value
                    Case "fields" : mFields = Value
                End Select
            Next
        End Sub

        ''' <summary>
        ''' ODBC logon of the report's tables: Server is the DSN.
        ''' </summary>
        Public Sub SetDatabaseLogon(ByVal User As String, ByVal Password As String, ByVal Server As String, ByVal Database As String)
            mConnect = "DSN=" & Server & If(User = "", "", ";UID=" & User) & If(Password = "", "", ";PWD=" & Password)
        End Sub

        Public ReadOnly Property Subreports(ByVal Name As String) As ReportDocument
            Get
                If Not mSubreports.ContainsKey(Name) Then mSubreports(Name) = New ReportDocument
                Return mSubreports(Name)
            End Get
        End Property

        Public Sub SetParameterValue(ByVal Name As String, ByVal Value As Object)
            mParameters.Add(Name & ": " & Convert.ToString(Value))
        End Sub

        Public Sub SetDataSource(ByVal DataSource As Object)
            mDataSource = DataSource
        End Sub

        ''' <summary>
        ''' The rows the report shows.
        ''' </summary>
        Friend Function ReadRows() As DataTable
            If TypeOf mDataSource Is DataSet AndAlso CType(mDataSource, DataSet).Tables.Count > 0 Then Return CType(mDataSource, DataSet).Tables(0)
            If TypeOf mDataSource Is DataTable Then Return CType(mDataSource, DataTable)
            Dim SQL As String = "SELECT " & mFields & " FROM " & mTable
            If RecordSelectionFormula <> "" Then
                Dim Condition As String = Text.RegularExpressions.Regex.Replace(RecordSelectionFormula, "\{([^}]*)\}", "$1")
                SQL &= " WHERE " & Text.RegularExpressions.Regex.Replace(Condition, "(?i)\blike\s+'((?:[^']|'')*)'", Function(m) "LIKE '" & m.Groups(1).Value.Replace("*", "%").Replace("?", "_") & "'")
            End If
            Dim Order As New List(Of String)
            For Each Sort As SortField In DataDefinition.SortFields
                Order.Add(Sort.Field.Trim("{"c, "}"c) & If(Sort.SortDirection = SortDirection.DescendingOrder, " DESC", ""))
            Next
            If Order.Count > 0 Then SQL &= " ORDER BY " & String.Join(", ", Order.ToArray())
            ReadRows = New DataTable
            Using Adapter As New Odbc.OdbcDataAdapter(SQL, mConnect)
                Adapter.Fill(ReadRows)
            End Using
        End Function

        Friend Function ToText() As String
            Dim Rows As DataTable = ReadRows()
            Dim Text As New System.Text.StringBuilder
            Text.AppendLine(If(SummaryInfo.ReportTitle <> "", SummaryInfo.ReportTitle, mTitle))
            For Each Formula As FormulaFieldDefinition In DataDefinition.FormulaFields
                Text.AppendLine(Formula.Name & ": " & Formula.Text.Trim("'"c, """"c))
            Next
            For Each Parameter As String In mParameters
                Text.AppendLine(Parameter)
            Next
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

        ''' <summary>
        ''' Prints the text form on PrintOptions.PrinterName (the default printer when empty).
        ''' </summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal Collated As Boolean, ByVal StartPageN As Integer, ByVal EndPageN As Integer)
            Dim Lines As String() = ToText().Replace(vbTab, "   ").Split({vbCrLf, vbLf}, StringSplitOptions.None)
            Dim Line As Integer = 0
            Using Document As New Drawing.Printing.PrintDocument, Font As New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9)
                If PrintOptions.PrinterName <> "" Then Document.PrinterSettings.PrinterName = PrintOptions.PrinterName
                Document.PrinterSettings.Copies = CShort(nCopies)
                Document.DocumentName = Path.GetFileNameWithoutExtension(mFileName)
                AddHandler Document.PrintPage, Sub(sender As Object, e As Drawing.Printing.PrintPageEventArgs)
                                                   Dim y As Single = e.MarginBounds.Top
                                                   Do While Line < Lines.Length AndAlso y + Font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                                                       e.Graphics.DrawString(Lines(Line), Font, Drawing.Brushes.Black, e.MarginBounds.Left, y)
                                                       y += Font.GetHeight(e.Graphics)
                                                       Line += 1
                                                   Loop
                                                   e.HasMorePages = Line < Lines.Length
                                               End Sub
                Document.Print()
            End Using
        End Sub
    End Class

    Public Class DataDefinition
        Public ReadOnly FormulaFields As New FormulaFieldDefinitions
        Public ReadOnly SortFields As New List(Of SortField)
    End Class

    ''' <summary>
    ''' The formulas of a report by name; a name not set yet is added with an empty text.
    ''' </summary>
    Public Class FormulaFieldDefinitions
        Inherits ObjectModel.KeyedCollection(Of String, FormulaFieldDefinition)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Name As String) As FormulaFieldDefinition
            Get
                If Not Contains(Name) Then Add(New FormulaFieldDefinition(Name))
                Return MyBase.Item(Name)
            End Get
        End Property

        Protected Overrides Function GetKeyForItem(ByVal Formula As FormulaFieldDefinition) As String
            Return Formula.Name
        End Function
    End Class

    Public Class FormulaFieldDefinition
        Public ReadOnly Name As String
        Public Text As String = ""

        Friend Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Enum SortDirection
        AscendingOrder = 0
        DescendingOrder = 1
    End Enum

    ''' <summary>
    ''' A sort of the rows: Field is a {Table.Field} name.
    ''' </summary>
    Public Class SortField
        Public Field As String
        Public SortDirection As SortDirection
    End Class

    Public Class PrintOptions
        Public PrinterName As String = ""
    End Class

    Public Class SummaryInfo
        Public ReportTitle As String = ""
    End Class

End Namespace

Namespace [Shared]

    Public Enum ExportFormatType
        CrystalReport = 1
    End Enum

End Namespace
