<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiContract
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	Public WithEvents lblPG As System.Windows.Forms.Label
	Public WithEvents lblPGCustomer As System.Windows.Forms.Label
	Public WithEvents cmdAddPG As System.Windows.Forms.Button
	Public WithEvents cmdDeletePG As System.Windows.Forms.Button
	Public WithEvents lstPG As System.Windows.Forms.ListBox
	Public WithEvents Picture2 As System.Windows.Forms.PictureBox
	Public WithEvents lstPGCustomer As System.Windows.Forms.CheckedListBox
	Public WithEvents _SSTab1_TabPage0 As System.Windows.Forms.TabPage
	Public WithEvents _SSTab1_TabPage1 As System.Windows.Forms.TabPage
	Public WithEvents SSTab1 As System.Windows.Forms.TabControl
	Public WithEvents picContract As System.Windows.Forms.PictureBox
	Public WithEvents mskCode As GXMask.GMask
	Public WithEvents lblCodeValue As System.Windows.Forms.Label
	Public WithEvents lblCode As System.Windows.Forms.Label
	Public WithEvents fraId As System.Windows.Forms.GroupBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdHelp As System.Windows.Forms.Button
	Public WithEvents mskLabel As GXMask.GMask
	Public WithEvents lblCompanyCodeValue As System.Windows.Forms.Label
	Public WithEvents lblCompanyCode As System.Windows.Forms.Label
	Friend WithEvents TDBGrid1 As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	Friend WithEvents lblInvoiceMode As System.Windows.Forms.Label
	Friend WithEvents cmbInvoiceMode As System.Windows.Forms.ComboBox
	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
	Public WithEvents lblLabel As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiContract))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.SSTab1 = New System.Windows.Forms.TabControl()
		Me._SSTab1_TabPage0 = New System.Windows.Forms.TabPage()
		Me.lblPG = New System.Windows.Forms.Label()
		Me.lblPGCustomer = New System.Windows.Forms.Label()
		Me.cmdAddPG = New System.Windows.Forms.Button()
		Me.cmdDeletePG = New System.Windows.Forms.Button()
		Me.lstPG = New System.Windows.Forms.ListBox()
		Me.Picture2 = New System.Windows.Forms.PictureBox()
		Me.lstPGCustomer = New System.Windows.Forms.CheckedListBox()
		Me._SSTab1_TabPage1 = New System.Windows.Forms.TabPage()
		Me.cmbInvoiceMode = New System.Windows.Forms.ComboBox()
		Me.lblInvoiceMode = New System.Windows.Forms.Label()
		Me.TDBGrid1 = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
		Me.fraId = New System.Windows.Forms.GroupBox()
		Me.lblCompanyCodeValue = New System.Windows.Forms.Label()
		Me.picContract = New System.Windows.Forms.PictureBox()
		Me.lblCompanyCode = New System.Windows.Forms.Label()
		Me.mskCode = New GXMask.GMask()
		Me.lblCodeValue = New System.Windows.Forms.Label()
		Me.lblCode = New System.Windows.Forms.Label()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdHelp = New System.Windows.Forms.Button()
		Me.mskLabel = New GXMask.GMask()
		Me.lblLabel = New System.Windows.Forms.Label()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.Picture1 = New System.Windows.Forms.PictureBox()
		Me.SSTab1.SuspendLayout()
		Me._SSTab1_TabPage0.SuspendLayout()
		CType(Me.Picture2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me._SSTab1_TabPage1.SuspendLayout()
		CType(Me.TDBGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraId.SuspendLayout()
		CType(Me.picContract, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskCode, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.mskLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'SSTab1
		'
		Me.SSTab1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.SSTab1.Controls.Add(Me._SSTab1_TabPage0)
		Me.SSTab1.Controls.Add(Me._SSTab1_TabPage1)
		Me.SSTab1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.SSTab1.ItemSize = New System.Drawing.Size(42, 18)
		Me.SSTab1.Location = New System.Drawing.Point(9, 101)
		Me.SSTab1.Name = "SSTab1"
		Me.SSTab1.SelectedIndex = 0
		Me.SSTab1.Size = New System.Drawing.Size(722, 298)
		Me.SSTab1.TabIndex = 3
		'
		'_SSTab1_TabPage0
		'
		Me._SSTab1_TabPage0.Controls.Add(Me.TableLayoutPanel1)
		Me._SSTab1_TabPage0.Controls.Add(Me.Picture2)
		Me._SSTab1_TabPage0.Location = New System.Drawing.Point(4, 22)
		Me._SSTab1_TabPage0.Name = "_SSTab1_TabPage0"
		Me._SSTab1_TabPage0.Size = New System.Drawing.Size(714, 272)
		Me._SSTab1_TabPage0.TabIndex = 0
		Me._SSTab1_TabPage0.Text = "Tab 0"
		'
		'lblPG
		'
		Me.lblPG.AutoSize = True
		Me.lblPG.BackColor = System.Drawing.SystemColors.Control
		Me.lblPG.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lblPG.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPG.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPG.Location = New System.Drawing.Point(3, 0)
		Me.lblPG.Name = "lblPG"
		Me.lblPG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPG.Size = New System.Drawing.Size(318, 22)
		Me.lblPG.TabIndex = 0
		Me.lblPG.Text = "lblPG :"
		'
		'lblPGCustomer
		'
		Me.lblPGCustomer.AutoSize = True
		Me.lblPGCustomer.BackColor = System.Drawing.SystemColors.Control
		Me.lblPGCustomer.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPGCustomer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPGCustomer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPGCustomer.Location = New System.Drawing.Point(28, -2)
		Me.lblPGCustomer.Name = "lblPGCustomer"
		Me.lblPGCustomer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPGCustomer.Size = New System.Drawing.Size(109, 16)
		Me.lblPGCustomer.TabIndex = 4
		Me.lblPGCustomer.Text = "lblPGCustomer :"
		'
		'cmdAddPG
		'
		Me.cmdAddPG.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.cmdAddPG.BackColor = System.Drawing.SystemColors.Control
		Me.cmdAddPG.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdAddPG.Enabled = False
		Me.cmdAddPG.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAddPG.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdAddPG.Location = New System.Drawing.Point(8, 85)
		Me.cmdAddPG.Name = "cmdAddPG"
		Me.cmdAddPG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdAddPG.Size = New System.Drawing.Size(37, 31)
		Me.cmdAddPG.TabIndex = 2
		Me.cmdAddPG.Text = ">"
		Me.cmdAddPG.UseVisualStyleBackColor = True
		'
		'cmdDeletePG
		'
		Me.cmdDeletePG.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.cmdDeletePG.BackColor = System.Drawing.SystemColors.Control
		Me.cmdDeletePG.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdDeletePG.Enabled = False
		Me.cmdDeletePG.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDeletePG.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdDeletePG.Location = New System.Drawing.Point(8, 122)
		Me.cmdDeletePG.Name = "cmdDeletePG"
		Me.cmdDeletePG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdDeletePG.Size = New System.Drawing.Size(37, 31)
		Me.cmdDeletePG.TabIndex = 3
		Me.cmdDeletePG.Text = "<"
		Me.cmdDeletePG.UseVisualStyleBackColor = True
		'
		'lstPG
		'
		Me.lstPG.BackColor = System.Drawing.SystemColors.Window
		Me.lstPG.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstPG.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lstPG.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstPG.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstPG.IntegralHeight = False
		Me.lstPG.ItemHeight = 16
		Me.lstPG.Location = New System.Drawing.Point(3, 25)
		Me.lstPG.Name = "lstPG"
		Me.lstPG.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstPG.Size = New System.Drawing.Size(318, 238)
		Me.lstPG.Sorted = True
		Me.lstPG.TabIndex = 1
		'
		'Picture2
		'
		Me.Picture2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture2.Image = CType(resources.GetObject("Picture2.Image"), System.Drawing.Image)
		Me.Picture2.Location = New System.Drawing.Point(392, 21)
		Me.Picture2.Name = "Picture2"
		Me.Picture2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture2.Size = New System.Drawing.Size(16, 16)
		Me.Picture2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.Picture2.TabIndex = 10
		Me.Picture2.TabStop = False
		'
		'lstPGCustomer
		'
		Me.lstPGCustomer.BackColor = System.Drawing.SystemColors.Window
		Me.lstPGCustomer.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstPGCustomer.Dock = System.Windows.Forms.DockStyle.Fill
		Me.lstPGCustomer.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lstPGCustomer.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstPGCustomer.IntegralHeight = False
		Me.lstPGCustomer.Location = New System.Drawing.Point(387, 25)
		Me.lstPGCustomer.Name = "lstPGCustomer"
		Me.lstPGCustomer.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lstPGCustomer.Size = New System.Drawing.Size(318, 238)
		Me.lstPGCustomer.Sorted = True
		Me.lstPGCustomer.TabIndex = 5
		'
		'_SSTab1_TabPage1
		'
		Me._SSTab1_TabPage1.Controls.Add(Me.cmbInvoiceMode)
		Me._SSTab1_TabPage1.Controls.Add(Me.lblInvoiceMode)
		Me._SSTab1_TabPage1.Controls.Add(Me.TDBGrid1)
		Me._SSTab1_TabPage1.Location = New System.Drawing.Point(4, 22)
		Me._SSTab1_TabPage1.Name = "_SSTab1_TabPage1"
		Me._SSTab1_TabPage1.Size = New System.Drawing.Size(714, 272)
		Me._SSTab1_TabPage1.TabIndex = 1
		Me._SSTab1_TabPage1.Text = "Tab 1"
		'
		'cmbInvoiceMode
		'
		Me.cmbInvoiceMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbInvoiceMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbInvoiceMode.FormattingEnabled = True
		Me.cmbInvoiceMode.Location = New System.Drawing.Point(144, 22)
		Me.cmbInvoiceMode.Name = "cmbInvoiceMode"
		Me.cmbInvoiceMode.Size = New System.Drawing.Size(548, 24)
		Me.cmbInvoiceMode.TabIndex = 18
		'
		'lblInvoiceMode
		'
		Me.lblInvoiceMode.AutoSize = True
		Me.lblInvoiceMode.Location = New System.Drawing.Point(11, 25)
		Me.lblInvoiceMode.Name = "lblInvoiceMode"
		Me.lblInvoiceMode.Size = New System.Drawing.Size(92, 16)
		Me.lblInvoiceMode.TabIndex = 17
		Me.lblInvoiceMode.Text = "lblInvoiceMode"
		'
		'TDBGrid1
		'
		Me.TDBGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TDBGrid1.CaptionHeight = 17
		Me.TDBGrid1.ExtendRightColumn = True
		Me.TDBGrid1.GroupByCaption = "Drag a column header here to group by that column"
		Me.TDBGrid1.Images.Add(CType(resources.GetObject("TDBGrid1.Images"), System.Drawing.Image))
		Me.TDBGrid1.Location = New System.Drawing.Point(13, 71)
		Me.TDBGrid1.Name = "TDBGrid1"
		Me.TDBGrid1.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.TDBGrid1.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.TDBGrid1.PreviewInfo.ZoomFactor = 75.0R
		Me.TDBGrid1.PrintInfo.PageSettings = CType(resources.GetObject("TDBGrid1.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.TDBGrid1.RowHeight = 15
		Me.TDBGrid1.Size = New System.Drawing.Size(679, 186)
		Me.TDBGrid1.TabIndex = 15
		Me.TDBGrid1.Text = "C1TrueDBGrid1"
		Me.TDBGrid1.PropBag = resources.GetString("TDBGrid1.PropBag")
		'
		'fraId
		'
		Me.fraId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraId.BackColor = System.Drawing.SystemColors.Control
		Me.fraId.Controls.Add(Me.lblCompanyCodeValue)
		Me.fraId.Controls.Add(Me.picContract)
		Me.fraId.Controls.Add(Me.lblCompanyCode)
		Me.fraId.Controls.Add(Me.mskCode)
		Me.fraId.Controls.Add(Me.lblCodeValue)
		Me.fraId.Controls.Add(Me.lblCode)
		Me.fraId.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraId.Location = New System.Drawing.Point(9, 3)
		Me.fraId.Name = "fraId"
		Me.fraId.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraId.Size = New System.Drawing.Size(722, 57)
		Me.fraId.TabIndex = 0
		Me.fraId.TabStop = False
		Me.fraId.Text = "fraId"
		Me.fraId.UseCompatibleTextRendering = True
		'
		'lblCompanyCodeValue
		'
		Me.lblCompanyCodeValue.AutoSize = True
		Me.lblCompanyCodeValue.BackColor = System.Drawing.SystemColors.Control
		Me.lblCompanyCodeValue.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCompanyCodeValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCompanyCodeValue.ForeColor = System.Drawing.Color.FromArgb(0, 0, 128)
		Me.lblCompanyCodeValue.Location = New System.Drawing.Point(374, 23)
		Me.lblCompanyCodeValue.Name = "lblCompanyCodeValue"
		Me.lblCompanyCodeValue.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCompanyCodeValue.Size = New System.Drawing.Size(135, 16)
		Me.lblCompanyCodeValue.TabIndex = 8
		Me.lblCompanyCodeValue.Text = "CompanyCodeValue"
		'
		'picContract
		'
		Me.picContract.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picContract.BackColor = System.Drawing.SystemColors.Control
		Me.picContract.Cursor = System.Windows.Forms.Cursors.Default
		Me.picContract.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picContract.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picContract.Image = CType(resources.GetObject("picContract.Image"), System.Drawing.Image)
		Me.picContract.Location = New System.Drawing.Point(679, 15)
		Me.picContract.Name = "picContract"
		Me.picContract.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picContract.Size = New System.Drawing.Size(32, 32)
		Me.picContract.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picContract.TabIndex = 4
		Me.picContract.TabStop = False
		'
		'lblCompanyCode
		'
		Me.lblCompanyCode.AutoSize = True
		Me.lblCompanyCode.BackColor = System.Drawing.SystemColors.Control
		Me.lblCompanyCode.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCompanyCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCompanyCode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCompanyCode.Location = New System.Drawing.Point(269, 23)
		Me.lblCompanyCode.Name = "lblCompanyCode"
		Me.lblCompanyCode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCompanyCode.Size = New System.Drawing.Size(99, 16)
		Me.lblCompanyCode.TabIndex = 7
		Me.lblCompanyCode.Text = "CompanyCode :"
		'
		'mskCode
		'
		Me.mskCode.BackColor = System.Drawing.SystemColors.Window
		Me.mskCode.BorderStyle = CType(1, Short)
		Me.mskCode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskCode.FontBold = False
		Me.mskCode.FontSize = CType(10, Short)
		Me.mskCode.ForeColor = System.Drawing.Color.FromArgb(0, 0, 128)
		Me.mskCode.GEnabled = True
		Me.mskCode.Location = New System.Drawing.Point(148, 20)
		Me.mskCode.Mask = "AAAAA"
		Me.mskCode.MaxLength = CType(0, Short)
		Me.mskCode.Name = "mskCode"
		Me.mskCode.PasswordChar = Nothing
		Me.mskCode.PromptInclude = False
		Me.mskCode.Size = New System.Drawing.Size(69, 23)
		Me.mskCode.TabIndex = 1
		Me.mskCode.UpperLower = False
		'
		'lblCodeValue
		'
		Me.lblCodeValue.AutoSize = True
		Me.lblCodeValue.BackColor = System.Drawing.SystemColors.Control
		Me.lblCodeValue.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCodeValue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCodeValue.ForeColor = System.Drawing.Color.FromArgb(0, 0, 128)
		Me.lblCodeValue.Location = New System.Drawing.Point(173, 23)
		Me.lblCodeValue.Name = "lblCodeValue"
		Me.lblCodeValue.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCodeValue.Size = New System.Drawing.Size(90, 16)
		Me.lblCodeValue.TabIndex = 3
		Me.lblCodeValue.Text = "lblCodeValue"
		'
		'lblCode
		'
		Me.lblCode.AutoSize = True
		Me.lblCode.BackColor = System.Drawing.SystemColors.Control
		Me.lblCode.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCode.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblCode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCode.Location = New System.Drawing.Point(15, 23)
		Me.lblCode.Name = "lblCode"
		Me.lblCode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCode.Size = New System.Drawing.Size(59, 16)
		Me.lblCode.TabIndex = 0
		Me.lblCode.Text = "lblCode :"
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Enabled = False
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(475, 409)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(80, 27)
		Me.cmdOK.TabIndex = 4
		Me.cmdOK.Text = "cmdOK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(561, 409)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
		Me.cmdCancel.TabIndex = 5
		Me.cmdCancel.Text = "cmdCancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdHelp
		'
		Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
		Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdHelp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdHelp.Location = New System.Drawing.Point(647, 409)
		Me.cmdHelp.Name = "cmdHelp"
		Me.cmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdHelp.Size = New System.Drawing.Size(80, 27)
		Me.cmdHelp.TabIndex = 6
		Me.cmdHelp.Text = "cmdHelp"
		Me.cmdHelp.UseVisualStyleBackColor = True
		'
		'mskLabel
		'
		Me.mskLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.mskLabel.BackColor = System.Drawing.SystemColors.Window
		Me.mskLabel.BorderStyle = CType(1, Short)
		Me.mskLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mskLabel.FontBold = False
		Me.mskLabel.FontSize = CType(10, Short)
		Me.mskLabel.GEnabled = True
		Me.mskLabel.Location = New System.Drawing.Point(157, 71)
		Me.mskLabel.Mask = Nothing
		Me.mskLabel.MaxLength = CType(32, Short)
		Me.mskLabel.Name = "mskLabel"
		Me.mskLabel.PasswordChar = Nothing
		Me.mskLabel.PromptInclude = False
		Me.mskLabel.Size = New System.Drawing.Size(548, 23)
		Me.mskLabel.TabIndex = 2
		Me.mskLabel.UpperLower = True
		'
		'lblLabel
		'
		Me.lblLabel.AutoSize = True
		Me.lblLabel.BackColor = System.Drawing.SystemColors.Control
		Me.lblLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblLabel.Location = New System.Drawing.Point(23, 72)
		Me.lblLabel.Name = "lblLabel"
		Me.lblLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblLabel.Size = New System.Drawing.Size(60, 16)
		Me.lblLabel.TabIndex = 1
		Me.lblLabel.Text = "lblLabel :"
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TableLayoutPanel1.ColumnCount = 3
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.lstPG, 0, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.lblPG, 0, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.lstPGCustomer, 2, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 2, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 1)
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 2
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(708, 266)
		Me.TableLayoutPanel1.TabIndex = 11
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.Picture1)
		Me.Panel1.Controls.Add(Me.lblPGCustomer)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel1.Location = New System.Drawing.Point(387, 3)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(318, 16)
		Me.Panel1.TabIndex = 6
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.ColumnCount = 1
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.cmdAddPG, 0, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.cmdDeletePG, 0, 1)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(327, 25)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 2
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(54, 238)
		Me.TableLayoutPanel2.TabIndex = 7
		'
		'Picture1
		'
		Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Picture1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Picture1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
		Me.Picture1.Location = New System.Drawing.Point(6, 0)
		Me.Picture1.Name = "Picture1"
		Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Picture1.Size = New System.Drawing.Size(16, 16)
		Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.Picture1.TabIndex = 28
		Me.Picture1.TabStop = False
		'
		'mdiContract
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(740, 448)
		Me.Controls.Add(Me.SSTab1)
		Me.Controls.Add(Me.fraId)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdHelp)
		Me.Controls.Add(Me.mskLabel)
		Me.Controls.Add(Me.lblLabel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 32)
		Me.MinimumSize = New System.Drawing.Size(748, 475)
		Me.Name = "mdiContract"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "mdiContract"
		Me.SSTab1.ResumeLayout(False)
		Me._SSTab1_TabPage0.ResumeLayout(False)
		Me._SSTab1_TabPage0.PerformLayout()
		CType(Me.Picture2, System.ComponentModel.ISupportInitialize).EndInit()
		Me._SSTab1_TabPage1.ResumeLayout(False)
		Me._SSTab1_TabPage1.PerformLayout()
		CType(Me.TDBGrid1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraId.ResumeLayout(False)
		Me.fraId.PerformLayout()
		CType(Me.picContract, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskCode, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.mskLabel, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.TableLayoutPanel1.PerformLayout()
		Me.Panel1.ResumeLayout(False)
		Me.Panel1.PerformLayout()
		Me.TableLayoutPanel2.ResumeLayout(False)
		CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
