''' <summary>
''' A report to run, set up the way the report control of the forms was: file, ODBC connect string
''' of the report and of a subreport (SubreportToChange), selection formula, titles, formulas
''' ("Name='text'"), sort fields ("{Table.Field}+" or "-") and parameters ("name;value;TRUE") by
''' slot, destination; setting Action to 1 runs it through the report engine, to a preview window
''' or to the printer.
''' </summary>
Public Class GReportDoc

    Private mFormulas As New SortedDictionary(Of Integer, String)
    Private mSortFields As New SortedDictionary(Of Integer, String)
    Private mParameters As New SortedDictionary(Of Integer, String)
    Private mConnects As New Dictionary(Of String, String)

    Public ReportFileName As String = ""
    ' The subreport that Connect applies to; "" for the report itself
    Public SubreportToChange As String = ""
    Public ReportTitle As String = ""
    Public SelectionFormula As String = ""
    Public WindowTitle As String = ""
    Public WindowState As System.Windows.Forms.FormWindowState = System.Windows.Forms.FormWindowState.Normal
    Public Destination As GReportViewer.DestinationEnum

    Public Sub Reset()
        mFormulas.Clear()
        mSortFields.Clear()
        mParameters.Clear()
        mConnects.Clear()
        ReportFileName = ""
        SubreportToChange = ""
        ReportTitle = ""
        SelectionFormula = ""
        WindowTitle = ""
        WindowState = System.Windows.Forms.FormWindowState.Normal
        Destination = GReportViewer.DestinationEnum.RptToWindow
    End Sub

    Public WriteOnly Property FFormulas(ByVal Index As Integer) As String
        Set(ByVal Value As String)
            mFormulas(Index) = Value
        End Set
    End Property

    Public WriteOnly Property Connect() As String
        Set(ByVal Value As String)
            mConnects(SubreportToChange) = Value
        End Set
    End Property

    Public WriteOnly Property ParameterFields(ByVal Index As Integer) As String
        Set(ByVal Value As String)
            mParameters(Index) = Value
        End Set
    End Property

    Public WriteOnly Property SortFields(ByVal Index As Integer) As String
        Set(ByVal Value As String)
            mSortFields(Index) = Value
        End Set
    End Property

    Public WriteOnly Property Action() As Integer
        Set(ByVal Value As Integer)
            If Value = 1 Then Run()
        End Set
    End Property

    ' The value of Key in a connect string ("DSN=...;UID=...;PWD=...;")
    Private Shared Function ConnectValue(ByVal Connect As String, ByVal Key As String) As String
        For Each Part As String In Connect.Split(";"c)
            If Part.StartsWith(Key & "=", StringComparison.OrdinalIgnoreCase) Then Return Part.Substring(Key.Length + 1)
        Next
        Return ""
    End Function

    Private Sub Run()
        Dim Report As New ReportDocument
        Report.Load(ReportFileName)
        For Each Logon As KeyValuePair(Of String, String) In mConnects
            Dim Target As ReportDocument = If(Logon.Key = "", Report, Report.Subreports(Logon.Key))
            Target.SetDatabaseLogon(ConnectValue(Logon.Value, "UID"), ConnectValue(Logon.Value, "PWD"), ConnectValue(Logon.Value, "DSN"), "")
        Next
        For Each Parameter As String In mParameters.Values
            Dim Parts() As String = Parameter.Split(";"c)
            Report.SetParameterValue(Parts(0), Parts(1))
        Next
        If ReportTitle <> "" Then Report.SummaryInfo.ReportTitle = ReportTitle
        For Each Formula As String In mFormulas.Values
            Dim Pos As Integer = Formula.IndexOf("="c)
            If Pos > 0 Then Report.DataDefinition.FormulaFields(Formula.Substring(0, Pos).Trim()).Text = Formula.Substring(Pos + 1)
        Next
        Report.RecordSelectionFormula = SelectionFormula
        For Each Sort As String In mSortFields.Values
            Report.DataDefinition.SortFields.Add(New SortField With {.Field = Sort.TrimEnd("+"c, "-"c), .SortDirection = If(Sort.EndsWith("-"), SortDirection.DescendingOrder, SortDirection.AscendingOrder)})
        Next
        If Destination = GReportViewer.DestinationEnum.DestinationToPrinter Then
            Report.PrintToPrinter(1, False, 0, 0)
        Else
            Dim Viewer As New GReportViewer
            Viewer.Text = If(WindowTitle <> "", WindowTitle, IO.Path.GetFileNameWithoutExtension(ReportFileName.Replace("\"c, "/"c)))
            Viewer.WindowState = WindowState
            Viewer.CrystalReportViewer1.ReportSource = Report
            Viewer.Show()
        End If
    End Sub

End Class

''' <summary>
''' Preview window of a report.
''' </summary>
Public Class GReportViewer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Where a report goes: the preview window (under each name the forms use) or the printer.
    ''' </summary>
    Public Enum DestinationEnum
        RptToWindow = 0
        GReportDestinationScreen = RptToWindow
        EWindow = RptToWindow
        DestinationToPrinter = 1
    End Enum

    Public ReadOnly CrystalReportViewer1 As New CrystalDecisions.Windows.Forms.CrystalReportViewer

    Public Sub New()
        Size = New System.Drawing.Size(800, 600)
        CrystalReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Controls.Add(CrystalReportViewer1)
    End Sub

End Class
