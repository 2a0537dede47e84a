Partial Class FrmTarifsOrg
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
	Public ColDuree As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColCLUBEnfant As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColSTGMEnfant As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColSNTFEnfant As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColCLUBAdulte As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColSTGMAdulte As System.Windows.Forms.DataGridViewTextBoxColumn
	Public ColSNTFAdulte As System.Windows.Forms.DataGridViewTextBoxColumn
	Public WithEvents CMDQuit As System.Windows.Forms.Button
	Public WithEvents CMDVAlider As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Grid = New System.Windows.Forms.DataGridView
		Me.ColDuree = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColCLUBEnfant = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColSTGMEnfant = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColSNTFEnfant = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColCLUBAdulte = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColSTGMAdulte = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.ColSNTFAdulte = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.CMDQuit = New System.Windows.Forms.Button
		Me.CMDVAlider = New System.Windows.Forms.Button
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.ColDuree.HeaderText = "Durée"
		Me.ColDuree.ValueType = GetType(Short)
		Me.ColCLUBEnfant.HeaderText = "CLUB enfant"
		Me.ColCLUBEnfant.ValueType = GetType(Double)
		Me.ColSTGMEnfant.HeaderText = "STGM enfant"
		Me.ColSTGMEnfant.ValueType = GetType(Double)
		Me.ColSNTFEnfant.HeaderText = "SNTF enfant"
		Me.ColSNTFEnfant.ValueType = GetType(Double)
		Me.ColCLUBAdulte.HeaderText = "CLUB adulte"
		Me.ColCLUBAdulte.ValueType = GetType(Double)
		Me.ColSTGMAdulte.HeaderText = "STGM adulte"
		Me.ColSTGMAdulte.ValueType = GetType(Double)
		Me.ColSNTFAdulte.HeaderText = "SNTF adulte"
		Me.ColSNTFAdulte.ValueType = GetType(Double)
		Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDuree, Me.ColCLUBEnfant, Me.ColSTGMEnfant, Me.ColSNTFEnfant, Me.ColCLUBAdulte, Me.ColSTGMAdulte, Me.ColSNTFAdulte})
		Me.Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
		Me.Grid.Location = New System.Drawing.Point(12, 12)
		Me.Grid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.Grid.Name = "Grid"
		Me.Grid.Size = New System.Drawing.Size(736, 220)
		Me.Grid.TabIndex = 0
		Me.CMDVAlider.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.CMDVAlider.Location = New System.Drawing.Point(574, 244)
		Me.CMDVAlider.Name = "CMDVAlider"
		Me.CMDVAlider.Size = New System.Drawing.Size(81, 27)
		Me.CMDVAlider.TabIndex = 1
		Me.CMDVAlider.Text = "Valider"
		Me.CMDQuit.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.CMDQuit.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CMDQuit.Location = New System.Drawing.Point(661, 244)
		Me.CMDQuit.Name = "CMDQuit"
		Me.CMDQuit.Size = New System.Drawing.Size(81, 27)
		Me.CMDQuit.TabIndex = 2
		Me.CMDQuit.Text = "Quitter"
		Me.CancelButton = Me.CMDQuit
		Me.ClientSize = New System.Drawing.Size(760, 283)
		Me.Controls.Add(Me.Grid)
		Me.Controls.Add(Me.CMDVAlider)
		Me.Controls.Add(Me.CMDQuit)
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Name = "FrmTarifsOrg"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Tarifs des répartitions par organismes"
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
