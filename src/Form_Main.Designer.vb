Partial Class Form_Main
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Main))
        Me.GroupBox_SelectFirmware = New System.Windows.Forms.GroupBox()
        Me.TBox_Version1 = New System.Windows.Forms.TextBox()
        Me.TBox_Version4 = New System.Windows.Forms.TextBox()
        Me.TBox_Version3 = New System.Windows.Forms.TextBox()
        Me.TBox_Version2 = New System.Windows.Forms.TextBox()
        Me.TBox_Model = New System.Windows.Forms.TextBox()
        Me.Label_Version = New System.Windows.Forms.Label()
        Me.TBox_Version = New System.Windows.Forms.TextBox()
        Me.PBar_File = New System.Windows.Forms.ProgressBar()
        Me.Button_ReadVfdFile = New System.Windows.Forms.Button()
        Me.Label_Version4 = New System.Windows.Forms.Label()
        Me.Btn_SelectFirmware = New System.Windows.Forms.Button()
        Me.Label_Version3 = New System.Windows.Forms.Label()
        Me.TBox_Firmware = New System.Windows.Forms.TextBox()
        Me.Label_Firmware = New System.Windows.Forms.Label()
        Me.Label_VfdModel = New System.Windows.Forms.Label()
        Me.Label_Version1 = New System.Windows.Forms.Label()
        Me.Label_Version2 = New System.Windows.Forms.Label()
        Me.GroupBox_ExecuteInstall = New System.Windows.Forms.GroupBox()
        Me.TBox_InstallLog = New System.Windows.Forms.TextBox()
        Me.Btn_InstallLog = New System.Windows.Forms.Button()
        Me.CheckBox_ClearAlarmHistory = New System.Windows.Forms.CheckBox()
        Me.Button_ExecuteUpdate = New System.Windows.Forms.Button()
        Me.CheckBox_UpdateLogFile = New System.Windows.Forms.CheckBox()
        Me.CheckBox_ClearParameter = New System.Windows.Forms.CheckBox()
        Me.GroupBox_SelectTargetVFD = New System.Windows.Forms.GroupBox()
        Me.Button_ClearSelectVfds = New System.Windows.Forms.Button()
        Me.Button_SelectOldVFDs = New System.Windows.Forms.Button()
        Me.Button_SelectAllVFDs = New System.Windows.Forms.Button()
        Me.DataGridView_VFD = New System.Windows.Forms.DataGridView()
        Me.Button_NetworkScan = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MenuItem_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_View_Language = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Interface = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Interface_USB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Interface_Ether = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuItem_Interface_EtherAdapter = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Interface_ScanNetwork = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Help_eManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer_DelayUsb = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox_SelectInterface = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TBox_AdapterName = New System.Windows.Forms.TextBox()
        Me.Label_AdapterName = New System.Windows.Forms.Label()
        Me.TBox_IP_Addr1 = New System.Windows.Forms.TextBox()
        Me.Label_HostAddress = New System.Windows.Forms.Label()
        Me.TBox_IP_Addr4 = New System.Windows.Forms.TextBox()
        Me.TBox_IP_Addr3 = New System.Windows.Forms.TextBox()
        Me.TBox_IP_Addr2 = New System.Windows.Forms.TextBox()
        Me.Button_EtherAdapter = New System.Windows.Forms.Button()
        Me.PBox_Ethernet = New System.Windows.Forms.PictureBox()
        Me.PBox_USB = New System.Windows.Forms.PictureBox()
        Me.RBtn_Ethernet = New System.Windows.Forms.RadioButton()
        Me.RBtn_USB = New System.Windows.Forms.RadioButton()
        Me.Label_dot3 = New System.Windows.Forms.Label()
        Me.Label_dot2 = New System.Windows.Forms.Label()
        Me.Label_dot1 = New System.Windows.Forms.Label()
        Me.GroupBox_SelectFirmware.SuspendLayout
        Me.GroupBox_ExecuteInstall.SuspendLayout
        Me.GroupBox_SelectTargetVFD.SuspendLayout
        CType(Me.DataGridView_VFD,System.ComponentModel.ISupportInitialize).BeginInit
        Me.MenuStrip1.SuspendLayout
        Me.GroupBox_SelectInterface.SuspendLayout
        CType(Me.PBox_Ethernet,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.PBox_USB,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'GroupBox_SelectFirmware
        '
        Me.GroupBox_SelectFirmware.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox_SelectFirmware.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Version1)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Version4)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Version3)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Version2)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Model)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Version)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Version)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.PBar_File)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Button_ReadVfdFile)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Version4)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Btn_SelectFirmware)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Version3)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.TBox_Firmware)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Firmware)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_VfdModel)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Version1)
        Me.GroupBox_SelectFirmware.Controls.Add(Me.Label_Version2)
        Me.GroupBox_SelectFirmware.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox_SelectFirmware.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.GroupBox_SelectFirmware.ForeColor = System.Drawing.Color.Black
        Me.GroupBox_SelectFirmware.Location = New System.Drawing.Point(10, 28)
        Me.GroupBox_SelectFirmware.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox_SelectFirmware.Name = "GroupBox_SelectFirmware"
        Me.GroupBox_SelectFirmware.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox_SelectFirmware.Size = New System.Drawing.Size(883, 98)
        Me.GroupBox_SelectFirmware.TabIndex = 100
        Me.GroupBox_SelectFirmware.TabStop = false
        Me.GroupBox_SelectFirmware.Text = "Select VFD firmware"
        '
        'TBox_Version1
        '
        Me.TBox_Version1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Version1.Location = New System.Drawing.Point(98, 68)
        Me.TBox_Version1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Version1.Name = "TBox_Version1"
        Me.TBox_Version1.ReadOnly = true
        Me.TBox_Version1.Size = New System.Drawing.Size(90, 33)
        Me.TBox_Version1.TabIndex = 2
        Me.TBox_Version1.TabStop = false
        Me.TBox_Version1.Text = "8888C (22.22)"
        Me.TBox_Version1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TBox_Version4
        '
        Me.TBox_Version4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Version4.Location = New System.Drawing.Point(656, 68)
        Me.TBox_Version4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Version4.Name = "TBox_Version4"
        Me.TBox_Version4.ReadOnly = true
        Me.TBox_Version4.Size = New System.Drawing.Size(90, 33)
        Me.TBox_Version4.TabIndex = 8
        Me.TBox_Version4.TabStop = false
        Me.TBox_Version4.Text = "8888C (22.22)"
        Me.TBox_Version4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TBox_Version4.Visible = false
        '
        'TBox_Version3
        '
        Me.TBox_Version3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Version3.Location = New System.Drawing.Point(470, 68)
        Me.TBox_Version3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Version3.Name = "TBox_Version3"
        Me.TBox_Version3.ReadOnly = true
        Me.TBox_Version3.Size = New System.Drawing.Size(90, 33)
        Me.TBox_Version3.TabIndex = 7
        Me.TBox_Version3.TabStop = false
        Me.TBox_Version3.Text = "8888C (22.22)"
        Me.TBox_Version3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TBox_Version3.Visible = false
        '
        'TBox_Version2
        '
        Me.TBox_Version2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Version2.Location = New System.Drawing.Point(284, 68)
        Me.TBox_Version2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Version2.Name = "TBox_Version2"
        Me.TBox_Version2.ReadOnly = true
        Me.TBox_Version2.Size = New System.Drawing.Size(90, 33)
        Me.TBox_Version2.TabIndex = 4
        Me.TBox_Version2.TabStop = false
        Me.TBox_Version2.Text = "8888C (22.22)"
        Me.TBox_Version2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TBox_Model
        '
        Me.TBox_Model.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TBox_Model.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Model.Location = New System.Drawing.Point(98, 44)
        Me.TBox_Model.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Model.Name = "TBox_Model"
        Me.TBox_Model.ReadOnly = true
        Me.TBox_Model.Size = New System.Drawing.Size(521, 33)
        Me.TBox_Model.TabIndex = 2
        Me.TBox_Model.TabStop = false
        Me.TBox_Model.Text = "AAAAAAAAAABBBBBBBBBBCCCCCCCCCCDDDDDDDDDDEEEEEEEEEEFFFFFFFFFF"
        '
        'Label_Version
        '
        Me.Label_Version.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label_Version.AutoEllipsis = true
        Me.Label_Version.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Version.Location = New System.Drawing.Point(615, 47)
        Me.Label_Version.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version.Name = "Label_Version"
        Me.Label_Version.Size = New System.Drawing.Size(90, 13)
        Me.Label_Version.TabIndex = 403
        Me.Label_Version.Text = "Version:"
        Me.Label_Version.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TBox_Version
        '
        Me.TBox_Version.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TBox_Version.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Version.Location = New System.Drawing.Point(706, 44)
        Me.TBox_Version.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Version.Name = "TBox_Version"
        Me.TBox_Version.ReadOnly = true
        Me.TBox_Version.Size = New System.Drawing.Size(40, 33)
        Me.TBox_Version.TabIndex = 402
        Me.TBox_Version.TabStop = false
        Me.TBox_Version.Text = "31"
        Me.TBox_Version.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PBar_File
        '
        Me.PBar_File.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PBar_File.Location = New System.Drawing.Point(98, 19)
        Me.PBar_File.Name = "PBar_File"
        Me.PBar_File.Size = New System.Drawing.Size(648, 21)
        Me.PBar_File.TabIndex = 401
        Me.PBar_File.Value = 50
        Me.PBar_File.Visible = false
        '
        'Button_ReadVfdFile
        '
        Me.Button_ReadVfdFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Button_ReadVfdFile.AutoEllipsis = true
        Me.Button_ReadVfdFile.Font = New System.Drawing.Font("MS UI Gothic", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_ReadVfdFile.Location = New System.Drawing.Point(752, 19)
        Me.Button_ReadVfdFile.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button_ReadVfdFile.Name = "Button_ReadVfdFile"
        Me.Button_ReadVfdFile.Size = New System.Drawing.Size(120, 45)
        Me.Button_ReadVfdFile.TabIndex = 105
        Me.Button_ReadVfdFile.Text = "Read File"
        Me.Button_ReadVfdFile.UseVisualStyleBackColor = true
        '
        'Label_Version4
        '
        Me.Label_Version4.AutoEllipsis = true
        Me.Label_Version4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Version4.Location = New System.Drawing.Point(565, 71)
        Me.Label_Version4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version4.Name = "Label_Version4"
        Me.Label_Version4.Size = New System.Drawing.Size(90, 13)
        Me.Label_Version4.TabIndex = 6
        Me.Label_Version4.Text = "Version 4:"
        Me.Label_Version4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label_Version4.Visible = false
        '
        'Btn_SelectFirmware
        '
        Me.Btn_SelectFirmware.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Btn_SelectFirmware.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Btn_SelectFirmware.Location = New System.Drawing.Point(720, 20)
        Me.Btn_SelectFirmware.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Btn_SelectFirmware.Name = "Btn_SelectFirmware"
        Me.Btn_SelectFirmware.Size = New System.Drawing.Size(26, 20)
        Me.Btn_SelectFirmware.TabIndex = 3
        Me.Btn_SelectFirmware.Text = "..."
        Me.Btn_SelectFirmware.UseVisualStyleBackColor = true
        '
        'Label_Version3
        '
        Me.Label_Version3.AutoEllipsis = true
        Me.Label_Version3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Version3.Location = New System.Drawing.Point(379, 71)
        Me.Label_Version3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version3.Name = "Label_Version3"
        Me.Label_Version3.Size = New System.Drawing.Size(90, 13)
        Me.Label_Version3.TabIndex = 5
        Me.Label_Version3.Text = "Version 3:"
        Me.Label_Version3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label_Version3.Visible = false
        '
        'TBox_Firmware
        '
        Me.TBox_Firmware.AllowDrop = true
        Me.TBox_Firmware.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TBox_Firmware.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_Firmware.Location = New System.Drawing.Point(98, 20)
        Me.TBox_Firmware.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_Firmware.Name = "TBox_Firmware"
        Me.TBox_Firmware.Size = New System.Drawing.Size(616, 33)
        Me.TBox_Firmware.TabIndex = 2
        Me.TBox_Firmware.Text = "v8a28_07_c.mot"
        '
        'Label_Firmware
        '
        Me.Label_Firmware.AutoEllipsis = true
        Me.Label_Firmware.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Firmware.Location = New System.Drawing.Point(9, 23)
        Me.Label_Firmware.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Firmware.Name = "Label_Firmware"
        Me.Label_Firmware.Size = New System.Drawing.Size(88, 13)
        Me.Label_Firmware.TabIndex = 1
        Me.Label_Firmware.Text = "Firmware:"
        Me.Label_Firmware.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_VfdModel
        '
        Me.Label_VfdModel.AutoEllipsis = true
        Me.Label_VfdModel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_VfdModel.Location = New System.Drawing.Point(9, 47)
        Me.Label_VfdModel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_VfdModel.Name = "Label_VfdModel"
        Me.Label_VfdModel.Size = New System.Drawing.Size(88, 13)
        Me.Label_VfdModel.TabIndex = 1
        Me.Label_VfdModel.Text = "VFD Model:"
        Me.Label_VfdModel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_Version1
        '
        Me.Label_Version1.AutoEllipsis = true
        Me.Label_Version1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Version1.Location = New System.Drawing.Point(7, 71)
        Me.Label_Version1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version1.Name = "Label_Version1"
        Me.Label_Version1.Size = New System.Drawing.Size(90, 13)
        Me.Label_Version1.TabIndex = 1
        Me.Label_Version1.Text = "Version 1:"
        Me.Label_Version1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_Version2
        '
        Me.Label_Version2.AutoEllipsis = true
        Me.Label_Version2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_Version2.Location = New System.Drawing.Point(193, 71)
        Me.Label_Version2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version2.Name = "Label_Version2"
        Me.Label_Version2.Size = New System.Drawing.Size(90, 13)
        Me.Label_Version2.TabIndex = 3
        Me.Label_Version2.Text = "Version 2:"
        Me.Label_Version2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox_ExecuteInstall
        '
        Me.GroupBox_ExecuteInstall.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.TBox_InstallLog)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.Btn_InstallLog)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.CheckBox_ClearAlarmHistory)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.Button_ExecuteUpdate)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.CheckBox_UpdateLogFile)
        Me.GroupBox_ExecuteInstall.Controls.Add(Me.CheckBox_ClearParameter)
        Me.GroupBox_ExecuteInstall.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.GroupBox_ExecuteInstall.ForeColor = System.Drawing.Color.Black
        Me.GroupBox_ExecuteInstall.Location = New System.Drawing.Point(10, 479)
        Me.GroupBox_ExecuteInstall.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox_ExecuteInstall.Name = "GroupBox_ExecuteInstall"
        Me.GroupBox_ExecuteInstall.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox_ExecuteInstall.Size = New System.Drawing.Size(883, 94)
        Me.GroupBox_ExecuteInstall.TabIndex = 400
        Me.GroupBox_ExecuteInstall.TabStop = false
        Me.GroupBox_ExecuteInstall.Text = "Firmware Install"
        '
        'TBox_InstallLog
        '
        Me.TBox_InstallLog.AllowDrop = true
        Me.TBox_InstallLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TBox_InstallLog.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_InstallLog.Location = New System.Drawing.Point(130, 63)
        Me.TBox_InstallLog.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_InstallLog.Name = "TBox_InstallLog"
        Me.TBox_InstallLog.ReadOnly = true
        Me.TBox_InstallLog.Size = New System.Drawing.Size(584, 33)
        Me.TBox_InstallLog.TabIndex = 404
        '
        'Btn_InstallLog
        '
        Me.Btn_InstallLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Btn_InstallLog.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Btn_InstallLog.Location = New System.Drawing.Point(720, 63)
        Me.Btn_InstallLog.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Btn_InstallLog.Name = "Btn_InstallLog"
        Me.Btn_InstallLog.Size = New System.Drawing.Size(26, 20)
        Me.Btn_InstallLog.TabIndex = 405
        Me.Btn_InstallLog.Text = "..."
        Me.Btn_InstallLog.UseVisualStyleBackColor = true
        '
        'CheckBox_ClearAlarmHistory
        '
        Me.CheckBox_ClearAlarmHistory.AutoSize = true
        Me.CheckBox_ClearAlarmHistory.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.CheckBox_ClearAlarmHistory.Location = New System.Drawing.Point(12, 44)
        Me.CheckBox_ClearAlarmHistory.Name = "CheckBox_ClearAlarmHistory"
        Me.CheckBox_ClearAlarmHistory.Size = New System.Drawing.Size(593, 30)
        Me.CheckBox_ClearAlarmHistory.TabIndex = 402
        Me.CheckBox_ClearAlarmHistory.Text = "Initialize alarm history after installing VFD firmware."
        Me.CheckBox_ClearAlarmHistory.UseVisualStyleBackColor = true
        '
        'Button_ExecuteUpdate
        '
        Me.Button_ExecuteUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Button_ExecuteUpdate.AutoEllipsis = true
        Me.Button_ExecuteUpdate.Font = New System.Drawing.Font("MS UI Gothic", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_ExecuteUpdate.Location = New System.Drawing.Point(752, 19)
        Me.Button_ExecuteUpdate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button_ExecuteUpdate.Name = "Button_ExecuteUpdate"
        Me.Button_ExecuteUpdate.Size = New System.Drawing.Size(120, 64)
        Me.Button_ExecuteUpdate.TabIndex = 406
        Me.Button_ExecuteUpdate.Text = "Install"
        Me.Button_ExecuteUpdate.UseVisualStyleBackColor = true
        '
        'CheckBox_UpdateLogFile
        '
        Me.CheckBox_UpdateLogFile.AutoSize = true
        Me.CheckBox_UpdateLogFile.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.CheckBox_UpdateLogFile.Location = New System.Drawing.Point(12, 66)
        Me.CheckBox_UpdateLogFile.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CheckBox_UpdateLogFile.Name = "CheckBox_UpdateLogFile"
        Me.CheckBox_UpdateLogFile.Size = New System.Drawing.Size(198, 30)
        Me.CheckBox_UpdateLogFile.TabIndex = 403
        Me.CheckBox_UpdateLogFile.Text = "Install Log File"
        Me.CheckBox_UpdateLogFile.UseVisualStyleBackColor = true
        '
        'CheckBox_ClearParameter
        '
        Me.CheckBox_ClearParameter.AutoSize = true
        Me.CheckBox_ClearParameter.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.CheckBox_ClearParameter.Location = New System.Drawing.Point(12, 21)
        Me.CheckBox_ClearParameter.Name = "CheckBox_ClearParameter"
        Me.CheckBox_ClearParameter.Size = New System.Drawing.Size(750, 30)
        Me.CheckBox_ClearParameter.TabIndex = 401
        Me.CheckBox_ClearParameter.Text = "Initialize all parameter settings value after installing VFD firmware."
        Me.CheckBox_ClearParameter.UseVisualStyleBackColor = true
        '
        'GroupBox_SelectTargetVFD
        '
        Me.GroupBox_SelectTargetVFD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox_SelectTargetVFD.Controls.Add(Me.Button_ClearSelectVfds)
        Me.GroupBox_SelectTargetVFD.Controls.Add(Me.Button_SelectOldVFDs)
        Me.GroupBox_SelectTargetVFD.Controls.Add(Me.Button_SelectAllVFDs)
        Me.GroupBox_SelectTargetVFD.Controls.Add(Me.DataGridView_VFD)
        Me.GroupBox_SelectTargetVFD.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.GroupBox_SelectTargetVFD.ForeColor = System.Drawing.Color.Black
        Me.GroupBox_SelectTargetVFD.Location = New System.Drawing.Point(10, 217)
        Me.GroupBox_SelectTargetVFD.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox_SelectTargetVFD.Name = "GroupBox_SelectTargetVFD"
        Me.GroupBox_SelectTargetVFD.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox_SelectTargetVFD.Size = New System.Drawing.Size(883, 254)
        Me.GroupBox_SelectTargetVFD.TabIndex = 300
        Me.GroupBox_SelectTargetVFD.TabStop = false
        Me.GroupBox_SelectTargetVFD.Text = "Select VFD to Install firmware"
        '
        'Button_ClearSelectVfds
        '
        Me.Button_ClearSelectVfds.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_ClearSelectVfds.Location = New System.Drawing.Point(470, 21)
        Me.Button_ClearSelectVfds.Name = "Button_ClearSelectVfds"
        Me.Button_ClearSelectVfds.Size = New System.Drawing.Size(223, 23)
        Me.Button_ClearSelectVfds.TabIndex = 303
        Me.Button_ClearSelectVfds.Text = "Deselect all VFDs"
        Me.Button_ClearSelectVfds.UseVisualStyleBackColor = true
        '
        'Button_SelectOldVFDs
        '
        Me.Button_SelectOldVFDs.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_SelectOldVFDs.Location = New System.Drawing.Point(241, 21)
        Me.Button_SelectOldVFDs.Name = "Button_SelectOldVFDs"
        Me.Button_SelectOldVFDs.Size = New System.Drawing.Size(223, 23)
        Me.Button_SelectOldVFDs.TabIndex = 302
        Me.Button_SelectOldVFDs.Text = "Select older VFDs."
        Me.Button_SelectOldVFDs.UseVisualStyleBackColor = true
        '
        'Button_SelectAllVFDs
        '
        Me.Button_SelectAllVFDs.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_SelectAllVFDs.Location = New System.Drawing.Point(12, 21)
        Me.Button_SelectAllVFDs.Name = "Button_SelectAllVFDs"
        Me.Button_SelectAllVFDs.Size = New System.Drawing.Size(223, 23)
        Me.Button_SelectAllVFDs.TabIndex = 301
        Me.Button_SelectAllVFDs.Text = "Select all installable VFDs."
        Me.Button_SelectAllVFDs.UseVisualStyleBackColor = true
        '
        'DataGridView_VFD
        '
        Me.DataGridView_VFD.AllowUserToAddRows = false
        Me.DataGridView_VFD.AllowUserToDeleteRows = false
        Me.DataGridView_VFD.AllowUserToResizeRows = false
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        Me.DataGridView_VFD.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView_VFD.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.DataGridView_VFD.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.DataGridView_VFD.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.ScrollBar
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_VFD.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_VFD.ColumnHeadersHeight = 52
        Me.DataGridView_VFD.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView_VFD.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DataGridView_VFD.GridColor = System.Drawing.SystemColors.ControlDarkDark
        Me.DataGridView_VFD.Location = New System.Drawing.Point(12, 50)
        Me.DataGridView_VFD.MultiSelect = false
        Me.DataGridView_VFD.Name = "DataGridView_VFD"
        Me.DataGridView_VFD.RowHeadersVisible = false
        Me.DataGridView_VFD.RowHeadersWidth = 92
        Me.DataGridView_VFD.RowTemplate.Height = 21
        Me.DataGridView_VFD.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_VFD.Size = New System.Drawing.Size(860, 193)
        Me.DataGridView_VFD.TabIndex = 304
        '
        'Button_NetworkScan
        '
        Me.Button_NetworkScan.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_NetworkScan.Location = New System.Drawing.Point(404, 44)
        Me.Button_NetworkScan.Name = "Button_NetworkScan"
        Me.Button_NetworkScan.Size = New System.Drawing.Size(130, 23)
        Me.Button_NetworkScan.TabIndex = 204
        Me.Button_NetworkScan.Text = "Network Scan"
        Me.Button_NetworkScan.UseVisualStyleBackColor = true
        '
        'MenuStrip1
        '
        Me.MenuStrip1.GripMargin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(36, 36)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_File, Me.MenuItem_View, Me.MenuItem_Interface, Me.MenuItem_Help})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(906, 40)
        Me.MenuStrip1.TabIndex = 8
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MenuItem_File
        '
        Me.MenuItem_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_File_Open, Me.ToolStripSeparator4, Me.MenuItem_File_Exit})
        Me.MenuItem_File.Name = "MenuItem_File"
        Me.MenuItem_File.Size = New System.Drawing.Size(72, 36)
        Me.MenuItem_File.Text = "File"
        '
        'MenuItem_File_Open
        '
        Me.MenuItem_File_Open.Image = My.Resources.Resources.FileOpen
        Me.MenuItem_File_Open.Name = "MenuItem_File_Open"
        Me.MenuItem_File_Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.O),System.Windows.Forms.Keys)
        Me.MenuItem_File_Open.Size = New System.Drawing.Size(382, 48)
        Me.MenuItem_File_Open.Text = "Open VFD file"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(379, 6)
        '
        'MenuItem_File_Exit
        '
        Me.MenuItem_File_Exit.Image = My.Resources.Resources.ExitApp
        Me.MenuItem_File_Exit.Name = "MenuItem_File_Exit"
        Me.MenuItem_File_Exit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.X),System.Windows.Forms.Keys)
        Me.MenuItem_File_Exit.Size = New System.Drawing.Size(382, 48)
        Me.MenuItem_File_Exit.Text = "Exit"
        '
        'MenuItem_View
        '
        Me.MenuItem_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_View_Language})
        Me.MenuItem_View.Name = "MenuItem_View"
        Me.MenuItem_View.Size = New System.Drawing.Size(86, 36)
        Me.MenuItem_View.Text = "View"
        '
        'MenuItem_View_Language
        '
        Me.MenuItem_View_Language.Image = My.Resources.Resources.Language
        Me.MenuItem_View_Language.Name = "MenuItem_View_Language"
        Me.MenuItem_View_Language.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.L),System.Windows.Forms.Keys)
        Me.MenuItem_View_Language.Size = New System.Drawing.Size(488, 48)
        Me.MenuItem_View_Language.Text = "Switch Display Language"
        '
        'MenuItem_Interface
        '
        Me.MenuItem_Interface.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_Interface_USB, Me.MenuItem_Interface_Ether, Me.ToolStripSeparator2, Me.MenuItem_Interface_EtherAdapter, Me.MenuItem_Interface_ScanNetwork})
        Me.MenuItem_Interface.Name = "MenuItem_Interface"
        Me.MenuItem_Interface.Size = New System.Drawing.Size(128, 36)
        Me.MenuItem_Interface.Text = "Interface"
        '
        'MenuItem_Interface_USB
        '
        Me.MenuItem_Interface_USB.Image = My.Resources.Resources.USB
        Me.MenuItem_Interface_USB.Name = "MenuItem_Interface_USB"
        Me.MenuItem_Interface_USB.Size = New System.Drawing.Size(406, 48)
        Me.MenuItem_Interface_USB.Text = "USB"
        '
        'MenuItem_Interface_Ether
        '
        Me.MenuItem_Interface_Ether.Image = CType(resources.GetObject("MenuItem_Interface_Ether.Image"),System.Drawing.Image)
        Me.MenuItem_Interface_Ether.Name = "MenuItem_Interface_Ether"
        Me.MenuItem_Interface_Ether.Size = New System.Drawing.Size(406, 48)
        Me.MenuItem_Interface_Ether.Text = "Ethernet"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(403, 6)
        '
        'MenuItem_Interface_EtherAdapter
        '
        Me.MenuItem_Interface_EtherAdapter.Image = My.Resources.Resources.LAN
        Me.MenuItem_Interface_EtherAdapter.Name = "MenuItem_Interface_EtherAdapter"
        Me.MenuItem_Interface_EtherAdapter.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.E),System.Windows.Forms.Keys)
        Me.MenuItem_Interface_EtherAdapter.Size = New System.Drawing.Size(406, 48)
        Me.MenuItem_Interface_EtherAdapter.Text = "Ethernet Adapter"
        '
        'MenuItem_Interface_ScanNetwork
        '
        Me.MenuItem_Interface_ScanNetwork.Image = My.Resources.Resources.Search
        Me.MenuItem_Interface_ScanNetwork.Name = "MenuItem_Interface_ScanNetwork"
        Me.MenuItem_Interface_ScanNetwork.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.S),System.Windows.Forms.Keys)
        Me.MenuItem_Interface_ScanNetwork.Size = New System.Drawing.Size(406, 48)
        Me.MenuItem_Interface_ScanNetwork.Text = "Scan Network"
        '
        'MenuItem_Help
        '
        Me.MenuItem_Help.BackColor = System.Drawing.SystemColors.Control
        Me.MenuItem_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_Help_eManual, Me.MenuItem_Help_About})
        Me.MenuItem_Help.Name = "MenuItem_Help"
        Me.MenuItem_Help.Size = New System.Drawing.Size(85, 36)
        Me.MenuItem_Help.Text = "Help"
        '
        'MenuItem_Help_eManual
        '
        Me.MenuItem_Help_eManual.Image = My.Resources.Resources.About
        Me.MenuItem_Help_eManual.Name = "MenuItem_Help_eManual"
        Me.MenuItem_Help_eManual.Size = New System.Drawing.Size(506, 48)
        Me.MenuItem_Help_eManual.Text = "Firmware Update Tool Help"
        '
        'MenuItem_Help_About
        '
        Me.MenuItem_Help_About.Name = "MenuItem_Help_About"
        Me.MenuItem_Help_About.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or  System.Windows.Forms.Keys.A),System.Windows.Forms.Keys)
        Me.MenuItem_Help_About.Size = New System.Drawing.Size(506, 48)
        Me.MenuItem_Help_About.Text = "About..."
        '
        'Timer_DelayUsb
        '
        Me.Timer_DelayUsb.Interval = 1000
        '
        'GroupBox_SelectInterface
        '
        Me.GroupBox_SelectInterface.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label1)
        Me.GroupBox_SelectInterface.Controls.Add(Me.TBox_AdapterName)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label_AdapterName)
        Me.GroupBox_SelectInterface.Controls.Add(Me.TBox_IP_Addr1)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label_HostAddress)
        Me.GroupBox_SelectInterface.Controls.Add(Me.TBox_IP_Addr4)
        Me.GroupBox_SelectInterface.Controls.Add(Me.TBox_IP_Addr3)
        Me.GroupBox_SelectInterface.Controls.Add(Me.TBox_IP_Addr2)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Button_EtherAdapter)
        Me.GroupBox_SelectInterface.Controls.Add(Me.PBox_Ethernet)
        Me.GroupBox_SelectInterface.Controls.Add(Me.PBox_USB)
        Me.GroupBox_SelectInterface.Controls.Add(Me.RBtn_Ethernet)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Button_NetworkScan)
        Me.GroupBox_SelectInterface.Controls.Add(Me.RBtn_USB)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label_dot3)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label_dot2)
        Me.GroupBox_SelectInterface.Controls.Add(Me.Label_dot1)
        Me.GroupBox_SelectInterface.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.GroupBox_SelectInterface.Location = New System.Drawing.Point(10, 133)
        Me.GroupBox_SelectInterface.Name = "GroupBox_SelectInterface"
        Me.GroupBox_SelectInterface.Size = New System.Drawing.Size(883, 77)
        Me.GroupBox_SelectInterface.TabIndex = 200
        Me.GroupBox_SelectInterface.TabStop = false
        Me.GroupBox_SelectInterface.Text = "Select Interface"
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(205, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(2, 60)
        Me.Label1.TabIndex = 311
        '
        'TBox_AdapterName
        '
        Me.TBox_AdapterName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TBox_AdapterName.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_AdapterName.Location = New System.Drawing.Point(649, 17)
        Me.TBox_AdapterName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_AdapterName.Name = "TBox_AdapterName"
        Me.TBox_AdapterName.ReadOnly = true
        Me.TBox_AdapterName.Size = New System.Drawing.Size(223, 33)
        Me.TBox_AdapterName.TabIndex = 303
        Me.TBox_AdapterName.TabStop = false
        '
        'Label_AdapterName
        '
        Me.Label_AdapterName.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_AdapterName.Location = New System.Drawing.Point(544, 20)
        Me.Label_AdapterName.Name = "Label_AdapterName"
        Me.Label_AdapterName.Size = New System.Drawing.Size(99, 20)
        Me.Label_AdapterName.TabIndex = 310
        Me.Label_AdapterName.Text = "Adapter name"
        Me.Label_AdapterName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TBox_IP_Addr1
        '
        Me.TBox_IP_Addr1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_IP_Addr1.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TBox_IP_Addr1.Location = New System.Drawing.Point(649, 47)
        Me.TBox_IP_Addr1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_IP_Addr1.MaxLength = 3
        Me.TBox_IP_Addr1.Name = "TBox_IP_Addr1"
        Me.TBox_IP_Addr1.ReadOnly = true
        Me.TBox_IP_Addr1.Size = New System.Drawing.Size(35, 33)
        Me.TBox_IP_Addr1.TabIndex = 206
        Me.TBox_IP_Addr1.TabStop = false
        Me.TBox_IP_Addr1.Text = "255"
        Me.TBox_IP_Addr1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_HostAddress
        '
        Me.Label_HostAddress.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Label_HostAddress.Location = New System.Drawing.Point(544, 49)
        Me.Label_HostAddress.Name = "Label_HostAddress"
        Me.Label_HostAddress.Size = New System.Drawing.Size(99, 20)
        Me.Label_HostAddress.TabIndex = 309
        Me.Label_HostAddress.Text = "Search address"
        Me.Label_HostAddress.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TBox_IP_Addr4
        '
        Me.TBox_IP_Addr4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_IP_Addr4.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TBox_IP_Addr4.Location = New System.Drawing.Point(835, 47)
        Me.TBox_IP_Addr4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_IP_Addr4.MaxLength = 3
        Me.TBox_IP_Addr4.Name = "TBox_IP_Addr4"
        Me.TBox_IP_Addr4.ReadOnly = true
        Me.TBox_IP_Addr4.Size = New System.Drawing.Size(35, 33)
        Me.TBox_IP_Addr4.TabIndex = 209
        Me.TBox_IP_Addr4.TabStop = false
        Me.TBox_IP_Addr4.Text = "255"
        Me.TBox_IP_Addr4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TBox_IP_Addr3
        '
        Me.TBox_IP_Addr3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_IP_Addr3.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TBox_IP_Addr3.Location = New System.Drawing.Point(773, 47)
        Me.TBox_IP_Addr3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_IP_Addr3.MaxLength = 3
        Me.TBox_IP_Addr3.Name = "TBox_IP_Addr3"
        Me.TBox_IP_Addr3.ReadOnly = true
        Me.TBox_IP_Addr3.Size = New System.Drawing.Size(35, 33)
        Me.TBox_IP_Addr3.TabIndex = 208
        Me.TBox_IP_Addr3.TabStop = false
        Me.TBox_IP_Addr3.Text = "255"
        Me.TBox_IP_Addr3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TBox_IP_Addr2
        '
        Me.TBox_IP_Addr2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.TBox_IP_Addr2.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TBox_IP_Addr2.Location = New System.Drawing.Point(711, 47)
        Me.TBox_IP_Addr2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TBox_IP_Addr2.MaxLength = 3
        Me.TBox_IP_Addr2.Name = "TBox_IP_Addr2"
        Me.TBox_IP_Addr2.ReadOnly = true
        Me.TBox_IP_Addr2.Size = New System.Drawing.Size(35, 33)
        Me.TBox_IP_Addr2.TabIndex = 207
        Me.TBox_IP_Addr2.TabStop = false
        Me.TBox_IP_Addr2.Text = "255"
        Me.TBox_IP_Addr2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Button_EtherAdapter
        '
        Me.Button_EtherAdapter.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Button_EtherAdapter.Location = New System.Drawing.Point(404, 15)
        Me.Button_EtherAdapter.Name = "Button_EtherAdapter"
        Me.Button_EtherAdapter.Size = New System.Drawing.Size(130, 23)
        Me.Button_EtherAdapter.TabIndex = 203
        Me.Button_EtherAdapter.Text = "EtherAdapter"
        Me.Button_EtherAdapter.UseVisualStyleBackColor = true
        '
        'PBox_Ethernet
        '
        Me.PBox_Ethernet.Image = My.Resources.Resources.Ether_Connect
        Me.PBox_Ethernet.Location = New System.Drawing.Point(296, 20)
        Me.PBox_Ethernet.Name = "PBox_Ethernet"
        Me.PBox_Ethernet.Size = New System.Drawing.Size(100, 45)
        Me.PBox_Ethernet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PBox_Ethernet.TabIndex = 3
        Me.PBox_Ethernet.TabStop = false
        '
        'PBox_USB
        '
        Me.PBox_USB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PBox_USB.Image = My.Resources.Resources.USB_Connect
        Me.PBox_USB.Location = New System.Drawing.Point(63, 20)
        Me.PBox_USB.Name = "PBox_USB"
        Me.PBox_USB.Size = New System.Drawing.Size(100, 45)
        Me.PBox_USB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PBox_USB.TabIndex = 2
        Me.PBox_USB.TabStop = false
        '
        'RBtn_Ethernet
        '
        Me.RBtn_Ethernet.AutoCheck = false
        Me.RBtn_Ethernet.AutoSize = true
        Me.RBtn_Ethernet.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.RBtn_Ethernet.Location = New System.Drawing.Point(220, 36)
        Me.RBtn_Ethernet.Name = "RBtn_Ethernet"
        Me.RBtn_Ethernet.Size = New System.Drawing.Size(137, 30)
        Me.RBtn_Ethernet.TabIndex = 202
        Me.RBtn_Ethernet.TabStop = true
        Me.RBtn_Ethernet.Text = "Ethernet"
        Me.RBtn_Ethernet.UseVisualStyleBackColor = true
        '
        'RBtn_USB
        '
        Me.RBtn_USB.AutoCheck = false
        Me.RBtn_USB.AutoSize = true
        Me.RBtn_USB.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.RBtn_USB.Location = New System.Drawing.Point(12, 36)
        Me.RBtn_USB.Name = "RBtn_USB"
        Me.RBtn_USB.Size = New System.Drawing.Size(93, 30)
        Me.RBtn_USB.TabIndex = 201
        Me.RBtn_USB.TabStop = true
        Me.RBtn_USB.Text = "USB"
        Me.RBtn_USB.UseVisualStyleBackColor = true
        '
        'Label_dot3
        '
        Me.Label_dot3.AutoSize = true
        Me.Label_dot3.Location = New System.Drawing.Point(816, 50)
        Me.Label_dot3.Name = "Label_dot3"
        Me.Label_dot3.Size = New System.Drawing.Size(18, 26)
        Me.Label_dot3.TabIndex = 308
        Me.Label_dot3.Text = "."
        '
        'Label_dot2
        '
        Me.Label_dot2.AutoSize = true
        Me.Label_dot2.Location = New System.Drawing.Point(754, 50)
        Me.Label_dot2.Name = "Label_dot2"
        Me.Label_dot2.Size = New System.Drawing.Size(18, 26)
        Me.Label_dot2.TabIndex = 306
        Me.Label_dot2.Text = "."
        '
        'Label_dot1
        '
        Me.Label_dot1.AutoSize = true
        Me.Label_dot1.Location = New System.Drawing.Point(692, 50)
        Me.Label_dot1.Name = "Label_dot1"
        Me.Label_dot1.Size = New System.Drawing.Size(18, 26)
        Me.Label_dot1.TabIndex = 305
        Me.Label_dot1.Text = "."
        '
        'Form_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(17!, 33!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(906, 585)
        Me.Controls.Add(Me.GroupBox_SelectInterface)
        Me.Controls.Add(Me.GroupBox_SelectTargetVFD)
        Me.Controls.Add(Me.GroupBox_ExecuteInstall)
        Me.Controls.Add(Me.GroupBox_SelectFirmware)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.KeyPreview = true
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form_Main"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VFD Firmware Update Tool"
        Me.GroupBox_SelectFirmware.ResumeLayout(false)
        Me.GroupBox_SelectFirmware.PerformLayout
        Me.GroupBox_ExecuteInstall.ResumeLayout(false)
        Me.GroupBox_ExecuteInstall.PerformLayout
        Me.GroupBox_SelectTargetVFD.ResumeLayout(false)
        CType(Me.DataGridView_VFD,System.ComponentModel.ISupportInitialize).EndInit
        Me.MenuStrip1.ResumeLayout(false)
        Me.MenuStrip1.PerformLayout
        Me.GroupBox_SelectInterface.ResumeLayout(false)
        Me.GroupBox_SelectInterface.PerformLayout
        CType(Me.PBox_Ethernet,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.PBox_USB,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

End Class
