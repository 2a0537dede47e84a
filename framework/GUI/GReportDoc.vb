''' <summary>
''' A report run from its settings, on the report engine: its file, the ODBC connection of the
''' report and of a subreport, record selection, formulas, parameters and titles. Setting Action
''' to 1 runs it to its destination.
''' </summary>
Public Class GReportDoc

    Private m_Subreport As String = ""
    Private m_Connects As New Dictionary(Of String, String)
    Private m_Formulas As New SortedDictionary(Of Integer, String)
    Private m_Parameters As New SortedDictionary(Of Integer, String)

    Public Property ReportFileName As String = ""
    Public Property SelectionFormula As String = ""
    Public Property WindowTitle As String = ""
    Public Property ReportTitle As String = ""
    Public Property WindowState As System.Windows.Forms.FormWindowState
    Public Property Destination As GReportViewer.DestinationEnum

    Public Sub Reset()
        m_Subreport = ""
        m_Connects.Clear()
        m_Formulas.Clear()
        m_Parameters.Clear()
        ReportFileName = ""
        SelectionFormula = ""
        WindowTitle = ""
        ReportTitle = ""
        WindowState = System.Windows.Forms.FormWindowState.Normal
        Destination = GReportViewer.DestinationEnum.EWindow
    End Sub

    ' The subreport that Connect applies to; "" for the report itself
    Public Property SubreportToChange() As String
        Get
            Return m_Subreport
        End Get
        Set(ByVal Value As String)
            m_Subreport = Value
        End Set
    End Property

    ' DSN=...;UID=...;PWD=...; of the report or subreport
    Public Property Connect() As String
        Get
            Dim Value As String = ""
            m_Connects.TryGetValue(m_Subreport, Value)
            Return Value
        End Get
        Set(ByVal Value As String)
            m_Connects(m_Subreport) = Value
        End Set
    End Property

    ' Name='text' of a formula field
    Public Property FFormulas(ByVal Index As Integer) As String
        Get
            Return m_Formulas(Index)
        End Get
        Set(ByVal Value As String)
            m_Formulas(Index) = Value
        End Set
    End Property

    ' name;value;TRUE of a parameter field
    Public Property ParameterFields(ByVal Index As Integer) As String
        Get
            Return m_Parameters(Index)
        End Get
        Set(ByVal Value As String)
            m_Parameters(Index) = Value
        End Set
    End Property

    Public WriteOnly Property Action() As Integer
        Set(ByVal Value As Integer)
            If Value = 1 Then Run()
        End Set
    End Property

    Private Sub Run()
        Dim Report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Report.Load(ReportFileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
        For Each Entry As KeyValuePair(Of String, String) In m_Connects
            Dim Target As CrystalDecisions.CrystalReports.Engine.ReportDocument = If(Entry.Key = "", Report, Report.Subreports(Entry.Key))
            Target.SetDatabaseLogon(ConnectValue(Entry.Value, "UID"), ConnectValue(Entry.Value, "PWD"), ConnectValue(Entry.Value, "DSN"), "")
        Next
        Report.RecordSelectionFormula = SelectionFormula
        For Each Formula As String In m_Formulas.Values
            Dim Pos As Integer = Formula.IndexOf("="c)
            Report.DataDefinition.FormulaFields(Formula.Substring(0, Pos)).Text = Formula.Substring(Pos + 1)
        Next
        For Each Parameter As String In m_Parameters.Values
            Dim Parts() As String = Parameter.Split(";"c)
            Report.SetParameterValue(Parts(0), Parts(1))
        Next
        Report.SummaryInfo.ReportTitle = ReportTitle
        Dim Viewer As New GReportViewer
        Viewer.Text = WindowTitle
        Viewer.WindowState = WindowState
        Viewer.Viewer.ReportSource = Report
        Viewer.Show()
    End Sub

    Private Shared Function ConnectValue(ByVal Connect As String, ByVal Key As String) As String
        For Each Part As String In Connect.Split(";"c)
            If Part.StartsWith(Key & "=", StringComparison.OrdinalIgnoreCase) Then Return Part.Substring(Key.Length + 1)
        Next
        Return ""
    End Function

End Class

''' <summary>
''' The window that shows a report.
''' </summary>
Public Class GReportViewer
    Inherits System.Windows.Forms.Form

    Public Enum DestinationEnum
        EWindow = 0
    End Enum

    Public ReadOnly Viewer As New CrystalDecisions.Windows.Forms.CrystalReportViewer

    Public Sub New()
        Viewer.Dock = System.Windows.Forms.DockStyle.Fill
        Controls.Add(Viewer)
        Size = New System.Drawing.Size(800, 600)
    End Sub

End Class
