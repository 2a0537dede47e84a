Partial Class FrmJournalJournees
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents CMDQuit As System.Windows.Forms.Button
	Public WithEvents CMDVAlider As System.Windows.Forms.Button
	Public WithEvents Fin As GXMask.GMask
	Public WithEvents Debut As GXMask.GMask
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents LabelDateDebut As System.Windows.Forms.Label
	Public WithEvents LabelDateFin As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.CMDQuit = New System.Windows.Forms.Button
		Me.CMDVAlider = New System.Windows.Forms.Button
		Me.Fin = New GXMask.GMask
		Me.Debut = New GXMask.GMask
		Me.Label1 = New System.Windows.Forms.Label
		Me.LabelDateDebut = New System.Windows.Forms.Label
		Me.LabelDateFin = New System.Windows.Forms.Label
		CType(Me.Fin, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Debut, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.CMDQuit.BackColor = System.Drawing.SystemColors.Control
		Me.CMDQuit.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMDQuit.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CMDQuit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMDQuit.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMDQuit.Location = New System.Drawing.Point(250, 186)
		Me.CMDQuit.Name = "CMDQuit"
		Me.CMDQuit.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMDQuit.Size = New System.Drawing.Size(81, 27)
		Me.CMDQuit.TabIndex = 3
		Me.CMDQuit.Text = "Quitter"
		Me.CMDQuit.UseVisualStyleBackColor = True
		Me.CMDVAlider.BackColor = System.Drawing.SystemColors.Control
		Me.CMDVAlider.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMDVAlider.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMDVAlider.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CMDVAlider.Location = New System.Drawing.Point(163, 186)
		Me.CMDVAlider.Name = "CMDVAlider"
		Me.CMDVAlider.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMDVAlider.Size = New System.Drawing.Size(81, 27)
		Me.CMDVAlider.TabIndex = 2
		Me.CMDVAlider.Text = "Valider"
		Me.CMDVAlider.UseVisualStyleBackColor = True
		Me.Fin.BackColor = System.Drawing.SystemColors.Window
		Me.Fin.BorderStyle = CShort(1)
		Me.Fin.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Fin.FontBold = False
		Me.Fin.FontSize = CShort(10)
		Me.Fin.GEnabled = True
		Me.Fin.Location = New System.Drawing.Point(143, 109)
		Me.Fin.Mask = "##/##/####"
		Me.Fin.MaxLength = CShort(0)
		Me.Fin.Name = "Fin"
		Me.Fin.PasswordChar = Nothing
		Me.Fin.PromptInclude = True
		Me.Fin.Size = New System.Drawing.Size(121, 23)
		Me.Fin.TabIndex = 1
		Me.Fin.UpperLower = True
		Me.Debut.BackColor = System.Drawing.SystemColors.Window
		Me.Debut.BorderStyle = CShort(1)
		Me.Debut.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Debut.FontBold = False
		Me.Debut.FontSize = CShort(10)
		Me.Debut.GEnabled = True
		Me.Debut.Location = New System.Drawing.Point(143, 58)
		Me.Debut.Mask = "##/##/####"
		Me.Debut.MaxLength = CShort(0)
		Me.Debut.Name = "Debut"
		Me.Debut.PasswordChar = Nothing
		Me.Debut.PromptInclude = True
		Me.Debut.Size = New System.Drawing.Size(121, 23)
		Me.Debut.TabIndex = 0
		Me.Debut.UpperLower = True
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(26, 25)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(205, 19)
		Me.Label1.TabIndex = 6
		Me.Label1.Text = "Journal des journées assurables :"
		Me.LabelDateDebut.AutoSize = True
		Me.LabelDateDebut.BackColor = System.Drawing.SystemColors.Control
		Me.LabelDateDebut.Cursor = System.Windows.Forms.Cursors.Default
		Me.LabelDateDebut.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LabelDateDebut.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LabelDateDebut.Location = New System.Drawing.Point(26, 61)
		Me.LabelDateDebut.Name = "LabelDateDebut"
		Me.LabelDateDebut.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LabelDateDebut.Size = New System.Drawing.Size(157, 16)
		Me.LabelDateDebut.TabIndex = 5
		Me.LabelDateDebut.Text = "Date de début :               "
		Me.LabelDateFin.AutoSize = True
		Me.LabelDateFin.BackColor = System.Drawing.SystemColors.Control
		Me.LabelDateFin.Cursor = System.Windows.Forms.Cursors.Default
		Me.LabelDateFin.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LabelDateFin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LabelDateFin.Location = New System.Drawing.Point(26, 112)
		Me.LabelDateFin.Name = "LabelDateFin"
		Me.LabelDateFin.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LabelDateFin.Size = New System.Drawing.Size(106, 16)
		Me.LabelDateFin.TabIndex = 4
		Me.LabelDateFin.Text = "Date de fin :       "
		Me.AcceptButton = Me.CMDVAlider
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.CMDQuit
		Me.ClientSize = New System.Drawing.Size(343, 225)
		Me.Controls.Add(Me.CMDQuit)
		Me.Controls.Add(Me.CMDVAlider)
		Me.Controls.Add(Me.Fin)
		Me.Controls.Add(Me.Debut)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.LabelDateDebut)
		Me.Controls.Add(Me.LabelDateFin)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "FrmJournalJournees"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Journal des journées assurables"
		CType(Me.Fin, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Debut, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 

End Class
