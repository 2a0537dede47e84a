'----------------------------------------------------------------------------------------------
' Stand-in for the report engine's viewer control: shows the text form of its ReportSource.
'----------------------------------------------------------------------------------------------
Namespace Windows.Forms

    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.UserControl

        Private mReportSource As Object
        Private ReadOnly Page As New System.Windows.Forms.TextBox

        Public Sub New()
            Page.Multiline = True
            Page.ReadOnly = True
            Page.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Page.WordWrap = False
            Page.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9)
            Page.Dock = System.Windows.Forms.DockStyle.Fill
            Controls.Add(Page)
        End Sub

        Public Property ReportSource() As Object
            Get
                Return mReportSource
            End Get
            Set(ByVal Value As Object)
                mReportSource = Value
                ' Takes only a ReportDocument; a file path, accepted by the Crystal Reports
                ' viewer, fails this cast.
                Page.Text = If(Value Is Nothing, "", CType(Value, CrystalReports.Engine.ReportDocument).ToText().Replace(vbTab, "   "))
            End Set
        End Property
    End Class

End Namespace
