Option Strict Off
Option Explicit On

Partial Class frmGTSKPrinting
#Region "Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    Public WithEvents tmrGTSKPrinting As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.tmrGTSKPrinting = New System.Windows.Forms.Timer(Me.components)
		'
		'tmrGTSKPrinting
		'
		Me.tmrGTSKPrinting.Interval = 10
		'
		'frmGTSKPrinting
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(160, 26)
		Me.ControlBox = False
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(11, 49)
		Me.Name = "frmGTSKPrinting"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.Text = "GTSKPrinting"
		Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
	End Sub
#End Region 
End Class
