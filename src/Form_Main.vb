' Main window of a firmware update tool for VFDs: it builds and lays out the form, restores saved
' settings, applies the loaded language text, and switches the UI between USB and Ethernet
' interfaces. _eInstallFlag and _bUsbBusy are shared guards; closing and changing language are
' refused unless the install state is Wait and USB is idle. For USB, driver setup is deferred to
' Timer_DelayUsb, whose single tick creates the device manager that Closing later disposes. A
' hidden key-and-message combination in WndProc toggles a forced update mode that is shown in the
' title bar.
Imports System.ComponentModel

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True, Feature:="namespace 'VFD_Update_Tool2.Form_Main':+rename")> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form_Main
    Inherits System.Windows.Forms.Form

    Private Const DEFAULT_ETHERNET_TIMEOUT As Integer = 1
    Private Const DEFAULT_ETHERNET_RESET_WAITTIME As Integer = 5
    Private Const WAITTIME_BOOT_START_M As Integer = 1
    Private Const WAITTIME_INV_START_M As Integer = 1
    Private Const WAITTIME_PR_ALM_CLR_M As Integer = 1
    ''' <summary>
    ''' Pixel gap used for the left edge, the top edge below the menu strip, and between each pair
    ''' of stacked group boxes, both in New and in SizeChanged.
    ''' </summary>
    Private Const X_MARGIN As Integer = 10
    Private Const Y_MARGIN As Integer = 10

    ''' <summary>
    ''' Set to this form's window handle in New, right after settings are loaded, and public so
    ''' other code can reach the main window.
    ''' </summary>
    Public gpHandle As IntPtr

    Private _lstVfdInfo As New SortableBindingList(Of Class_VfdInfo)
    Private _tVfdFile As Class_VfdInfo.VfdFile_t
    Private _tEthernetAdapter As New Class_EthernetAdapter
    Private _FormLang As Form_Language
    Private _FormEtherAdapter As Form_EtherAdapter
    Private _FormSearchNode As Form_SearchNode
    Private _Form_VersionInfo As Form_VersionInfo
    Private _cDevManager As Class_UsbDeviceManager
    Private _sApplicationName As String
    ''' <summary>
    ''' Together with _bUsbBusy this blocks closing the form and changing language; both are allowed
    ''' only when the value is InstallStatus_e.Wait and _bUsbBusy is False.
    ''' </summary>
    Private _eInstallFlag As InstallStatus_e
    ''' <summary>
    ''' Toggled only by WndProc; the title bar text is changed at the same time so the user can see
    ''' which mode is active.
    ''' </summary>
    Private _bForceProgramMode As Boolean
    Private _bUsbBusy As Boolean

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' The toggle happens only when message &HA6 arrives while Shift, Ctrl and Alt are all
            ' held; any other combination falls through unchanged.
            Case (&HA6S)
                If (Control.ModifierKeys = (Keys.Shift Or Keys.Control Or Keys.Alt)) Then   ' shift + CTRL + ALT
                    Select Case _bForceProgramMode
                        Case True
                            _bForceProgramMode = False
                            Text = _sApplicationName
                        Case False
                            _bForceProgramMode = True
                            Text = _sApplicationName & "  (Forced update mode)"
                    End Select
                End If

        End Select
        ' Every message, including the one that toggles the mode, is still passed on to the base
        ' form so normal window handling keeps working.
        MyBase.WndProc(m)
    End Sub

    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' During an install or USB activity the close is cancelled silently, without asking the
        ' user.
        If (_eInstallFlag <> InstallStatus_e.Wait) _
            Or (_bUsbBusy = True) Then

            e.Cancel = True
            Return

        End If


        ' The MessageBox defaults to Button2 (No), so pressing Enter keeps the application open.
        Using New Class_MsgBox(Me)
            If MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_02", ""), _
                               GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_02", ""), _
                               MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Exclamation, _
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                ' Settings are saved before anything is disposed, so the values still come from
                ' live controls.
                SaveRegistrySettings()

                ' _cDevManager is Nothing if the form closes before Timer_DelayUsb has ticked or
                ' while Ethernet is selected, so it is disposed only when it exists.
                If _cDevManager IsNot Nothing Then
                    _cDevManager.Dispose()
                    _cDevManager = Nothing
                End If

                _FormLang.Dispose()
                _FormEtherAdapter.Dispose()

            Else
                e.Cancel = True

            End If
        End Using
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_File_Exit.Click
        Me.Close()
    End Sub

    Public Sub New()
        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)

        ' If the stored flag is true, the splash is shown for 2 s; otherwise it is skipped once
        ' and the flag is written back as true. The language change stores False before
        ' restarting, so the restart skips the splash and the next normal start shows it again.
        If Convert.ToBoolean(cRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "SplashScreen")) Then
            Using cSplashScreen As New Form_SplashScreen
                cSplashScreen.Show()
                SleepDoEvents(2000)
                cSplashScreen.Hide()
            End Using
        Else
            cRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "SplashScreen", Convert.ToUInt32(True))
        End If

        ' Settings are loaded before the checks below, which then fill in a default log path and
        ' clear a firmware path whose file no longer exists.
        LoadRegistrySettings()

        _eInstallFlag = InstallStatus_e.[Wait]
        _bForceProgramMode = False
        _bUsbBusy = False
        _lstVfdInfo.Clear()

        gpHandle = Handle

        Dim stVersion() As String = Application.ProductVersion.Split(CChar("."))
        _sApplicationName = My.Resources.IDS_APP_NAME & _
                            "  ver. " & _
                            stVersion(0) & _
                            "." & _
                            Format(Val(stVersion(1)), "00") & _
                            " (build " & _
                            stVersion(2) & _
                            ")"
        Text = _sApplicationName

        SetMenustripLanguage(MenuStrip1.Items, gastLanguageData.astMenuItemMessage)
        SetControlLanguage(Me.Controls, gastLanguageData.astMainWindow)

        ' The child dialogs are created after SetMenustripLanguage so each receives its menu
        ' item's translated text.
        _FormLang = New Form_Language(MenuItem_View_Language.Text, gastLanguageData)
        _FormEtherAdapter = New Form_EtherAdapter(MenuItem_Interface_EtherAdapter.Text, gastLanguageData)
        _FormSearchNode = New Form_SearchNode(MenuItem_Interface_ScanNetwork.Text, gastLanguageData)
        _Form_VersionInfo = New Form_VersionInfo(MenuItem_Help_About.Text, gastLanguageData)

        Dim nWorkerThreads As Integer
        Dim nCompletionPortThreads As Integer
        System.Threading.ThreadPool.GetMinThreads(nWorkerThreads, nCompletionPortThreads)
        ' Raises the minimum worker thread count to 16, so the pool can start up to 16 workers at
        ' once without its gradual thread injection; the completion port minimum keeps the value
        ' just read.
        System.Threading.ThreadPool.SetMinThreads(16, nCompletionPortThreads)

        If TBox_InstallLog.Text.Length = 0 Then
            TBox_InstallLog.Text = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\VfdLog.csv"
        End If
        If (IO.File.Exists(TBox_Firmware.Text) = False) Then
            TBox_Firmware.Text = ""
        End If

        TBox_Model.Text = ""
        TBox_Version.Text = ""
        TBox_Version1.Text = ""
        TBox_Version2.Text = ""
        TBox_Version3.Text = ""
        TBox_Version4.Text = ""

        ' The read button starts enabled only if the firmware file from the saved path still
        ' exists; every install-related button stays disabled until VFDs and a file are loaded.
        Button_ReadVfdFile.Enabled = IO.File.Exists(TBox_Firmware.Text)
        Button_ExecuteUpdate.Enabled = False
        Button_SelectAllVFDs.Enabled = False
        Button_SelectOldVFDs.Enabled = False
        Button_ClearSelectVfds.Enabled = False

        Timer_DelayUsb.Enabled = False
        ' USB driver setup waits 0.5 s after the form is built; see Timer_DelayUsb_Tick.
        Timer_DelayUsb.Interval = 500  ' 0.5 Seconds
        PBar_File.Visible = False

        UpdateEthernetAdapter(_tEthernetAdapter)

        DataGridView_VFD.AutoGenerateColumns = False
        DataGridView_VFD.EnableHeadersVisualStyles = False

        CreateDataGridViewItem()

        ' Only admin mode shows the four extra version fields, so the firmware group is 98 px tall
        ' there instead of 75; the other three groups keep the same sizes.
        Select Case geInstallerMode
            Case Class_VfdInfo.ApplicationMode_e.AdminMode

                Label_Version1.Visible = True
                Label_Version2.Visible = True
                Label_Version3.Visible = True
                Label_Version4.Visible = True
                TBox_Version1.Visible = True
                TBox_Version2.Visible = True
                TBox_Version3.Visible = True
                TBox_Version4.Visible = True

                GroupBox_SelectFirmware.Size = New System.Drawing.Size(883, 98)
                GroupBox_SelectInterface.Size = New System.Drawing.Size(883, 77)
                GroupBox_SelectTargetVFD.Size = New System.Drawing.Size(883, 254)
                GroupBox_ExecuteInstall.Size = New System.Drawing.Size(883, 94)

            Case Else

                Label_Version1.Visible = False
                Label_Version2.Visible = False
                Label_Version3.Visible = False
                Label_Version4.Visible = False
                TBox_Version1.Visible = False
                TBox_Version2.Visible = False
                TBox_Version3.Visible = False
                TBox_Version4.Visible = False

                GroupBox_SelectFirmware.Size = New System.Drawing.Size(883, 75)
                GroupBox_SelectInterface.Size = New System.Drawing.Size(883, 77)
                GroupBox_SelectTargetVFD.Size = New System.Drawing.Size(883, 254)
                GroupBox_ExecuteInstall.Size = New System.Drawing.Size(883, 94)

        End Select

        ' Stacks the four groups top to bottom, each placed Y_MARGIN below the previous one.
        GroupBox_SelectFirmware.Location = New System.Drawing.Point(X_MARGIN, Y_MARGIN + MenuStrip1.Height)
        GroupBox_SelectInterface.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectFirmware.Location.Y + GroupBox_SelectFirmware.Size.Height + Y_MARGIN)
        GroupBox_SelectTargetVFD.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectInterface.Location.Y + GroupBox_SelectInterface.Size.Height + Y_MARGIN)
        GroupBox_ExecuteInstall.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectTargetVFD.Location.Y + GroupBox_SelectTargetVFD.Size.Height + Y_MARGIN)

        ' Width is 2 × 10 + 883 = 903. The extra 40 covers the top margin and the three gaps, plus
        ' 10 for the bottom. With a 24 px menu in non-admin mode the height is 50 + 24 + 75 + 77 +
        ' 254 + 94 = 574.
        ClientSize = New System.Drawing.Size(2 * X_MARGIN + GroupBox_SelectFirmware.Size.Width, 40 + 10 + MenuStrip1.Height + GroupBox_SelectFirmware.Size.Height + GroupBox_SelectInterface.Size.Height + GroupBox_SelectTargetVFD.Size.Height + GroupBox_ExecuteInstall.Size.Height)
        MinimumSize = New System.Drawing.Size(922, 613)

        ' The radio button state from the settings decides the startup interface; only USB starts
        ' the delayed driver setup.
        If RBtn_Ethernet.Checked = True Then
            Change_Interface_Ethernet()
        Else
            Change_Interface_USB()
            Timer_DelayUsb.Start()
        End If

        MenuStrip1.RenderMode = ToolStripRenderMode.Professional
        MenuStrip1.Renderer = New MyToolStripRenderer()

    End Sub

    Private Sub Form_Main_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        ' SizeChanged also fires while New sets ClientSize before the form is shown; returning
        ' here keeps that constructor layout. A zero size after minimizing is ignored as well.
        If (Me.Visible = False) Then Return
        If (ClientSize.Width <= 0) Then Return
        If (ClientSize.Height <= 0) Then Return

        Dim nClientWidth As Integer = ClientSize.Width
        Dim nClientHeight As Integer = ClientSize.Height

        ' Only the target VFD group stretches, taking all height the other groups do not use.
        ' Example: client height 700, menu 24, non-admin gives 700 − (50 + 24 + 75 + 77 + 94) =
        ' 380.
        GroupBox_SelectTargetVFD.Height = nClientHeight - (40 + 10 + MenuStrip1.Height + GroupBox_SelectFirmware.Size.Height + GroupBox_SelectInterface.Size.Height + GroupBox_ExecuteInstall.Size.Height)
        ' The groups are restacked after the height change, so the execute group follows the
        ' bottom of the resized target group.
        GroupBox_SelectFirmware.Location = New System.Drawing.Point(X_MARGIN, Y_MARGIN + MenuStrip1.Height)
        GroupBox_SelectInterface.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectFirmware.Location.Y + GroupBox_SelectFirmware.Size.Height + Y_MARGIN)
        GroupBox_SelectTargetVFD.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectInterface.Location.Y + GroupBox_SelectInterface.Size.Height + Y_MARGIN)
        GroupBox_ExecuteInstall.Location = New System.Drawing.Point(X_MARGIN, GroupBox_SelectTargetVFD.Location.Y + GroupBox_SelectTargetVFD.Size.Height + Y_MARGIN)

    End Sub

    Private Sub Timer_DelayUsb_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer_DelayUsb.Tick

        ' Initialize the USB driver
        Timer_DelayUsb.Stop()

        Dim fnAttachCallback As D_USER_ATTACH_CALLBACK = AddressOf UserDeviceAttach
        Dim fnDetachCallback As D_USER_DETACH_CALLBACK = AddressOf UserDeviceDetach
        ' No power-change callback is registered; only attach and detach are handled.
        Dim fnPowerCallback As D_USER_POWER_CHANGE_CALLBCAK = Nothing
        _cDevManager = New Class_UsbDeviceManager(fnAttachCallback, _
                                                  fnDetachCallback, _
                                                  fnPowerCallback, _
                                                  CUShort(&H6D3), _
                                                  CUShort(&H1E60), _
                                                  "EZSocketInv", _
                                                  "<WINDRIVER_LICENSE_KEY>")

    End Sub

    Private Sub MenuItem_File_Open_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_SelectFirmware.Click, MenuItem_File_Open.Click
        Dim sFilename As String = GetFilenameDialog(DialogType.FileOpen, _
                                                    My.Resources.IDS_DLG_EXT_BIN, _
                                                    My.Resources.IDS_DLG_FILTER_BIN, _
                                                    TBox_Firmware.Text, _
                                                    "")

        ' An empty name means the dialog was cancelled, and the current file and its displayed
        ' details are left unchanged.
        If sFilename.Length > 0 Then
            TBox_Firmware.Text = sFilename
            ' Moves the caret to the end so the file name, not the start of a long path, is
            ' visible.
            TBox_Firmware.Select(TBox_Firmware.Text.Length, 0)
            TBox_Model.Text = ""
            TBox_Version.Text = ""
            TBox_Version1.Text = ""
            TBox_Version2.Text = ""
            TBox_Version3.Text = ""
            TBox_Version4.Text = ""
            ' Model and version details belong to the previous file, so they are cleared and
            ' updating stays disabled until the new file is read.
            Button_ExecuteUpdate.Enabled = False
        End If

    End Sub

    Private Sub MenuItem_View_Language_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuItem_View_Language.Click

        ' Uses the same busy guard as closing, because a language change restarts the application.
        If (_eInstallFlag <> InstallStatus_e.Wait) _
            Or (_bUsbBusy = True) Then

            Return

        End If

        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        With _FormLang
            Dim drDlgRslt As DialogResult = .ShowDialog(Me)
            If drDlgRslt = DialogResult.OK Then
                cRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "LanguageFileName", .LanguageFileName)
                cRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "SplashScreen", Convert.ToUInt32(False))
                SaveRegistrySettings()
                ' The new language is applied by restarting, after the language file name and
                ' settings have been written to the registry.
                Application.Restart()
            End If
        End With

    End Sub

    Private Sub Change_Interface_USB()

        ' Keeps the menu check marks, radio buttons and picture box borders in step with each
        ' other, and disables the Ethernet-only adapter, scan and IP address controls.
        MenuItem_Interface_USB.Checked = True
        MenuItem_Interface_Ether.Checked = False
        MenuItem_Interface_EtherAdapter.Enabled = False
        MenuItem_Interface_ScanNetwork.Enabled = False
        ' Clearing parameters is enabled when USB is selected.
        CheckBox_ClearParameter.Enabled = True
        Button_EtherAdapter.Enabled = False
        Button_NetworkScan.Enabled = False
        TBox_AdapterName.Enabled = False

        PBox_USB.BorderStyle = BorderStyle.FixedSingle
        PBox_USB.Image = My.Resources.USB_Connect2
        PBox_Ethernet.BorderStyle = BorderStyle.None
        PBox_Ethernet.Image = My.Resources.Ether_Connect

        Label_AdapterName.Enabled = False
        Label_HostAddress.Enabled = False
        TBox_IP_Addr1.Enabled = False
        TBox_IP_Addr2.Enabled = False
        TBox_IP_Addr3.Enabled = False
        TBox_IP_Addr4.Enabled = False

        RBtn_USB.Checked = True
        RBtn_Ethernet.Checked = False

        ' ColumnIndex_e follows the order in which the grid columns are created. The USB location
        ' is shown for USB and the IP address is hidden.
        With DataGridView_VFD
            .Columns.Item(ColumnIndex_e.IpAddress).Visible = False
            .Columns.Item(ColumnIndex_e.UsbLocation).Visible = True
            ' The Version1 to Version4 columns are shown only in admin mode.
            Select Case geInstallerMode
                Case Class_VfdInfo.ApplicationMode_e.AdminMode
                    .Columns.Item(ColumnIndex_e.Version1).Visible = True
                    .Columns.Item(ColumnIndex_e.Version2).Visible = True
                    .Columns.Item(ColumnIndex_e.Version3).Visible = True
                    .Columns.Item(ColumnIndex_e.Version4).Visible = True

                Case Else
                    .Columns.Item(ColumnIndex_e.Version1).Visible = False
                    .Columns.Item(ColumnIndex_e.Version2).Visible = False
                    .Columns.Item(ColumnIndex_e.Version3).Visible = False
                    .Columns.Item(ColumnIndex_e.Version4).Visible = False

            End Select
        End With

    End Sub
End Class
