'----------------------------------------------------------------------------------------------
' Stand-in for the Crystal Reports engine (CrystalDecisions), a report renderer that cannot be had
' here. A report file is text, one Key=Value a line (';' starts a comment):
'   Source=   the FROM clause of the report's rows
'   Fields=   the columns shown, comma-separated
'   Sort=     the ORDER BY of the rows
'   Formulas= the formula fields shown above the rows, in that order
' The document takes the ODBC logon, the record selection formula ({Table.Field}, like with * and
' ?), the formula values and parameters, and renders the title, the formulas and the rows as text.
'----------------------------------------------------------------------------------------------
Namespace CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private ReadOnly m_Definition As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Subreports As New Dictionary(Of String, ReportDocument)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Parameters As New List(Of String)
        Private m_Connect As String = ""

        Public Property RecordSelectionFormula As String = ""
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property SummaryInfo As New SummaryInfo

        Public Sub Load(ByVal FileName As String)
            m_Definition.Clear()
            For Each Line As String In System.IO.File.ReadAllLines(FileName)
                Dim Pos As Integer = Line.IndexOf("="c)
                If Not Line.TrimStart().StartsWith(";") AndAlso Pos > 0 Then m_Definition(Line.Substring(0, Pos).Trim()) = Line.Substring(Pos + 1).Trim()
            Next
        End Sub

        ' The ODBC data source (server) the rows are read from
        Public Sub SetDatabaseLogon(ByVal User As String, ByVal Password As String, ByVal Server As String, ByVal Database As String)
            m_Connect = "DSN=" & Server & ";UID=" & User & ";PWD=" & Password
        End Sub

        Public ReadOnly Property Subreports(ByVal Name As String) As ReportDocument
            Get
                If Not m_Subreports.ContainsKey(Name) Then m_Subreports(Name) = New ReportDocument
                Return m_Subreports(Name)
            End Get
        End Property

        Public Sub SetParameterValue(ByVal Name As String, ByVal Value As Object)
            m_Parameters.Add(Name & " = " & Convert.ToString(Value))
        End Sub

        ''' <summary>
        ''' The report as text: title, formula values, parameters, then one line per row.
        ''' </summary>
        Friend Function Render() As String
            Dim Text As New System.Text.StringBuilder
            If SummaryInfo.ReportTitle <> "" Then Text.AppendLine(SummaryInfo.ReportTitle)
            For Each Name As String In Definition("Formulas").Split(","c)
                If Name.Trim() <> "" Then Text.AppendLine(StringValue(DataDefinition.FormulaFields(Name.Trim()).Text))
            Next
            For Each Parameter As String In m_Parameters
                Text.AppendLine(Parameter)
            Next
            Text.AppendLine()
            Dim SQL As String = "SELECT " & Definition("Fields") & " FROM " & Definition("Source")
            If RecordSelectionFormula <> "" Then SQL = SQL & " WHERE " & ToSQL(RecordSelectionFormula)
            If Definition("Sort") <> "" Then SQL = SQL & " ORDER BY " & Definition("Sort")
            Try
                Using Connection As New OdbcConnection(m_Connect)
                    Connection.Open()
                    Using Reader As OdbcDataReader = New OdbcCommand(SQL, Connection).ExecuteReader()
                        Dim Names As New List(Of String)
                        For i As Integer = 0 To Reader.FieldCount - 1
                            Names.Add(Reader.GetName(i))
                        Next
                        Text.AppendLine(String.Join(" | ", Names))
                        While Reader.Read()
                            Dim Values As New List(Of String)
                            For i As Integer = 0 To Reader.FieldCount - 1
                                Values.Add(Convert.ToString(Reader(i)))
                            Next
                            Text.AppendLine(String.Join(" | ", Values))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                Text.AppendLine(ex.Message)
            End Try
            Return Text.ToString()
        End Function

        Private Function Definition(ByVal Key As String) As String
            Dim Value As String = ""
            m_Definition.TryGetValue(Key, Value)
            Return Value
        End Function

        ' The text of a string formula ('...' or "...")
        Private Shared Function StringValue(ByVal Formula As String) As String
            Formula = Formula.Trim()
            If Formula.Length >= 2 AndAlso (Formula.StartsWith("'") OrElse Formula.StartsWith("""")) Then
                Return Formula.Substring(1, Formula.Length - 2).Replace(Formula(0) & Formula(0), Formula(0))
            End If
            Return Formula
        End Function

        ' A record selection formula as an SQL condition: fields without braces, like patterns
        ' with SQL wildcards
        Private Shared Function ToSQL(ByVal Formula As String) As String
            Formula = Regex.Replace(Formula, "\{([^}]*)\}", "$1")
            Return Regex.Replace(Formula, "(?i)\blike\s+'((?:[^']|'')*)'", Function(m) "LIKE '" & m.Groups(1).Value.Replace("*", "%").Replace("?", "_") & "'")
        End Function

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
    End Class

    Public Class FormulaFieldDefinitions

        Private ReadOnly m_Fields As New Dictionary(Of String, FormulaFieldDefinition)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal Name As String) As FormulaFieldDefinition
            Get
                If Not m_Fields.ContainsKey(Name) Then m_Fields(Name) = New FormulaFieldDefinition
                Return m_Fields(Name)
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinition
        Public Property Text As String = ""
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
    End Class

End Namespace

Namespace Windows.Forms

    ''' <summary>
    ''' Shows a report document as text.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.UserControl

        Private ReadOnly m_Text As New System.Windows.Forms.TextBox
        Private m_ReportSource As Object

        Public Sub New()
            m_Text.Multiline = True
            m_Text.ReadOnly = True
            m_Text.ScrollBars = System.Windows.Forms.ScrollBars.Both
            m_Text.WordWrap = False
            m_Text.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9)
            m_Text.Dock = System.Windows.Forms.DockStyle.Fill
            Controls.Add(m_Text)
        End Sub

        Public Property ReportSource() As Object
            Get
                Return m_ReportSource
            End Get
            Set(ByVal Value As Object)
                m_ReportSource = Value
                m_Text.Text = CType(Value, CrystalReports.Engine.ReportDocument).Render().Replace(vbLf, vbCrLf)
            End Set
        End Property
    End Class

End Namespace
