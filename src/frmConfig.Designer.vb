Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveASToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabMap = New System.Windows.Forms.TabControl()
        Me.TabCom = New System.Windows.Forms.TabPage()
        Me.btnProgram = New System.Windows.Forms.Button()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.chkEnableAddressClaim = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkArbitraryAddrCapable = New System.Windows.Forms.CheckBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.cmbIndustryGroup = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmbECUInstance = New System.Windows.Forms.ComboBox()
        Me.cmbVehicleSystemInstance = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtMfgCode = New System.Windows.Forms.TextBox()
        Me.txtVehicleSystem = New System.Windows.Forms.TextBox()
        Me.txtIdentity = New System.Windows.Forms.TextBox()
        Me.txtFunctionInstance = New System.Windows.Forms.TextBox()
        Me.txtFunction = New System.Windows.Forms.TextBox()
        Me.txtName1 = New System.Windows.Forms.TextBox()
        Me.txtName2 = New System.Windows.Forms.TextBox()
        Me.txtName3 = New System.Windows.Forms.TextBox()
        Me.txtName4 = New System.Windows.Forms.TextBox()
        Me.txtName5 = New System.Windows.Forms.TextBox()
        Me.txtName6 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtName7 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtName8 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmbCANMode = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbCANEndian = New System.Windows.Forms.ComboBox()
        Me.cmbCANBaudrate = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtJ1939Address = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ConnectBut = New System.Windows.Forms.Button()
        Me.DisconnectBut = New System.Windows.Forms.Button()
        Me.cmbNewModbusMode = New System.Windows.Forms.ComboBox()
        Me.cmbCurrentModbusMode = New System.Windows.Forms.ComboBox()
        Me.cmbNewStopbits = New System.Windows.Forms.ComboBox()
        Me.cmbStopbits = New System.Windows.Forms.ComboBox()
        Me.cmbNewParityComboBox = New System.Windows.Forms.ComboBox()
        Me.ParityComboBox = New System.Windows.Forms.ComboBox()
        Me.cmbRS485NewBaudRate = New System.Windows.Forms.ComboBox()
        Me.cmbRS485BaudRate = New System.Windows.Forms.ComboBox()
        Me.btnScanModbusID = New System.Windows.Forms.Button()
        Me.btnScanAvailableCOM = New System.Windows.Forms.Button()
        Me.txtNewModbusAddr = New System.Windows.Forms.TextBox()
        Me.txtCurrentModbusAddr = New System.Windows.Forms.TextBox()
        Me.PortNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnSortOutput = New System.Windows.Forms.Button()
        Me.btnSortInput = New System.Windows.Forms.Button()
        Me.btnOutputRemove = New System.Windows.Forms.Button()
        Me.btnInputRemove = New System.Windows.Forms.Button()
        Me.btnOutputInsert = New System.Windows.Forms.Button()
        Me.btnInputInsert = New System.Windows.Forms.Button()
        Me.btnDeHighLight = New System.Windows.Forms.Button()
        Me.btnProgram2 = New System.Windows.Forms.Button()
        Me.btnDefault2 = New System.Windows.Forms.Button()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.dgvOutputTable = New System.Windows.Forms.DataGridView()
        Me.dgvInputTable = New System.Windows.Forms.DataGridView()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.rdoRS485 = New System.Windows.Forms.RadioButton()
        Me.rdoRS422 = New System.Windows.Forms.RadioButton()
        Me.rdoRS232 = New System.Windows.Forms.RadioButton()
        Me.MenuStrip1.SuspendLayout()
        Me.TabMap.SuspendLayout()
        Me.TabCom.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.dgvOutputTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvInputTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(920, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveASToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+O"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.OpenToolStripMenuItem.Text = "Open ..."
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeyDisplayString = "Ctrl+S"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveASToolStripMenuItem
        '
        Me.SaveASToolStripMenuItem.Name = "SaveASToolStripMenuItem"
        Me.SaveASToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.SaveASToolStripMenuItem.Text = "Save As..."
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(52, 20)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'TabMap
        '
        Me.TabMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabMap.Controls.Add(Me.TabCom)
        Me.TabMap.Controls.Add(Me.TabPage2)
        Me.TabMap.Location = New System.Drawing.Point(0, 27)
        Me.TabMap.Name = "TabMap"
        Me.TabMap.SelectedIndex = 0
        Me.TabMap.Size = New System.Drawing.Size(920, 659)
        Me.TabMap.TabIndex = 1
        '
        'TabCom
        '
        Me.TabCom.Controls.Add(Me.btnProgram)
        Me.TabCom.Controls.Add(Me.btnDefault)
        Me.TabCom.Controls.Add(Me.GroupBox2)
        Me.TabCom.Controls.Add(Me.GroupBox1)
        Me.TabCom.Location = New System.Drawing.Point(4, 22)
        Me.TabCom.Name = "TabCom"
        Me.TabCom.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCom.Size = New System.Drawing.Size(912, 633)
        Me.TabCom.TabIndex = 0
        Me.TabCom.Text = "Communication Settings"
        Me.TabCom.UseVisualStyleBackColor = True
        '
        'btnProgram
        '
        Me.btnProgram.Enabled = False
        Me.btnProgram.Location = New System.Drawing.Point(478, 584)
        Me.btnProgram.Name = "btnProgram"
        Me.btnProgram.Size = New System.Drawing.Size(125, 27)
        Me.btnProgram.TabIndex = 2
        Me.btnProgram.Text = "Program Config"
        Me.btnProgram.UseVisualStyleBackColor = True
        '
        'btnDefault
        '
        Me.btnDefault.Location = New System.Drawing.Point(279, 584)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(81, 27)
        Me.btnDefault.TabIndex = 2
        Me.btnDefault.Text = "Default"
        Me.btnDefault.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label30)
        Me.GroupBox2.Controls.Add(Me.chkEnableAddressClaim)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.cmbCANMode)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.cmbCANEndian)
        Me.GroupBox2.Controls.Add(Me.cmbCANBaudrate)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.txtJ1939Address)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 237)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(896, 335)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "J1939/CAN Bus"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(346, 61)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(69, 13)
        Me.Label30.TabIndex = 5
        Me.Label30.Text = "Data Endian:"
        '
        'chkEnableAddressClaim
        '
        Me.chkEnableAddressClaim.AutoSize = True
        Me.chkEnableAddressClaim.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableAddressClaim.Location = New System.Drawing.Point(326, 87)
        Me.chkEnableAddressClaim.Name = "chkEnableAddressClaim"
        Me.chkEnableAddressClaim.Size = New System.Drawing.Size(169, 17)
        Me.chkEnableAddressClaim.TabIndex = 4
        Me.chkEnableAddressClaim.Text = "Enable J1939 Address Claim   "
        Me.chkEnableAddressClaim.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox4)
        Me.GroupBox3.Controls.Add(Me.txtName1)
        Me.GroupBox3.Controls.Add(Me.txtName2)
        Me.GroupBox3.Controls.Add(Me.txtName3)
        Me.GroupBox3.Controls.Add(Me.txtName4)
        Me.GroupBox3.Controls.Add(Me.txtName5)
        Me.GroupBox3.Controls.Add(Me.txtName6)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.txtName7)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.txtName8)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Location = New System.Drawing.Point(29, 119)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(698, 211)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "J1939 Name"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkArbitraryAddrCapable)
        Me.GroupBox4.Controls.Add(Me.Label26)
        Me.GroupBox4.Controls.Add(Me.Label25)
        Me.GroupBox4.Controls.Add(Me.Label28)
        Me.GroupBox4.Controls.Add(Me.Label27)
        Me.GroupBox4.Controls.Add(Me.cmbIndustryGroup)
        Me.GroupBox4.Controls.Add(Me.Label24)
        Me.GroupBox4.Controls.Add(Me.cmbECUInstance)
        Me.GroupBox4.Controls.Add(Me.cmbVehicleSystemInstance)
        Me.GroupBox4.Controls.Add(Me.Label23)
        Me.GroupBox4.Controls.Add(Me.Label22)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Controls.Add(Me.txtMfgCode)
        Me.GroupBox4.Controls.Add(Me.txtVehicleSystem)
        Me.GroupBox4.Controls.Add(Me.txtIdentity)
        Me.GroupBox4.Controls.Add(Me.txtFunctionInstance)
        Me.GroupBox4.Controls.Add(Me.txtFunction)
        Me.GroupBox4.Location = New System.Drawing.Point(18, 91)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(639, 109)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Name Components (Decimal)"
        '
        'chkArbitraryAddrCapable
        '
        Me.chkArbitraryAddrCapable.AutoSize = True
        Me.chkArbitraryAddrCapable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkArbitraryAddrCapable.Location = New System.Drawing.Point(441, 83)
        Me.chkArbitraryAddrCapable.Name = "chkArbitraryAddrCapable"
        Me.chkArbitraryAddrCapable.Size = New System.Drawing.Size(153, 17)
        Me.chkArbitraryAddrCapable.TabIndex = 4
        Me.chkArbitraryAddrCapable.Text = "Arbitary Address Capable   "
        Me.chkArbitraryAddrCapable.UseVisualStyleBackColor = True
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(438, 60)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(95, 13)
        Me.Label26.TabIndex = 0
        Me.Label26.Text = "Manufacture Code"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(221, 60)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(81, 13)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Identity Number"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(226, 85)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(76, 13)
        Me.Label28.TabIndex = 0
        Me.Label28.Text = "Industry Group"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(24, 87)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(73, 13)
        Me.Label27.TabIndex = 0
        Me.Label27.Text = "ECU Instance"
        '
        'cmbIndustryGroup
        '
        Me.cmbIndustryGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIndustryGroup.FormattingEnabled = True
        Me.cmbIndustryGroup.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbIndustryGroup.Location = New System.Drawing.Point(331, 82)
        Me.cmbIndustryGroup.Name = "cmbIndustryGroup"
        Me.cmbIndustryGroup.Size = New System.Drawing.Size(51, 21)
        Me.cmbIndustryGroup.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(21, 60)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(123, 13)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "Vehicle System Instance"
        '
        'cmbECUInstance
        '
        Me.cmbECUInstance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbECUInstance.FormattingEnabled = True
        Me.cmbECUInstance.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbECUInstance.Location = New System.Drawing.Point(150, 84)
        Me.cmbECUInstance.Name = "cmbECUInstance"
        Me.cmbECUInstance.Size = New System.Drawing.Size(51, 21)
        Me.cmbECUInstance.TabIndex = 3
        '
        'cmbVehicleSystemInstance
        '
        Me.cmbVehicleSystemInstance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVehicleSystemInstance.FormattingEnabled = True
        Me.cmbVehicleSystemInstance.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15"})
        Me.cmbVehicleSystemInstance.Location = New System.Drawing.Point(150, 60)
        Me.cmbVehicleSystemInstance.Name = "cmbVehicleSystemInstance"
        Me.cmbVehicleSystemInstance.Size = New System.Drawing.Size(51, 21)
        Me.cmbVehicleSystemInstance.TabIndex = 3
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(438, 27)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(79, 13)
        Me.Label23.TabIndex = 0
        Me.Label23.Text = "Vehicle System"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(221, 27)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(92, 13)
        Me.Label22.TabIndex = 0
        Me.Label22.Text = "Function Instance"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(21, 27)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(48, 13)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "Function"
        '
        'txtMfgCode
        '
        Me.txtMfgCode.Location = New System.Drawing.Point(557, 57)
        Me.txtMfgCode.Name = "txtMfgCode"
        Me.txtMfgCode.Size = New System.Drawing.Size(49, 20)
        Me.txtMfgCode.TabIndex = 1
        Me.txtMfgCode.Text = "0"
        '
        'txtVehicleSystem
        '
        Me.txtVehicleSystem.Location = New System.Drawing.Point(557, 24)
        Me.txtVehicleSystem.Name = "txtVehicleSystem"
        Me.txtVehicleSystem.Size = New System.Drawing.Size(49, 20)
        Me.txtVehicleSystem.TabIndex = 1
        Me.txtVehicleSystem.Text = "0"
        '
        'txtIdentity
        '
        Me.txtIdentity.Location = New System.Drawing.Point(324, 53)
        Me.txtIdentity.Name = "txtIdentity"
        Me.txtIdentity.Size = New System.Drawing.Size(58, 20)
        Me.txtIdentity.TabIndex = 1
        Me.txtIdentity.Text = "0"
        '
        'txtFunctionInstance
        '
        Me.txtFunctionInstance.Location = New System.Drawing.Point(334, 24)
        Me.txtFunctionInstance.Name = "txtFunctionInstance"
        Me.txtFunctionInstance.Size = New System.Drawing.Size(48, 20)
        Me.txtFunctionInstance.TabIndex = 1
        Me.txtFunctionInstance.Text = "0"
        '
        'txtFunction
        '
        Me.txtFunction.Location = New System.Drawing.Point(130, 27)
        Me.txtFunction.Name = "txtFunction"
        Me.txtFunction.Size = New System.Drawing.Size(29, 20)
        Me.txtFunction.TabIndex = 1
        Me.txtFunction.Text = "0"
        '
        'txtName1
        '
        Me.txtName1.Location = New System.Drawing.Point(386, 33)
        Me.txtName1.Name = "txtName1"
        Me.txtName1.Size = New System.Drawing.Size(29, 20)
        Me.txtName1.TabIndex = 1
        Me.txtName1.Text = "00"
        '
        'txtName2
        '
        Me.txtName2.Location = New System.Drawing.Point(342, 33)
        Me.txtName2.Name = "txtName2"
        Me.txtName2.Size = New System.Drawing.Size(29, 20)
        Me.txtName2.TabIndex = 1
        Me.txtName2.Text = "00"
        '
        'txtName3
        '
        Me.txtName3.Location = New System.Drawing.Point(297, 33)
        Me.txtName3.Name = "txtName3"
        Me.txtName3.Size = New System.Drawing.Size(29, 20)
        Me.txtName3.TabIndex = 1
        Me.txtName3.Text = "00"
        '
        'txtName4
        '
        Me.txtName4.Location = New System.Drawing.Point(253, 33)
        Me.txtName4.Name = "txtName4"
        Me.txtName4.Size = New System.Drawing.Size(29, 20)
        Me.txtName4.TabIndex = 1
        Me.txtName4.Text = "00"
        '
        'txtName5
        '
        Me.txtName5.Location = New System.Drawing.Point(215, 33)
        Me.txtName5.Name = "txtName5"
        Me.txtName5.Size = New System.Drawing.Size(29, 20)
        Me.txtName5.TabIndex = 1
        Me.txtName5.Text = "00"
        '
        'txtName6
        '
        Me.txtName6.Location = New System.Drawing.Point(171, 33)
        Me.txtName6.Name = "txtName6"
        Me.txtName6.Size = New System.Drawing.Size(29, 20)
        Me.txtName6.TabIndex = 1
        Me.txtName6.Text = "00"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(392, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(13, 13)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "1"
        '
        'txtName7
        '
        Me.txtName7.Location = New System.Drawing.Point(130, 33)
        Me.txtName7.Name = "txtName7"
        Me.txtName7.Size = New System.Drawing.Size(29, 20)
        Me.txtName7.TabIndex = 1
        Me.txtName7.Text = "00"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(303, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(13, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "3"
        '
        'txtName8
        '
        Me.txtName8.Location = New System.Drawing.Point(86, 33)
        Me.txtName8.Name = "txtName8"
        Me.txtName8.Size = New System.Drawing.Size(29, 20)
        Me.txtName8.TabIndex = 1
        Me.txtName8.Text = "00"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(349, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(13, 13)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "2"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(221, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(13, 13)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "5"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(260, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(13, 13)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "4"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(15, 59)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(59, 13)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Bytes (hex)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(178, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(13, 13)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "6"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(136, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(13, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "7"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(93, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(13, 13)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "8"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(17, 36)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(38, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Name:"
        '
        'cmbCANMode
        '
        Me.cmbCANMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCANMode.FormattingEnabled = True
        Me.cmbCANMode.Items.AddRange(New Object() {"J1939", "CAN 11 Bits ID", "CAN 29 Bits ID"})
        Me.cmbCANMode.Location = New System.Drawing.Point(127, 53)
        Me.cmbCANMode.Name = "cmbCANMode"
        Me.cmbCANMode.Size = New System.Drawing.Size(112, 21)
        Me.cmbCANMode.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(26, 29)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Baud Rate"
        '
        'cmbCANEndian
        '
        Me.cmbCANEndian.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCANEndian.FormattingEnabled = True
        Me.cmbCANEndian.Items.AddRange(New Object() {"Little Endian", "Big Endian"})
        Me.cmbCANEndian.Location = New System.Drawing.Point(433, 55)
        Me.cmbCANEndian.Name = "cmbCANEndian"
        Me.cmbCANEndian.Size = New System.Drawing.Size(112, 21)
        Me.cmbCANEndian.TabIndex = 3
        '
        'cmbCANBaudrate
        '
        Me.cmbCANBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCANBaudrate.FormattingEnabled = True
        Me.cmbCANBaudrate.Items.AddRange(New Object() {"20K", "50K", "125K", "250K", "500K", "1000K"})
        Me.cmbCANBaudrate.Location = New System.Drawing.Point(127, 28)
        Me.cmbCANBaudrate.Name = "cmbCANBaudrate"
        Me.cmbCANBaudrate.Size = New System.Drawing.Size(112, 21)
        Me.cmbCANBaudrate.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(26, 84)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(45, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Address"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(26, 55)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(34, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Mode"
        '
        'txtJ1939Address
        '
        Me.txtJ1939Address.Location = New System.Drawing.Point(127, 84)
        Me.txtJ1939Address.Name = "txtJ1939Address"
        Me.txtJ1939Address.Size = New System.Drawing.Size(81, 20)
        Me.txtJ1939Address.TabIndex = 1
        Me.txtJ1939Address.Text = "1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Controls.Add(Me.ConnectBut)
        Me.GroupBox1.Controls.Add(Me.DisconnectBut)
        Me.GroupBox1.Controls.Add(Me.cmbNewModbusMode)
        Me.GroupBox1.Controls.Add(Me.cmbCurrentModbusMode)
        Me.GroupBox1.Controls.Add(Me.cmbNewStopbits)
        Me.GroupBox1.Controls.Add(Me.cmbStopbits)
        Me.GroupBox1.Controls.Add(Me.cmbNewParityComboBox)
        Me.GroupBox1.Controls.Add(Me.ParityComboBox)
        Me.GroupBox1.Controls.Add(Me.cmbRS485NewBaudRate)
        Me.GroupBox1.Controls.Add(Me.cmbRS485BaudRate)
        Me.GroupBox1.Controls.Add(Me.btnScanModbusID)
        Me.GroupBox1.Controls.Add(Me.btnScanAvailableCOM)
        Me.GroupBox1.Controls.Add(Me.txtNewModbusAddr)
        Me.GroupBox1.Controls.Add(Me.txtCurrentModbusAddr)
        Me.GroupBox1.Controls.Add(Me.PortNameTextBox)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label35)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label34)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label33)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label31)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 19)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(896, 198)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "RS485/RS422/USB-COM"
        '
        'ConnectBut
        '
        Me.ConnectBut.Location = New System.Drawing.Point(326, 175)
        Me.ConnectBut.Name = "ConnectBut"
        Me.ConnectBut.Size = New System.Drawing.Size(75, 23)
        Me.ConnectBut.TabIndex = 24
        Me.ConnectBut.Text = "Connect"
        Me.ConnectBut.UseVisualStyleBackColor = True
        '
        'DisconnectBut
        '
        Me.DisconnectBut.Enabled = False
        Me.DisconnectBut.Location = New System.Drawing.Point(187, 175)
        Me.DisconnectBut.Name = "DisconnectBut"
        Me.DisconnectBut.Size = New System.Drawing.Size(75, 23)
        Me.DisconnectBut.TabIndex = 23
        Me.DisconnectBut.Text = "Disconnect"
        Me.DisconnectBut.UseVisualStyleBackColor = True
        '
        'cmbNewModbusMode
        '
        Me.cmbNewModbusMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNewModbusMode.FormattingEnabled = True
        Me.cmbNewModbusMode.Items.AddRange(New Object() {"Standard Modbus", "JBus"})
        Me.cmbNewModbusMode.Location = New System.Drawing.Point(488, 146)
        Me.cmbNewModbusMode.Name = "cmbNewModbusMode"
        Me.cmbNewModbusMode.Size = New System.Drawing.Size(123, 21)
        Me.cmbNewModbusMode.TabIndex = 3
        '
        'cmbCurrentModbusMode
        '
        Me.cmbCurrentModbusMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurrentModbusMode.FormattingEnabled = True
        Me.cmbCurrentModbusMode.Items.AddRange(New Object() {"Standard Modbus", "JBus"})
        Me.cmbCurrentModbusMode.Location = New System.Drawing.Point(125, 146)
        Me.cmbCurrentModbusMode.Name = "cmbCurrentModbusMode"
        Me.cmbCurrentModbusMode.Size = New System.Drawing.Size(123, 21)
        Me.cmbCurrentModbusMode.TabIndex = 3
        '
        'cmbNewStopbits
        '
        Me.cmbNewStopbits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNewStopbits.FormattingEnabled = True
        Me.cmbNewStopbits.Items.AddRange(New Object() {"1", "2"})
        Me.cmbNewStopbits.Location = New System.Drawing.Point(488, 93)
        Me.cmbNewStopbits.Name = "cmbNewStopbits"
        Me.cmbNewStopbits.Size = New System.Drawing.Size(81, 21)
        Me.cmbNewStopbits.TabIndex = 3
        '
        'cmbStopbits
        '
        Me.cmbStopbits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStopbits.FormattingEnabled = True
        Me.cmbStopbits.Items.AddRange(New Object() {"1", "2"})
        Me.cmbStopbits.Location = New System.Drawing.Point(125, 93)
        Me.cmbStopbits.Name = "cmbStopbits"
        Me.cmbStopbits.Size = New System.Drawing.Size(81, 21)
        Me.cmbStopbits.TabIndex = 3
        '
        'cmbNewParityComboBox
        '
        Me.cmbNewParityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNewParityComboBox.FormattingEnabled = True
        Me.cmbNewParityComboBox.Items.AddRange(New Object() {"None", "Odd", "Even"})
        Me.cmbNewParityComboBox.Location = New System.Drawing.Point(488, 69)
        Me.cmbNewParityComboBox.Name = "cmbNewParityComboBox"
        Me.cmbNewParityComboBox.Size = New System.Drawing.Size(81, 21)
        Me.cmbNewParityComboBox.TabIndex = 3
        '
        'ParityComboBox
        '
        Me.ParityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParityComboBox.FormattingEnabled = True
        Me.ParityComboBox.Items.AddRange(New Object() {"None", "Odd", "Even"})
        Me.ParityComboBox.Location = New System.Drawing.Point(125, 69)
        Me.ParityComboBox.Name = "ParityComboBox"
        Me.ParityComboBox.Size = New System.Drawing.Size(81, 21)
        Me.ParityComboBox.TabIndex = 3
        '
        'cmbRS485NewBaudRate
        '
        Me.cmbRS485NewBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRS485NewBaudRate.FormattingEnabled = True
        Me.cmbRS485NewBaudRate.Items.AddRange(New Object() {"4800", "9600", "19200", "28800", "38400", "43000", "57600", "115200"})
        Me.cmbRS485NewBaudRate.Location = New System.Drawing.Point(488, 45)
        Me.cmbRS485NewBaudRate.Name = "cmbRS485NewBaudRate"
        Me.cmbRS485NewBaudRate.Size = New System.Drawing.Size(81, 21)
        Me.cmbRS485NewBaudRate.TabIndex = 3
        '
        'cmbRS485BaudRate
        '
        Me.cmbRS485BaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRS485BaudRate.FormattingEnabled = True
        Me.cmbRS485BaudRate.Items.AddRange(New Object() {"4800", "9600", "19200", "28800", "38400", "43000", "57600", "115200"})
        Me.cmbRS485BaudRate.Location = New System.Drawing.Point(125, 45)
        Me.cmbRS485BaudRate.Name = "cmbRS485BaudRate"
        Me.cmbRS485BaudRate.Size = New System.Drawing.Size(81, 21)
        Me.cmbRS485BaudRate.TabIndex = 3
        '
        'btnScanModbusID
        '
        Me.btnScanModbusID.Enabled = False
        Me.btnScanModbusID.Location = New System.Drawing.Point(208, 123)
        Me.btnScanModbusID.Name = "btnScanModbusID"
        Me.btnScanModbusID.Size = New System.Drawing.Size(170, 21)
        Me.btnScanModbusID.TabIndex = 2
        Me.btnScanModbusID.Text = "Scan current Address and Mode"
        Me.btnScanModbusID.UseVisualStyleBackColor = True
        '
        'btnScanAvailableCOM
        '
        Me.btnScanAvailableCOM.Location = New System.Drawing.Point(212, 21)
        Me.btnScanAvailableCOM.Name = "btnScanAvailableCOM"
        Me.btnScanAvailableCOM.Size = New System.Drawing.Size(122, 21)
        Me.btnScanAvailableCOM.TabIndex = 2
        Me.btnScanAvailableCOM.Text = "Scan Available COM"
        Me.btnScanAvailableCOM.UseVisualStyleBackColor = True
        '
        'txtNewModbusAddr
        '
        Me.txtNewModbusAddr.Location = New System.Drawing.Point(488, 124)
        Me.txtNewModbusAddr.Name = "txtNewModbusAddr"
        Me.txtNewModbusAddr.Size = New System.Drawing.Size(81, 20)
        Me.txtNewModbusAddr.TabIndex = 1
        Me.txtNewModbusAddr.Text = "1"
        '
        'txtCurrentModbusAddr
        '
        Me.txtCurrentModbusAddr.Location = New System.Drawing.Point(125, 124)
        Me.txtCurrentModbusAddr.Name = "txtCurrentModbusAddr"
        Me.txtCurrentModbusAddr.Size = New System.Drawing.Size(81, 20)
        Me.txtCurrentModbusAddr.TabIndex = 1
        Me.txtCurrentModbusAddr.Text = "1"
        '
        'PortNameTextBox
        '
        Me.PortNameTextBox.Location = New System.Drawing.Point(125, 22)
        Me.PortNameTextBox.Name = "PortNameTextBox"
        Me.PortNameTextBox.Size = New System.Drawing.Size(81, 20)
        Me.PortNameTextBox.TabIndex = 1
        Me.PortNameTextBox.Text = "COM2"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Port Name (COM1)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(399, 127)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "New Address"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(399, 154)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(59, 13)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "New Mode"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(24, 149)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Current Mode"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 124)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Current Address"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(399, 100)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(74, 13)
        Me.Label34.TabIndex = 0
        Me.Label34.Text = "New Stop Bits"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Current Stop Bits"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(399, 77)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(58, 13)
        Me.Label33.TabIndex = 0
        Me.Label33.Text = "New Parity"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(23, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Current Parity"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(399, 53)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(83, 13)
        Me.Label31.TabIndex = 0
        Me.Label31.Text = "New Baud Rate"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Current Baud Rate"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnSortOutput)
        Me.TabPage2.Controls.Add(Me.btnSortInput)
        Me.TabPage2.Controls.Add(Me.btnOutputRemove)
        Me.TabPage2.Controls.Add(Me.btnInputRemove)
        Me.TabPage2.Controls.Add(Me.btnOutputInsert)
        Me.TabPage2.Controls.Add(Me.btnInputInsert)
        Me.TabPage2.Controls.Add(Me.btnDeHighLight)
        Me.TabPage2.Controls.Add(Me.btnProgram2)
        Me.TabPage2.Controls.Add(Me.btnDefault2)
        Me.TabPage2.Controls.Add(Me.Label32)
        Me.TabPage2.Controls.Add(Me.Label29)
        Me.TabPage2.Controls.Add(Me.dgvOutputTable)
        Me.TabPage2.Controls.Add(Me.dgvInputTable)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(912, 633)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Registers Map"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnSortOutput
        '
        Me.btnSortOutput.Location = New System.Drawing.Point(798, 398)
        Me.btnSortOutput.Name = "btnSortOutput"
        Me.btnSortOutput.Size = New System.Drawing.Size(81, 19)
        Me.btnSortOutput.TabIndex = 6
        Me.btnSortOutput.Text = "Sort"
        Me.btnSortOutput.UseVisualStyleBackColor = True
        Me.btnSortOutput.Visible = False
        '
        'btnSortInput
        '
        Me.btnSortInput.Location = New System.Drawing.Point(798, 20)
        Me.btnSortInput.Name = "btnSortInput"
        Me.btnSortInput.Size = New System.Drawing.Size(81, 19)
        Me.btnSortInput.TabIndex = 6
        Me.btnSortInput.Text = "Sort"
        Me.btnSortInput.UseVisualStyleBackColor = True
        Me.btnSortInput.Visible = False
        '
        'btnOutputRemove
        '
        Me.btnOutputRemove.Location = New System.Drawing.Point(670, 398)
        Me.btnOutputRemove.Name = "btnOutputRemove"
        Me.btnOutputRemove.Size = New System.Drawing.Size(90, 20)
        Me.btnOutputRemove.TabIndex = 5
        Me.btnOutputRemove.Text = "Remove"
        Me.btnOutputRemove.UseVisualStyleBackColor = True
        '
        'btnInputRemove
        '
        Me.btnInputRemove.Location = New System.Drawing.Point(670, 20)
        Me.btnInputRemove.Name = "btnInputRemove"
        Me.btnInputRemove.Size = New System.Drawing.Size(90, 20)
        Me.btnInputRemove.TabIndex = 5
        Me.btnInputRemove.Text = "Remove"
        Me.btnInputRemove.UseVisualStyleBackColor = True
        '
        'btnOutputInsert
        '
        Me.btnOutputInsert.Location = New System.Drawing.Point(537, 398)
        Me.btnOutputInsert.Name = "btnOutputInsert"
        Me.btnOutputInsert.Size = New System.Drawing.Size(90, 20)
        Me.btnOutputInsert.TabIndex = 5
        Me.btnOutputInsert.Text = "Insert"
        Me.btnOutputInsert.UseVisualStyleBackColor = True
        '
        'btnInputInsert
        '
        Me.btnInputInsert.Location = New System.Drawing.Point(537, 20)
        Me.btnInputInsert.Name = "btnInputInsert"
        Me.btnInputInsert.Size = New System.Drawing.Size(90, 20)
        Me.btnInputInsert.TabIndex = 5
        Me.btnInputInsert.Text = "Insert"
        Me.btnInputInsert.UseVisualStyleBackColor = True
        '
        'btnDeHighLight
        '
        Me.btnDeHighLight.Location = New System.Drawing.Point(654, 584)
        Me.btnDeHighLight.Name = "btnDeHighLight"
        Me.btnDeHighLight.Size = New System.Drawing.Size(125, 27)
        Me.btnDeHighLight.TabIndex = 4
        Me.btnDeHighLight.Text = "De-High light Color"
        Me.btnDeHighLight.UseVisualStyleBackColor = True
        '
        'btnProgram2
        '
        Me.btnProgram2.Enabled = False
        Me.btnProgram2.Location = New System.Drawing.Point(502, 584)
        Me.btnProgram2.Name = "btnProgram2"
        Me.btnProgram2.Size = New System.Drawing.Size(125, 27)
        Me.btnProgram2.TabIndex = 4
        Me.btnProgram2.Text = "Program Config"
        Me.btnProgram2.UseVisualStyleBackColor = True
        '
        'btnDefault2
        '
        Me.btnDefault2.Location = New System.Drawing.Point(334, 584)
        Me.btnDefault2.Name = "btnDefault2"
        Me.btnDefault2.Size = New System.Drawing.Size(81, 27)
        Me.btnDefault2.TabIndex = 3
        Me.btnDefault2.Text = "Default"
        Me.btnDefault2.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(246, 401)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(240, 20)
        Me.Label32.TabIndex = 2
        Me.Label32.Text = "Holding Regsiters Map Table"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(246, 19)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(221, 20)
        Me.Label29.TabIndex = 2
        Me.Label29.Text = "Input Regsiters Map Table"
        '
        'dgvOutputTable
        '
        Me.dgvOutputTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvOutputTable.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvOutputTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOutputTable.Location = New System.Drawing.Point(8, 424)
        Me.dgvOutputTable.Name = "dgvOutputTable"
        Me.dgvOutputTable.Size = New System.Drawing.Size(895, 152)
        Me.dgvOutputTable.TabIndex = 1
        '
        'dgvInputTable
        '
        Me.dgvInputTable.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvInputTable.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvInputTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInputTable.Location = New System.Drawing.Point(8, 42)
        Me.dgvInputTable.Name = "dgvInputTable"
        Me.dgvInputTable.Size = New System.Drawing.Size(896, 328)
        Me.dgvInputTable.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel1, Me.StatusProgress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 663)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(920, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabel1
        '
        Me.StatusLabel1.Name = "StatusLabel1"
        Me.StatusLabel1.Size = New System.Drawing.Size(74, 17)
        Me.StatusLabel1.Text = "COM Closed"
        '
        'StatusProgress
        '
        Me.StatusProgress.Maximum = 50
        Me.StatusProgress.Minimum = 1
        Me.StatusProgress.Name = "StatusProgress"
        Me.StatusProgress.Size = New System.Drawing.Size(200, 16)
        Me.StatusProgress.Value = 1
        Me.StatusProgress.Visible = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.rdoRS232)
        Me.GroupBox5.Controls.Add(Me.rdoRS422)
        Me.GroupBox5.Controls.Add(Me.rdoRS485)
        Me.GroupBox5.Location = New System.Drawing.Point(696, 25)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(183, 106)
        Me.GroupBox5.TabIndex = 25
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "RS485/RS422/RS232 Selection"
        '
        'rdoRS485
        '
        Me.rdoRS485.AutoSize = True
        Me.rdoRS485.Location = New System.Drawing.Point(27, 31)
        Me.rdoRS485.Name = "rdoRS485"
        Me.rdoRS485.Size = New System.Drawing.Size(58, 17)
        Me.rdoRS485.TabIndex = 0
        Me.rdoRS485.TabStop = True
        Me.rdoRS485.Text = "RS485"
        Me.rdoRS485.UseVisualStyleBackColor = True
        '
        'rdoRS422
        '
        Me.rdoRS422.AutoSize = True
        Me.rdoRS422.Location = New System.Drawing.Point(27, 54)
        Me.rdoRS422.Name = "rdoRS422"
        Me.rdoRS422.Size = New System.Drawing.Size(58, 17)
        Me.rdoRS422.TabIndex = 0
        Me.rdoRS422.TabStop = True
        Me.rdoRS422.Text = "RS422"
        Me.rdoRS422.UseVisualStyleBackColor = True
        '
        'rdoRS232
        '
        Me.rdoRS232.AutoSize = True
        Me.rdoRS232.Location = New System.Drawing.Point(27, 80)
        Me.rdoRS232.Name = "rdoRS232"
        Me.rdoRS232.Size = New System.Drawing.Size(58, 17)
        Me.rdoRS232.TabIndex = 0
        Me.rdoRS232.TabStop = True
        Me.rdoRS232.Text = "RS232"
        Me.rdoRS232.UseVisualStyleBackColor = True
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 685)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabMap)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "J1939/CAN to Modbus/Jbus Gateway Config"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabMap.ResumeLayout(False)
        Me.TabCom.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.dgvOutputTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvInputTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
