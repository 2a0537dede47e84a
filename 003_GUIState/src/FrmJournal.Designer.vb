Partial Class FrmJournal
#Region "Windows Form Designer generated code "
    'Форма переопределяет dispose для очистки списка компонентов.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents CMDQuit As System.Windows.Forms.Button
    Public WithEvents CMDVAlider As System.Windows.Forms.Button
    Public WithEvents MaskFin As GXMask.GMask
    Public WithEvents MaskDebut As GXMask.GMask
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LabelDateDebut As System.Windows.Forms.Label
    Public WithEvents LabelDateFin As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Forms
    'Elle peut être modifiée à l'aide du Concepteur Windows Forms.
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.CMDQuit = New System.Windows.Forms.Button()
        Me.CMDVAlider = New System.Windows.Forms.Button()
        Me.MaskFin = New GXMask.GMask()
        Me.MaskDebut = New GXMask.GMask()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LabelDateDebut = New System.Windows.Forms.Label()
        Me.LabelDateFin = New System.Windows.Forms.Label()
        CType(Me.MaskFin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MaskDebut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMDQuit
        '
        Me.CMDQuit.BackColor = System.Drawing.SystemColors.Control
        Me.CMDQuit.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMDQuit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMDQuit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMDQuit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMDQuit.Location = New System.Drawing.Point(144, 198)
        Me.CMDQuit.Name = "CMDQuit"
        Me.CMDQuit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMDQuit.Size = New System.Drawing.Size(81, 27)
        Me.CMDQuit.TabIndex = 3
        Me.CMDQuit.Text = "Quitter"
        Me.CMDQuit.UseVisualStyleBackColor = True
        '
        'CMDVAlider
        '
        Me.CMDVAlider.BackColor = System.Drawing.SystemColors.Control
        Me.CMDVAlider.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMDVAlider.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMDVAlider.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CMDVAlider.Location = New System.Drawing.Point(231, 198)
        Me.CMDVAlider.Name = "CMDVAlider"
        Me.CMDVAlider.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMDVAlider.Size = New System.Drawing.Size(81, 27)
        Me.CMDVAlider.TabIndex = 2
        Me.CMDVAlider.Text = "Valider"
        Me.CMDVAlider.UseVisualStyleBackColor = True
        '
        'MaskFin
        '
        Me.MaskFin.BackColor = System.Drawing.SystemColors.Window
        Me.MaskFin.BorderStyle = CType(1, Short)
        Me.MaskFin.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaskFin.FontBold = False
        Me.MaskFin.FontSize = CType(10, Short)
        Me.MaskFin.GEnabled = True
        Me.MaskFin.Location = New System.Drawing.Point(162, 128)
        Me.MaskFin.Mask = "##/##/####"
        Me.MaskFin.MaxLength = CType(0, Short)
        Me.MaskFin.Name = "MaskFin"
        Me.MaskFin.PasswordChar = Nothing
        Me.MaskFin.PromptInclude = True
        Me.MaskFin.Size = New System.Drawing.Size(121, 23)
        Me.MaskFin.TabIndex = 1
        Me.MaskFin.UpperLower = True
        '
        'MaskDebut
        '
        Me.MaskDebut.BackColor = System.Drawing.SystemColors.Window
        Me.MaskDebut.BorderStyle = CType(1, Short)
        Me.MaskDebut.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaskDebut.FontBold = False
        Me.MaskDebut.FontSize = CType(10, Short)
        Me.MaskDebut.GEnabled = True
        Me.MaskDebut.Location = New System.Drawing.Point(162, 80)
        Me.MaskDebut.Mask = "##/##/####"
        Me.MaskDebut.MaxLength = CType(0, Short)
        Me.MaskDebut.Name = "MaskDebut"
        Me.MaskDebut.PasswordChar = Nothing
        Me.MaskDebut.PromptInclude = True
        Me.MaskDebut.Size = New System.Drawing.Size(121, 23)
        Me.MaskDebut.TabIndex = 0
        Me.MaskDebut.UpperLower = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(50, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(233, 33)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Journal du chiffre d'affaire:"
        '
        'LabelDateDebut
        '
        Me.LabelDateDebut.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDateDebut.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDateDebut.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDateDebut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDateDebut.Location = New System.Drawing.Point(50, 80)
        Me.LabelDateDebut.Name = "LabelDateDebut"
        Me.LabelDateDebut.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDateDebut.Size = New System.Drawing.Size(121, 33)
        Me.LabelDateDebut.TabIndex = 5
        Me.LabelDateDebut.Text = "Date de début :               "
        '
        'LabelDateFin
        '
        Me.LabelDateFin.BackColor = System.Drawing.SystemColors.Control
        Me.LabelDateFin.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelDateFin.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDateFin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDateFin.Location = New System.Drawing.Point(50, 128)
        Me.LabelDateFin.Name = "LabelDateFin"
        Me.LabelDateFin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelDateFin.Size = New System.Drawing.Size(81, 41)
        Me.LabelDateFin.TabIndex = 4
        Me.LabelDateFin.Text = "Date de fin :       "
        '
        'FrmJournal
        '
        Me.AcceptButton = Me.CMDVAlider
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CMDQuit
        Me.ClientSize = New System.Drawing.Size(324, 237)
        Me.Controls.Add(Me.CMDQuit)
        Me.Controls.Add(Me.CMDVAlider)
        Me.Controls.Add(Me.MaskFin)
        Me.Controls.Add(Me.MaskDebut)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelDateDebut)
        Me.Controls.Add(Me.LabelDateFin)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "FrmJournal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Journal du chiffre d'affaire"
        CType(Me.MaskFin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MaskDebut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
