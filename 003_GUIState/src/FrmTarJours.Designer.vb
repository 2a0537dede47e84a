Partial Class FrmTarJours
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	Private components As System.ComponentModel.IContainer
	Public WithEvents Grid As System.Windows.Forms.DataGridView
	Public ColPriceGroup As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColValAss As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColValSansAss As System.Windows.Forms.DataGridViewTextBoxColumn
	Public WithEvents CMDQuit As System.Windows.Forms.Button
	Public WithEvents CMDVAlider As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Grid = New System.Windows.Forms.DataGridView
		Me.ColPriceGroup = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColValAss = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColValSansAss = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.CMDQuit = New System.Windows.Forms.Button
		Me.CMDVAlider = New System.Windows.Forms.Button
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.ColPriceGroup.HeaderText = "Groupe tarifaire"
		Me.ColPriceGroup.ValueType = GetType(String)
		Me.ColValAss.HeaderText = "Valeur assurée"
		Me.ColValAss.ValueType = GetType(Double)
		Me.ColValSansAss.HeaderText = "Valeur non assurée"
		Me.ColValSansAss.ValueType = GetType(Double)
		Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColPriceGroup, Me.ColValAss, Me.ColValSansAss})
		Me.Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
		Me.Grid.Location = New System.Drawing.Point(12, 12)
		Me.Grid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.Grid.Name = "Grid"
		Me.Grid.Size = New System.Drawing.Size(376, 220)
		Me.Grid.TabIndex = 0
		Me.CMDVAlider.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.CMDVAlider.Location = New System.Drawing.Point(214, 244)
		Me.CMDVAlider.Name = "CMDVAlider"
		Me.CMDVAlider.Size = New System.Drawing.Size(81, 27)
		Me.CMDVAlider.TabIndex = 1
		Me.CMDVAlider.Text = "Valider"
		Me.CMDQuit.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.CMDQuit.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CMDQuit.Location = New System.Drawing.Point(301, 244)
		Me.CMDQuit.Name = "CMDQuit"
		Me.CMDQuit.Size = New System.Drawing.Size(81, 27)
		Me.CMDQuit.TabIndex = 2
		Me.CMDQuit.Text = "Quitter"
		Me.CancelButton = Me.CMDQuit
		Me.ClientSize = New System.Drawing.Size(400, 283)
		Me.Controls.Add(Me.Grid)
		Me.Controls.Add(Me.CMDVAlider)
		Me.Controls.Add(Me.CMDQuit)
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Name = "FrmTarJours"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Tarifs des journées assurables"
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
