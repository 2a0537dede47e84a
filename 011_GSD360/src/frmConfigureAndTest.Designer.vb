<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureAndTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    Public WithEvents chkRecycleFront As System.Windows.Forms.CheckBox
    Public WithEvents chkRecycleBack As System.Windows.Forms.CheckBox
    Public WithEvents chkRecycleUp As System.Windows.Forms.CheckBox
    Public WithEvents chkRecycleStack1 As System.Windows.Forms.CheckBox
    Public WithEvents chkRecycleStack2 As System.Windows.Forms.CheckBox
    Public WithEvents chkRecycleStack3 As System.Windows.Forms.CheckBox
    Public WithEvents frmAutoRecycle As System.Windows.Forms.GroupBox
    Public WithEvents cmdSaveAs As System.Windows.Forms.Button
    Public WithEvents cmdLoadFrom As System.Windows.Forms.Button
    Public WithEvents chkPreInsert As System.Windows.Forms.CheckBox
    Public WithEvents cmdDefault As System.Windows.Forms.Button
    Public WithEvents chkDeleteExpiredLevels As System.Windows.Forms.CheckBox
    Public WithEvents _SSTab1_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents cmdClear As System.Windows.Forms.Button
    Public WithEvents cmdHeadState As System.Windows.Forms.Button
    Public WithEvents cmdClean As System.Windows.Forms.Button
    Public WithEvents cmdSendEscapeCommand As System.Windows.Forms.Button
    Public WithEvents cmdRead As System.Windows.Forms.Button
    Public WithEvents cmdPrintTest As System.Windows.Forms.Button
    Public WithEvents cmdEject As System.Windows.Forms.Button
    Public WithEvents cmbSource As System.Windows.Forms.ComboBox
    Public WithEvents cmdErase As System.Windows.Forms.Button
    Public WithEvents lblSource As System.Windows.Forms.Label
    Public WithEvents fraTest As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents cmdLoadFirmware As System.Windows.Forms.Button
    Public WithEvents cmdVersions As System.Windows.Forms.Button
    Public WithEvents frmVersions As System.Windows.Forms.GroupBox
    Public WithEvents cmdRepair As System.Windows.Forms.Button
    Public WithEvents lblResult As System.Windows.Forms.Label
    Public WithEvents frmRepairResult As System.Windows.Forms.GroupBox
    Public WithEvents _SSTab1_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents SSTab1 As System.Windows.Forms.TabControl
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtDisplay As System.Windows.Forms.TextBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents chkMetamorphosis As System.Windows.Forms.CheckBox
    Friend WithEvents txtVersions As System.Windows.Forms.TextBox
    Friend WithEvents fraPrint As System.Windows.Forms.GroupBox
    Public WithEvents cmbPrintTest As System.Windows.Forms.ComboBox
    Friend WithEvents fraErase As System.Windows.Forms.GroupBox
    Friend WithEvents updFastEraseStrobe As System.Windows.Forms.NumericUpDown
    Friend WithEvents updPrintStrobe As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFastEraseStrobe As System.Windows.Forms.Label
    Friend WithEvents lblPrintStrobe As System.Windows.Forms.Label
    Friend WithEvents updEraseLength As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblEraseLength As System.Windows.Forms.Label
    Friend WithEvents updEraseStrobe As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblEraseStrobe As System.Windows.Forms.Label
    Friend WithEvents updCleanHead As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdReadAll As System.Windows.Forms.Button
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureAndTest))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SSTab1 = New System.Windows.Forms.TabControl()
        Me._SSTab1_TabPage0 = New System.Windows.Forms.TabPage()
        Me.frmAutoRecycle = New System.Windows.Forms.GroupBox()
        Me.chkRecycleFront = New System.Windows.Forms.CheckBox()
        Me.chkRecycleBack = New System.Windows.Forms.CheckBox()
        Me.chkRecycleUp = New System.Windows.Forms.CheckBox()
        Me.chkRecycleStack1 = New System.Windows.Forms.CheckBox()
        Me.chkRecycleStack2 = New System.Windows.Forms.CheckBox()
        Me.chkRecycleStack3 = New System.Windows.Forms.CheckBox()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdLoadFrom = New System.Windows.Forms.Button()
        Me.chkPreInsert = New System.Windows.Forms.CheckBox()
        Me.cmdDefault = New System.Windows.Forms.Button()
        Me.chkDeleteExpiredLevels = New System.Windows.Forms.CheckBox()
        Me._SSTab1_TabPage1 = New System.Windows.Forms.TabPage()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdSendEscapeCommand = New System.Windows.Forms.Button()
        Me.fraTest = New System.Windows.Forms.GroupBox()
        Me.updCleanHead = New System.Windows.Forms.NumericUpDown()
        Me.fraErase = New System.Windows.Forms.GroupBox()
        Me.updEraseLength = New System.Windows.Forms.NumericUpDown()
        Me.lblEraseLength = New System.Windows.Forms.Label()
        Me.updEraseStrobe = New System.Windows.Forms.NumericUpDown()
        Me.lblEraseStrobe = New System.Windows.Forms.Label()
        Me.cmdErase = New System.Windows.Forms.Button()
        Me.cmdClean = New System.Windows.Forms.Button()
        Me.cmdHeadState = New System.Windows.Forms.Button()
        Me.fraPrint = New System.Windows.Forms.GroupBox()
        Me.updFastEraseStrobe = New System.Windows.Forms.NumericUpDown()
        Me.updPrintStrobe = New System.Windows.Forms.NumericUpDown()
        Me.lblFastEraseStrobe = New System.Windows.Forms.Label()
        Me.lblPrintStrobe = New System.Windows.Forms.Label()
        Me.cmbPrintTest = New System.Windows.Forms.ComboBox()
        Me.cmdPrintTest = New System.Windows.Forms.Button()
        Me.chkMetamorphosis = New System.Windows.Forms.CheckBox()
        Me.cmdReadAll = New System.Windows.Forms.Button()
        Me.cmdRead = New System.Windows.Forms.Button()
        Me.cmdEject = New System.Windows.Forms.Button()
        Me.cmbSource = New System.Windows.Forms.ComboBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.txtDisplay = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me._SSTab1_TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdLoadFirmware = New System.Windows.Forms.Button()
        Me.frmVersions = New System.Windows.Forms.GroupBox()
        Me.txtVersions = New System.Windows.Forms.TextBox()
        Me.cmdVersions = New System.Windows.Forms.Button()
        Me.cmdRepair = New System.Windows.Forms.Button()
        Me.frmRepairResult = New System.Windows.Forms.GroupBox()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.SSTab1.SuspendLayout()
        Me._SSTab1_TabPage0.SuspendLayout()
        Me.frmAutoRecycle.SuspendLayout()
        Me._SSTab1_TabPage1.SuspendLayout()
        Me.fraTest.SuspendLayout()
        CType(Me.updCleanHead, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraErase.SuspendLayout()
        CType(Me.updEraseLength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updEraseStrobe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPrint.SuspendLayout()
        CType(Me.updFastEraseStrobe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updPrintStrobe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._SSTab1_TabPage2.SuspendLayout()
        Me.frmVersions.SuspendLayout()
        Me.frmRepairResult.SuspendLayout()
        Me.SuspendLayout()
        '
        'SSTab1
        '
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage0)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage1)
        Me.SSTab1.Controls.Add(Me._SSTab1_TabPage2)
        Me.SSTab1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SSTab1.ItemSize = New System.Drawing.Size(42, 18)
        Me.SSTab1.Location = New System.Drawing.Point(10, 8)
        Me.SSTab1.Name = "SSTab1"
        Me.SSTab1.SelectedIndex = 0
        Me.SSTab1.Size = New System.Drawing.Size(627, 477)
        Me.SSTab1.TabIndex = 2
        '
        '_SSTab1_TabPage0
        '
        Me._SSTab1_TabPage0.Controls.Add(Me.frmAutoRecycle)
        Me._SSTab1_TabPage0.Controls.Add(Me.cmdSaveAs)
        Me._SSTab1_TabPage0.Controls.Add(Me.cmdLoadFrom)
        Me._SSTab1_TabPage0.Controls.Add(Me.chkPreInsert)
        Me._SSTab1_TabPage0.Controls.Add(Me.cmdDefault)
        Me._SSTab1_TabPage0.Controls.Add(Me.chkDeleteExpiredLevels)
        Me._SSTab1_TabPage0.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage0.Name = "_SSTab1_TabPage0"
        Me._SSTab1_TabPage0.Size = New System.Drawing.Size(619, 451)
        Me._SSTab1_TabPage0.TabIndex = 0
        Me._SSTab1_TabPage0.Text = "Parameters"
        '
        'frmAutoRecycle
        '
        Me.frmAutoRecycle.BackColor = System.Drawing.SystemColors.Control
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleFront)
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleBack)
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleUp)
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleStack1)
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleStack2)
        Me.frmAutoRecycle.Controls.Add(Me.chkRecycleStack3)
        Me.frmAutoRecycle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmAutoRecycle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmAutoRecycle.Location = New System.Drawing.Point(11, 7)
        Me.frmAutoRecycle.Name = "frmAutoRecycle"
        Me.frmAutoRecycle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmAutoRecycle.Size = New System.Drawing.Size(145, 169)
        Me.frmAutoRecycle.TabIndex = 16
        Me.frmAutoRecycle.TabStop = False
        Me.frmAutoRecycle.Text = "frmAutoRecycle"
        '
        'chkRecycleFront
        '
        Me.chkRecycleFront.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleFront.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleFront.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleFront.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleFront.Location = New System.Drawing.Point(8, 40)
        Me.chkRecycleFront.Name = "chkRecycleFront"
        Me.chkRecycleFront.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleFront.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleFront.TabIndex = 18
        Me.chkRecycleFront.Text = "chkRecycleFront"
        Me.chkRecycleFront.UseVisualStyleBackColor = False
        '
        'chkRecycleBack
        '
        Me.chkRecycleBack.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleBack.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleBack.Location = New System.Drawing.Point(8, 64)
        Me.chkRecycleBack.Name = "chkRecycleBack"
        Me.chkRecycleBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleBack.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleBack.TabIndex = 19
        Me.chkRecycleBack.Text = "chkRecycleBack"
        Me.chkRecycleBack.UseVisualStyleBackColor = False
        '
        'chkRecycleUp
        '
        Me.chkRecycleUp.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleUp.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleUp.Location = New System.Drawing.Point(8, 16)
        Me.chkRecycleUp.Name = "chkRecycleUp"
        Me.chkRecycleUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleUp.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleUp.TabIndex = 17
        Me.chkRecycleUp.Text = "chkRecycleUp"
        Me.chkRecycleUp.UseVisualStyleBackColor = False
        '
        'chkRecycleStack1
        '
        Me.chkRecycleStack1.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleStack1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleStack1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleStack1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleStack1.Location = New System.Drawing.Point(8, 96)
        Me.chkRecycleStack1.Name = "chkRecycleStack1"
        Me.chkRecycleStack1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleStack1.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleStack1.TabIndex = 20
        Me.chkRecycleStack1.Text = "chkRecycleStack1"
        Me.chkRecycleStack1.UseVisualStyleBackColor = False
        '
        'chkRecycleStack2
        '
        Me.chkRecycleStack2.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleStack2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleStack2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleStack2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleStack2.Location = New System.Drawing.Point(8, 120)
        Me.chkRecycleStack2.Name = "chkRecycleStack2"
        Me.chkRecycleStack2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleStack2.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleStack2.TabIndex = 21
        Me.chkRecycleStack2.Text = "chkRecycleStack2"
        Me.chkRecycleStack2.UseVisualStyleBackColor = False
        '
        'chkRecycleStack3
        '
        Me.chkRecycleStack3.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecycleStack3.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRecycleStack3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRecycleStack3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRecycleStack3.Location = New System.Drawing.Point(8, 144)
        Me.chkRecycleStack3.Name = "chkRecycleStack3"
        Me.chkRecycleStack3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRecycleStack3.Size = New System.Drawing.Size(129, 17)
        Me.chkRecycleStack3.TabIndex = 22
        Me.chkRecycleStack3.Text = "chkRecycleStack3"
        Me.chkRecycleStack3.UseVisualStyleBackColor = False
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveAs.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSaveAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveAs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSaveAs.Location = New System.Drawing.Point(425, 7)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSaveAs.Size = New System.Drawing.Size(177, 33)
        Me.cmdSaveAs.TabIndex = 47
        Me.cmdSaveAs.Text = "cmdSaveAs"
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'cmdLoadFrom
        '
        Me.cmdLoadFrom.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLoadFrom.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLoadFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoadFrom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLoadFrom.Location = New System.Drawing.Point(425, 46)
        Me.cmdLoadFrom.Name = "cmdLoadFrom"
        Me.cmdLoadFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLoadFrom.Size = New System.Drawing.Size(177, 33)
        Me.cmdLoadFrom.TabIndex = 46
        Me.cmdLoadFrom.Text = "cmdLoadFrom"
        Me.cmdLoadFrom.UseVisualStyleBackColor = True
        '
        'chkPreInsert
        '
        Me.chkPreInsert.BackColor = System.Drawing.SystemColors.Control
        Me.chkPreInsert.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkPreInsert.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPreInsert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPreInsert.Location = New System.Drawing.Point(19, 182)
        Me.chkPreInsert.Name = "chkPreInsert"
        Me.chkPreInsert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkPreInsert.Size = New System.Drawing.Size(177, 25)
        Me.chkPreInsert.TabIndex = 32
        Me.chkPreInsert.Text = "chkPreInsert"
        Me.chkPreInsert.UseVisualStyleBackColor = False
        '
        'cmdDefault
        '
        Me.cmdDefault.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDefault.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDefault.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDefault.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDefault.Location = New System.Drawing.Point(425, 85)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDefault.Size = New System.Drawing.Size(177, 33)
        Me.cmdDefault.TabIndex = 48
        Me.cmdDefault.Text = "cmdDefault"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'chkDeleteExpiredLevels
        '
        Me.chkDeleteExpiredLevels.BackColor = System.Drawing.SystemColors.Control
        Me.chkDeleteExpiredLevels.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkDeleteExpiredLevels.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDeleteExpiredLevels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDeleteExpiredLevels.Location = New System.Drawing.Point(19, 213)
        Me.chkDeleteExpiredLevels.Name = "chkDeleteExpiredLevels"
        Me.chkDeleteExpiredLevels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkDeleteExpiredLevels.Size = New System.Drawing.Size(177, 25)
        Me.chkDeleteExpiredLevels.TabIndex = 78
        Me.chkDeleteExpiredLevels.Text = "chkDeleteExpiredLevels"
        Me.chkDeleteExpiredLevels.UseVisualStyleBackColor = False
        '
        '_SSTab1_TabPage1
        '
        Me._SSTab1_TabPage1.Controls.Add(Me.cmdClear)
        Me._SSTab1_TabPage1.Controls.Add(Me.cmdSendEscapeCommand)
        Me._SSTab1_TabPage1.Controls.Add(Me.fraTest)
        Me._SSTab1_TabPage1.Controls.Add(Me.txtDisplay)
        Me._SSTab1_TabPage1.Controls.Add(Me.cmdSave)
        Me._SSTab1_TabPage1.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage1.Name = "_SSTab1_TabPage1"
        Me._SSTab1_TabPage1.Size = New System.Drawing.Size(619, 451)
        Me._SSTab1_TabPage1.TabIndex = 1
        Me._SSTab1_TabPage1.Text = "Tests-Clean"
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClear.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClear.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClear.Location = New System.Drawing.Point(506, 415)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClear.Size = New System.Drawing.Size(96, 33)
        Me.cmdClear.TabIndex = 63
        Me.cmdClear.Text = "cmdClear"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cmdSendEscapeCommand
        '
        Me.cmdSendEscapeCommand.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSendEscapeCommand.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSendEscapeCommand.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSendEscapeCommand.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSendEscapeCommand.Location = New System.Drawing.Point(283, 415)
        Me.cmdSendEscapeCommand.Name = "cmdSendEscapeCommand"
        Me.cmdSendEscapeCommand.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSendEscapeCommand.Size = New System.Drawing.Size(96, 33)
        Me.cmdSendEscapeCommand.TabIndex = 61
        Me.cmdSendEscapeCommand.Text = "cmdSendEscapeCommand"
        Me.cmdSendEscapeCommand.UseVisualStyleBackColor = True
        '
        'fraTest
        '
        Me.fraTest.BackColor = System.Drawing.SystemColors.Control
        Me.fraTest.Controls.Add(Me.updCleanHead)
        Me.fraTest.Controls.Add(Me.fraErase)
        Me.fraTest.Controls.Add(Me.cmdClean)
        Me.fraTest.Controls.Add(Me.cmdHeadState)
        Me.fraTest.Controls.Add(Me.fraPrint)
        Me.fraTest.Controls.Add(Me.cmdReadAll)
        Me.fraTest.Controls.Add(Me.cmdRead)
        Me.fraTest.Controls.Add(Me.cmdEject)
        Me.fraTest.Controls.Add(Me.cmbSource)
        Me.fraTest.Controls.Add(Me.lblSource)
        Me.fraTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraTest.Location = New System.Drawing.Point(9, 12)
        Me.fraTest.Name = "fraTest"
        Me.fraTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraTest.Size = New System.Drawing.Size(593, 224)
        Me.fraTest.TabIndex = 49
        Me.fraTest.TabStop = False
        Me.fraTest.Text = "fraTest"
        '
        'updCleanHead
        '
        Me.updCleanHead.Location = New System.Drawing.Point(479, 54)
        Me.updCleanHead.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.updCleanHead.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.updCleanHead.Name = "updCleanHead"
        Me.updCleanHead.Size = New System.Drawing.Size(37, 21)
        Me.updCleanHead.TabIndex = 81
        Me.updCleanHead.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'fraErase
        '
        Me.fraErase.Controls.Add(Me.updEraseLength)
        Me.fraErase.Controls.Add(Me.lblEraseLength)
        Me.fraErase.Controls.Add(Me.updEraseStrobe)
        Me.fraErase.Controls.Add(Me.lblEraseStrobe)
        Me.fraErase.Controls.Add(Me.cmdErase)
        Me.fraErase.Location = New System.Drawing.Point(332, 82)
        Me.fraErase.Name = "fraErase"
        Me.fraErase.Size = New System.Drawing.Size(250, 133)
        Me.fraErase.TabIndex = 72
        Me.fraErase.TabStop = False
        Me.fraErase.Text = "fraErase"
        '
        'updEraseLength
        '
        Me.updEraseLength.Location = New System.Drawing.Point(138, 76)
        Me.updEraseLength.Maximum = New Decimal(New Integer() {86, 0, 0, 0})
        Me.updEraseLength.Name = "updEraseLength"
        Me.updEraseLength.Size = New System.Drawing.Size(58, 21)
        Me.updEraseLength.TabIndex = 74
        '
        'lblEraseLength
        '
        Me.lblEraseLength.AutoSize = True
        Me.lblEraseLength.Location = New System.Drawing.Point(6, 78)
        Me.lblEraseLength.Name = "lblEraseLength"
        Me.lblEraseLength.Size = New System.Drawing.Size(101, 13)
        Me.lblEraseLength.TabIndex = 73
        Me.lblEraseLength.Text = "Erase Length (mm):"
        '
        'updEraseStrobe
        '
        Me.updEraseStrobe.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.updEraseStrobe.Location = New System.Drawing.Point(138, 47)
        Me.updEraseStrobe.Name = "updEraseStrobe"
        Me.updEraseStrobe.Size = New System.Drawing.Size(58, 21)
        Me.updEraseStrobe.TabIndex = 72
        '
        'lblEraseStrobe
        '
        Me.lblEraseStrobe.AutoSize = True
        Me.lblEraseStrobe.Location = New System.Drawing.Point(6, 49)
        Me.lblEraseStrobe.Name = "lblEraseStrobe"
        Me.lblEraseStrobe.Size = New System.Drawing.Size(73, 13)
        Me.lblEraseStrobe.TabIndex = 71
        Me.lblEraseStrobe.Text = "Erase Strobe:"
        '
        'cmdErase
        '
        Me.cmdErase.BackColor = System.Drawing.SystemColors.Control
        Me.cmdErase.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdErase.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdErase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdErase.Location = New System.Drawing.Point(9, 20)
        Me.cmdErase.Name = "cmdErase"
        Me.cmdErase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdErase.Size = New System.Drawing.Size(97, 25)
        Me.cmdErase.TabIndex = 52
        Me.cmdErase.Text = "cmdErase"
        Me.cmdErase.UseVisualStyleBackColor = True
        '
        'cmdClean
        '
        Me.cmdClean.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClean.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClean.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClean.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClean.Location = New System.Drawing.Point(376, 51)
        Me.cmdClean.Name = "cmdClean"
        Me.cmdClean.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClean.Size = New System.Drawing.Size(97, 23)
        Me.cmdClean.TabIndex = 79
        Me.cmdClean.Text = "cmdClean"
        Me.cmdClean.UseVisualStyleBackColor = True
        '
        'cmdHeadState
        '
        Me.cmdHeadState.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHeadState.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHeadState.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHeadState.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHeadState.Location = New System.Drawing.Point(376, 18)
        Me.cmdHeadState.Name = "cmdHeadState"
        Me.cmdHeadState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHeadState.Size = New System.Drawing.Size(201, 23)
        Me.cmdHeadState.TabIndex = 80
        Me.cmdHeadState.Text = "cmdHeadState"
        Me.cmdHeadState.UseVisualStyleBackColor = True
        '
        'fraPrint
        '
        Me.fraPrint.Controls.Add(Me.updFastEraseStrobe)
        Me.fraPrint.Controls.Add(Me.updPrintStrobe)
        Me.fraPrint.Controls.Add(Me.lblFastEraseStrobe)
        Me.fraPrint.Controls.Add(Me.lblPrintStrobe)
        Me.fraPrint.Controls.Add(Me.cmbPrintTest)
        Me.fraPrint.Controls.Add(Me.cmdPrintTest)
        Me.fraPrint.Controls.Add(Me.chkMetamorphosis)
        Me.fraPrint.Location = New System.Drawing.Point(6, 82)
        Me.fraPrint.Name = "fraPrint"
        Me.fraPrint.Size = New System.Drawing.Size(316, 133)
        Me.fraPrint.TabIndex = 71
        Me.fraPrint.TabStop = False
        Me.fraPrint.Text = "fraPrint"
        '
        'updFastEraseStrobe
        '
        Me.updFastEraseStrobe.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.updFastEraseStrobe.Location = New System.Drawing.Point(159, 101)
        Me.updFastEraseStrobe.Name = "updFastEraseStrobe"
        Me.updFastEraseStrobe.Size = New System.Drawing.Size(58, 21)
        Me.updFastEraseStrobe.TabIndex = 70
        '
        'updPrintStrobe
        '
        Me.updPrintStrobe.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.updPrintStrobe.Location = New System.Drawing.Point(159, 74)
        Me.updPrintStrobe.Name = "updPrintStrobe"
        Me.updPrintStrobe.Size = New System.Drawing.Size(58, 21)
        Me.updPrintStrobe.TabIndex = 68
        '
        'lblFastEraseStrobe
        '
        Me.lblFastEraseStrobe.AutoSize = True
        Me.lblFastEraseStrobe.Location = New System.Drawing.Point(3, 103)
        Me.lblFastEraseStrobe.Name = "lblFastEraseStrobe"
        Me.lblFastEraseStrobe.Size = New System.Drawing.Size(97, 13)
        Me.lblFastEraseStrobe.TabIndex = 69
        Me.lblFastEraseStrobe.Text = "Fast Erase Strobe:"
        '
        'lblPrintStrobe
        '
        Me.lblPrintStrobe.AutoSize = True
        Me.lblPrintStrobe.Location = New System.Drawing.Point(3, 76)
        Me.lblPrintStrobe.Name = "lblPrintStrobe"
        Me.lblPrintStrobe.Size = New System.Drawing.Size(68, 13)
        Me.lblPrintStrobe.TabIndex = 67
        Me.lblPrintStrobe.Text = "Print Strobe:"
        '
        'cmbPrintTest
        '
        Me.cmbPrintTest.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPrintTest.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbPrintTest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrintTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPrintTest.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbPrintTest.Location = New System.Drawing.Point(109, 23)
        Me.cmbPrintTest.Name = "cmbPrintTest"
        Me.cmbPrintTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbPrintTest.Size = New System.Drawing.Size(201, 21)
        Me.cmbPrintTest.TabIndex = 61
        '
        'cmdPrintTest
        '
        Me.cmdPrintTest.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintTest.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPrintTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrintTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPrintTest.Location = New System.Drawing.Point(6, 20)
        Me.cmdPrintTest.Name = "cmdPrintTest"
        Me.cmdPrintTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintTest.Size = New System.Drawing.Size(97, 25)
        Me.cmdPrintTest.TabIndex = 58
        Me.cmdPrintTest.Text = "cmdPrintTest"
        Me.cmdPrintTest.UseVisualStyleBackColor = True
        '
        'chkMetamorphosis
        '
        Me.chkMetamorphosis.AutoSize = True
        Me.chkMetamorphosis.Location = New System.Drawing.Point(6, 51)
        Me.chkMetamorphosis.Name = "chkMetamorphosis"
        Me.chkMetamorphosis.Size = New System.Drawing.Size(177, 17)
        Me.chkMetamorphosis.TabIndex = 60
        Me.chkMetamorphosis.Text = "Simultaneous Printing + Erasing"
        Me.chkMetamorphosis.UseVisualStyleBackColor = True
        '
        'cmdReadAll
        '
        Me.cmdReadAll.Location = New System.Drawing.Point(117, 51)
        Me.cmdReadAll.Name = "cmdReadAll"
        Me.cmdReadAll.Size = New System.Drawing.Size(96, 25)
        Me.cmdReadAll.TabIndex = 59
        Me.cmdReadAll.Text = "cmdReadAll"
        Me.cmdReadAll.UseVisualStyleBackColor = True
        '
        'cmdRead
        '
        Me.cmdRead.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRead.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRead.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRead.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRead.Location = New System.Drawing.Point(14, 51)
        Me.cmdRead.Name = "cmdRead"
        Me.cmdRead.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRead.Size = New System.Drawing.Size(97, 25)
        Me.cmdRead.TabIndex = 54
        Me.cmdRead.Text = "cmdRead"
        Me.cmdRead.UseVisualStyleBackColor = True
        '
        'cmdEject
        '
        Me.cmdEject.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEject.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEject.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEject.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEject.Location = New System.Drawing.Point(219, 51)
        Me.cmdEject.Name = "cmdEject"
        Me.cmdEject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEject.Size = New System.Drawing.Size(97, 25)
        Me.cmdEject.TabIndex = 55
        Me.cmdEject.Text = "cmdEject"
        Me.cmdEject.UseVisualStyleBackColor = True
        '
        'cmbSource
        '
        Me.cmbSource.BackColor = System.Drawing.SystemColors.Window
        Me.cmbSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSource.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbSource.Location = New System.Drawing.Point(73, 14)
        Me.cmbSource.Name = "cmbSource"
        Me.cmbSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSource.Size = New System.Drawing.Size(201, 21)
        Me.cmbSource.TabIndex = 51
        '
        'lblSource
        '
        Me.lblSource.BackColor = System.Drawing.SystemColors.Control
        Me.lblSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSource.Location = New System.Drawing.Point(8, 18)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSource.Size = New System.Drawing.Size(201, 17)
        Me.lblSource.TabIndex = 50
        Me.lblSource.Text = "lblSource"
        '
        'txtDisplay
        '
        Me.txtDisplay.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtDisplay.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplay.Location = New System.Drawing.Point(13, 242)
        Me.txtDisplay.Multiline = True
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.ReadOnly = True
        Me.txtDisplay.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDisplay.Size = New System.Drawing.Size(592, 167)
        Me.txtDisplay.TabIndex = 82
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(385, 415)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(96, 33)
        Me.cmdSave.TabIndex = 83
        Me.cmdSave.Text = "cmdSave"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        '_SSTab1_TabPage2
        '
        Me._SSTab1_TabPage2.Controls.Add(Me.cmdLoadFirmware)
        Me._SSTab1_TabPage2.Controls.Add(Me.frmVersions)
        Me._SSTab1_TabPage2.Controls.Add(Me.cmdRepair)
        Me._SSTab1_TabPage2.Controls.Add(Me.frmRepairResult)
        Me._SSTab1_TabPage2.Location = New System.Drawing.Point(4, 22)
        Me._SSTab1_TabPage2.Name = "_SSTab1_TabPage2"
        Me._SSTab1_TabPage2.Size = New System.Drawing.Size(619, 451)
        Me._SSTab1_TabPage2.TabIndex = 2
        Me._SSTab1_TabPage2.Text = "Versions"
        '
        'cmdLoadFirmware
        '
        Me.cmdLoadFirmware.BackColor = System.Drawing.SystemColors.Control
        Me.cmdLoadFirmware.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdLoadFirmware.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoadFirmware.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdLoadFirmware.Location = New System.Drawing.Point(444, 23)
        Me.cmdLoadFirmware.Name = "cmdLoadFirmware"
        Me.cmdLoadFirmware.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdLoadFirmware.Size = New System.Drawing.Size(161, 36)
        Me.cmdLoadFirmware.TabIndex = 68
        Me.cmdLoadFirmware.Text = "cmdLoadFirmware"
        Me.cmdLoadFirmware.UseVisualStyleBackColor = True
        '
        'frmVersions
        '
        Me.frmVersions.BackColor = System.Drawing.SystemColors.Control
        Me.frmVersions.Controls.Add(Me.txtVersions)
        Me.frmVersions.Controls.Add(Me.cmdVersions)
        Me.frmVersions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmVersions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmVersions.Location = New System.Drawing.Point(8, 16)
        Me.frmVersions.Name = "frmVersions"
        Me.frmVersions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmVersions.Size = New System.Drawing.Size(430, 335)
        Me.frmVersions.TabIndex = 65
        Me.frmVersions.TabStop = False
        '
        'txtVersions
        '
        Me.txtVersions.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtVersions.Location = New System.Drawing.Point(11, 26)
        Me.txtVersions.Multiline = True
        Me.txtVersions.Name = "txtVersions"
        Me.txtVersions.ReadOnly = True
        Me.txtVersions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtVersions.Size = New System.Drawing.Size(402, 303)
        Me.txtVersions.TabIndex = 83
        '
        'cmdVersions
        '
        Me.cmdVersions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdVersions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdVersions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdVersions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdVersions.Location = New System.Drawing.Point(8, 0)
        Me.cmdVersions.Name = "cmdVersions"
        Me.cmdVersions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdVersions.Size = New System.Drawing.Size(115, 20)
        Me.cmdVersions.TabIndex = 66
        Me.cmdVersions.Text = "cmdVersions"
        Me.cmdVersions.UseVisualStyleBackColor = True
        '
        'cmdRepair
        '
        Me.cmdRepair.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRepair.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRepair.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRepair.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRepair.Location = New System.Drawing.Point(8, 357)
        Me.cmdRepair.Name = "cmdRepair"
        Me.cmdRepair.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRepair.Size = New System.Drawing.Size(161, 33)
        Me.cmdRepair.TabIndex = 70
        Me.cmdRepair.Text = "cmdRepair"
        Me.cmdRepair.UseVisualStyleBackColor = True
        '
        'frmRepairResult
        '
        Me.frmRepairResult.BackColor = System.Drawing.SystemColors.Control
        Me.frmRepairResult.Controls.Add(Me.lblResult)
        Me.frmRepairResult.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmRepairResult.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmRepairResult.Location = New System.Drawing.Point(8, 396)
        Me.frmRepairResult.Name = "frmRepairResult"
        Me.frmRepairResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmRepairResult.Size = New System.Drawing.Size(598, 41)
        Me.frmRepairResult.TabIndex = 71
        Me.frmRepairResult.TabStop = False
        Me.frmRepairResult.Text = "frmRepairResult"
        '
        'lblResult
        '
        Me.lblResult.BackColor = System.Drawing.SystemColors.Control
        Me.lblResult.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblResult.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResult.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblResult.Location = New System.Drawing.Point(8, 16)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblResult.Size = New System.Drawing.Size(521, 17)
        Me.lblResult.TabIndex = 72
        Me.lblResult.Text = "lblResult"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(557, 491)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(471, 491)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(80, 27)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmConfigureAndTest
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(644, 525)
        Me.Controls.Add(Me.SSTab1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigureAndTest"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmConfigureAndTest"
        Me.SSTab1.ResumeLayout(False)
        Me._SSTab1_TabPage0.ResumeLayout(False)
        Me.frmAutoRecycle.ResumeLayout(False)
        Me._SSTab1_TabPage1.ResumeLayout(False)
        Me._SSTab1_TabPage1.PerformLayout()
        Me.fraTest.ResumeLayout(False)
        CType(Me.updCleanHead, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraErase.ResumeLayout(False)
        Me.fraErase.PerformLayout()
        CType(Me.updEraseLength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updEraseStrobe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraPrint.ResumeLayout(False)
        Me.fraPrint.PerformLayout()
        CType(Me.updFastEraseStrobe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updPrintStrobe, System.ComponentModel.ISupportInitialize).EndInit()
        Me._SSTab1_TabPage2.ResumeLayout(False)
        Me.frmVersions.ResumeLayout(False)
        Me.frmVersions.PerformLayout()
        Me.frmRepairResult.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
