Option Compare Text


Partial Public Class Form_Main

#Region "Ethernet&USB Change"
    ''==============================================================================
    ''' <summary>
    ''' Usb経由でアクセスするデバイスを追加するか、Ethernet経由のアクセスに切替えます.
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks>USB経由でアクセスするデバイスを接続可能にします. RadioButton, MenuUtemでdouble main switchを実装するためのイベントです.</remarks>
    Private Sub Interface_USB_Click(sender As System.Object, _
                                    e As System.EventArgs) Handles MenuItem_Interface_USB.Click, RBtn_USB.Click, PBox_USB.Click
        ' Mono's RadioButton flips Checked on a click even with AutoCheck off; Windows' does not.
        If sender Is RBtn_USB AndAlso RBtn_USB.Checked = RBtn_Ethernet.Checked Then RBtn_USB.Checked = Not RBtn_USB.Checked
        ' The switch is ignored in three cases: USB is already the active interface, an update is
        ' not in the Wait state, or a USB attach or detach callback is running. The third case is
        ' tracked by _bUsbBusy, which UserDeviceAttach and UserDeviceDetach hold true for the
        ' whole of their GUI callback.
        If ((RBtn_USB.Checked = True) Or _
            (_eInstallFlag <> InstallStatus_e.Wait) Or _
            (_bUsbBusy = True)) Then
            Exit Sub
        End If

        ' Class_MsgBox brings this form to the front before the confirmation box opens and
        ' activates it again when the Using block ends, on both the Yes and the No path.
        Using New Class_MsgBox(Me)
            '切替を促すメッセージ
            If (MessageBox.Show(GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_03", ""), _
                                GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_03", ""), _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then

                ' The Ethernet drive list is emptied and the grid rebuilt before the USB manager
                ' exists. Drives reported by the attach callback therefore start from an empty
                ' _lstVfdInfo.
                _lstVfdInfo.Clear()
                CreateDataGridViewItem()
                ' Change_Interface_USB is called before the manager is created. UserDeviceAttach
                ' and UserDeviceDetach return at once while RBtn_Ethernet is checked, so the radio
                ' buttons have to reflect USB first.
                Change_Interface_USB()
                ' These two delegates are handed to Class_UsbDeviceManager. They route device
                ' arrival and removal to UserDeviceAttach and UserDeviceDetach, which marshal the
                ' work onto the form's thread.
                Dim pAttachCallback As New D_USER_ATTACH_CALLBACK(AddressOf UserDeviceAttach)
                Dim pDetachCallback As New D_USER_DETACH_CALLBACK(AddressOf UserDeviceDetach)
                ' A new manager is built on every switch to USB. Interface_Ethernet_Click disposes
                ' it and sets _cDevManager to Nothing, so only one instance is held at a time.
                _cDevManager = New Class_UsbDeviceManager(pAttachCallback, _
                                                          pDetachCallback, _
                                                          Nothing, _
                                                          1747, _
                                                          7776, _
                                                          "EZSocketInv", _
                                                          "WINDRIVER_LICENSE_PLACEHOLDER")
            Else
                ' Answering No leaves the list, the grid and the interface selection exactly as
                ' they were.
                Exit Sub
            End If
        End Using

    End Sub

    ''==============================================================================
    ''' <summary>
    ''' USB経由のアクセスを停止します
    ''' </summary>
    Private Sub Change_Interface_Ethernet()
        ' The menu items, radio buttons, pictures and grid columns are all set to the Ethernet
        ' state here. Setting RBtn_Ethernet.Checked in code does not raise its Click event, so the
        ' confirmation dialog is not shown again.
        MenuItem_Interface_USB.Checked = False
        MenuItem_Interface_Ether.Checked = True

        'ユーザーモード時のメニューアイテムEnable設定
        MenuItem_Interface_EtherAdapter.Enabled = True
        ' Adapter selection and network scan only apply to Ethernet, so they are enabled only by
        ' this method.
        MenuItem_Interface_ScanNetwork.Enabled = True

        '共有部アイテムEnable設定
        CheckBox_ClearParameter.Enabled = True
        Button_EtherAdapter.Enabled = True
        Button_NetworkScan.Enabled = True
        TBox_AdapterName.Enabled = True

        '画像、チェックボックス、ラジオボタン
        PBox_USB.BorderStyle = BorderStyle.None
        ' The active interface is marked by the border: after this block the Ethernet picture has
        ' FixedSingle and the USB picture has none.
        PBox_USB.Image = My.Resources.USB_Connect
        PBox_Ethernet.BorderStyle = BorderStyle.FixedSingle
        PBox_Ethernet.Image = My.Resources.Ether_Connect2
        Label_AdapterName.Enabled = True
        Label_HostAddress.Enabled = True
        TBox_IP_Addr1.Enabled = True
        TBox_IP_Addr2.Enabled = True
        TBox_IP_Addr3.Enabled = True
        TBox_IP_Addr4.Enabled = True
        RBtn_USB.Checked = False
        RBtn_Ethernet.Checked = True

        'DataGridView更新
        With DataGridView_VFD
            ' Ethernet rows are identified by IP address, so that column is shown and the USB
            ' location column hidden.
            .Columns(ColumnIndex_e.IpAddress).Visible = True
            .Columns(ColumnIndex_e.UsbLocation).Visible = False
            ' The four detailed version columns are visible only when the installer mode is
            ' AdminMode. NormalMode, or any other mode, hides them.
            If Class_Main.geInstallerMode = Class_VfdInfo.ApplicationMode_e.AdminMode Then
                .Columns(ColumnIndex_e.Version1).Visible = True
                .Columns(ColumnIndex_e.Version2).Visible = True
                .Columns(ColumnIndex_e.Version3).Visible = True
                .Columns(ColumnIndex_e.Version4).Visible = True
            Else
                .Columns(ColumnIndex_e.Version1).Visible = False
                .Columns(ColumnIndex_e.Version2).Visible = False
                .Columns(ColumnIndex_e.Version3).Visible = False
                .Columns(ColumnIndex_e.Version4).Visible = False
            End If
        End With

    End Sub

    ''==============================================================================
    ''' <summary>
    ''' Ethernet経由でアクセスするデバイスを操作するように変更します.
    ''' </summary>
    ''' <param name="sender">イベント発生オブジェクト</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks>Ethernet経由でアクセスするデバイスを接続可能にします. RadioButton, MenuUtemでdouble main switchを実装するためのイベントです.</remarks>
    Private Sub Interface_Ethernet_Click(sender As System.Object, _
                                         e As System.EventArgs) Handles MenuItem_Interface_Ether.Click, RBtn_Ethernet.Click, PBox_Ethernet.Click
        ' Mono's RadioButton flips Checked on a click even with AutoCheck off; Windows' does not.
        If sender Is RBtn_Ethernet AndAlso RBtn_USB.Checked = RBtn_Ethernet.Checked Then RBtn_Ethernet.Checked = Not RBtn_Ethernet.Checked
        ' These are the same three guards as in Interface_USB_Click, with Ethernet as the
        ' interface that is already active.
        If RBtn_Ethernet.Checked = True Or _
            _eInstallFlag <> InstallStatus_e.Wait Or _
            _bUsbBusy = True Then
            Exit Sub
        End If

        ' Class_MsgBox keeps this form activated around the confirmation box, as in the USB
        ' handler.
        Using New Class_MsgBox(Me)
            '切替を促すメッセージ
            If (MessageBox.Show(GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_03", ""), _
                                GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_03", ""), _
                                MessageBoxButtons.YesNo, _
                                MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                'Change to Ethernet
                If (_cDevManager IsNot Nothing) Then
                    ' The USB manager is released and the field cleared. The next switch to USB
                    ' then builds a fresh one in Interface_USB_Click.
                    _cDevManager.Dispose()
                    _cDevManager = Nothing
                End If
                ' The USB drives are dropped and the grid rebuilt before the controls are switched
                ' to Ethernet.
                _lstVfdInfo.Clear()
                CreateDataGridViewItem()
                Change_Interface_Ethernet()
            Else
                ' Answering No keeps USB active and the current list untouched.
                Exit Sub
            End If
        End Using

    End Sub
#End Region

#Region "Call Version Form"
    ''==============================================================================
    ''' <summary>
    ''' Helpメニューからユーザーマニュアルを表示します
    ''' </summary>
    Private Sub MenuItem_Help_eManual_Click(sender As Object,
                                            e As EventArgs) Handles MenuItem_Help_eManual.Click
        ' The manual is opened at the page key "TopPage".
        Call OpenEManual("TopPage")
    End Sub
    ''==============================================================================
    ''' <summary>
    ''' Helpメニューからバージョンフォームを表示します
    ''' </summary>
    Private Sub MenuItem_Help_About_Click(sender As Object,
                                          e As EventArgs) Handles MenuItem_Help_About.Click
        ' The same _Form_VersionInfo instance is shown modally with this form as owner. The main
        ' window stays blocked until it closes.
        _Form_VersionInfo.ShowDialog(Me)
    End Sub
#End Region

#Region "Load/Save Registry Setting"

    ''' <summary>
    ''' The settings are read back from the current-user key under the same value names
    ''' SaveRegistrySettings writes. GetRegistryData returns Nothing for a missing value, and each
    ''' conversion below turns that into a default: Convert.ToString gives an empty string,
    ''' Convert.ToBoolean gives False and Convert.ToByte gives 0.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Private Sub LoadRegistrySettings()
        'Initialize
        Dim tRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)

        'USB/Ethernet
        Dim iInterfaceType As Class_VfdInfo.InterfaceType_e = tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InterfaceType")
        ' A missing InterfaceType value is Nothing, which converts to the enum's zero value.
        ' Checked is set in code, so the Click handlers do not run: no confirmation is shown and
        ' no USB manager is created here.
        If iInterfaceType = Class_VfdInfo.InterfaceType_e.USB Then
            RBtn_USB.Checked = True
        Else
            RBtn_Ethernet.Checked = True
        End If

        'Firmware
        TBox_Firmware.Text = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "FirmwareFilePath"))

        'Installlog
        TBox_InstallLog.Text = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InstallLogFilePath"))

        'その他のチェックボックス
        CheckBox_ClearAlarmHistory.Checked = Convert.ToBoolean(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "ClearErrHistory"))
        ' The flags are stored as DWORD 0 or 1. Convert.ToBoolean turns any nonzero number into
        ' True, and a missing value into False.
        CheckBox_ClearParameter.Checked = Convert.ToBoolean(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "ClearParameter"))
        CheckBox_UpdateLogFile.Checked = Convert.ToBoolean(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InstallLog"))

        'ネットワークアダプター情報
        With _tEthernetAdapter
            'Network search
            .SearchType = CType(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchType"), Class_EthernetAdapter.EthernetSearchType_e)
            ' A missing EthernetSearchType converts through Nothing to 0, which is Broadcast.
            .AdapterName = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterName"))
            .AdapterDescription = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterDescription"))
            .MacAddr = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterMacAddr"))
            .IpAddr = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterIpAddr"))
            .SubnetMask = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterSubNetMask"))
            ' A missing EthernetTimeout or EthernetWaittime becomes 0, not the class defaults of 1
            ' and 5. A stored DWORD above 255 makes Convert.ToByte throw an OverflowException.
            .Timeout = Convert.ToByte(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetTimeout"))
            .ResetWaitTime = Convert.ToByte(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetWaittime"))
            .SearchIpAddr1 = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchIpAddr1"))
            .SearchIpAddr2 = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchIpAddr2"))
            .SearchSubnetMask = Convert.ToString(tRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchSubNetMask"))
        End With
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' Set registry values.
    ''' </summary>
    Private Sub SaveRegistrySettings()
        ' Every name written here must match the name LoadRegistrySettings reads. Renaming one
        ' side alone makes that setting fall back to its empty or zero default on the next start.
        Dim tRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)

        If RBtn_USB.Checked Then
            ' The enum is converted to UInt32 so that SetRegistryData stores it as a REG_DWORD.
            ' Any other type takes its string branch and would be stored as REG_SZ text.
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InterfaceType", Convert.ToUInt32(Class_VfdInfo.InterfaceType_e.USB))
        Else
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InterfaceType", Convert.ToUInt32(Class_VfdInfo.InterfaceType_e.Ether))
        End If
        tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "FirmwareFilePath", TBox_Firmware.Text)
        tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InstallLogFilePath", TBox_InstallLog.Text)
        ' Convert.ToUInt32 maps True to 1 and False to 0. This gives the DWORD form that
        ' LoadRegistrySettings turns back into a Boolean.
        tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "ClearErrHistory", Convert.ToUInt32(CheckBox_ClearAlarmHistory.Checked))
        tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "ClearParameter", Convert.ToUInt32(CheckBox_ClearParameter.Checked))
        tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "InstallLog", Convert.ToUInt32(CheckBox_UpdateLogFile.Checked))

        'ネットワークアダプター情報
        With _tEthernetAdapter
            'Network search
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchType", Convert.ToUInt32(.SearchType))
            ' The adapter fields are strings, so they are stored as REG_SZ. An adapter that was
            ' never chosen is saved as empty strings.
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterName", .AdapterName)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterDescription", .AdapterDescription)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterMacAddr", .MacAddr)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterIpAddr", .IpAddr)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetAdapterSubNetMask", .SubnetMask)
            ' The Byte properties are widened to UInt32 so they are saved as DWORDs. A Byte on its
            ' own would be written as text.
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetTimeout", Convert.ToUInt32(.Timeout))
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetWaittime", Convert.ToUInt32(.ResetWaitTime))
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchIpAddr1", .SearchIpAddr1)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchIpAddr2", .SearchIpAddr2)
            tRegistry.SetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "EthernetSearchSubNetMask", .SearchSubnetMask)
        End With

    End Sub

#End Region

    ''==============================================================================
    ''' <summary>
    ''' ”0”から”255”のみを入力可とするためのKey判定
    ''' </summary>
    Private Sub TBox_IP_Addr_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TBox_IP_Addr4.KeyPress, _
                                                                                       TBox_IP_Addr3.KeyPress, _
                                                                                       TBox_IP_Addr2.KeyPress, _
                                                                                       TBox_IP_Addr1.KeyPress
        ' Only the digits 0 to 9 and Backspace pass through. Every other key is swallowed, so the
        ' typed text stays numeric; the range is enforced in TBox_IP_Addr_TextChanged.
        If Not (("0"c <= e.KeyChar And e.KeyChar <= "9"c) Or (e.KeyChar = vbBack)) Then
            e.Handled = True
        End If
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' ”0”から”255”のみを入力可とするためのValue判定
    ''' </summary>
    Private Sub TBox_IP_Addr_TextChanged(sender As Object, e As EventArgs) Handles TBox_IP_Addr4.TextChanged, _
                                                                                   TBox_IP_Addr3.TextChanged, _
                                                                                   TBox_IP_Addr2.TextChanged, _
                                                                                   TBox_IP_Addr1.TextChanged
        'Initialize
        Dim tTextBox As TextBox = CType(sender, TextBox)

        ' Empty text is skipped because Convert.ToInt32 cannot parse an empty string. Example:
        ' typing 3, 0, 0 gives "300", which is replaced by "255". That assignment raises
        ' TextChanged once more, but "255" passes unchanged.
        If 0 < tTextBox.Text.Length Then
            If Convert.ToInt32(tTextBox.Text) > 255 Then
                tTextBox.Text = "255"
            End If
        End If
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' 更新状態を見てExecuteボタンの有効化・無効化を制御します.
    ''' </summary>
    Private Sub ChangeExecuteButton()
        ' The button is only re-evaluated while no update is running and a firmware model is
        ' shown. Otherwise its Enabled state is left as it is.
        If _eInstallFlag = InstallStatus_e.Wait And _
            TBox_Model.Text.Length > 0 Then
            Dim bCheckFlag As Boolean = False

            ' The first entry of _lstVfdInfo with CheckBox set is enough to enable the button. An
            ' empty list leaves bCheckFlag False.
            For i As Integer = 0 To _lstVfdInfo.Count - 1
                If _lstVfdInfo.Item(i).CheckBox Then
                    bCheckFlag = True
                    Exit For
                End If
            Next i

            If bCheckFlag Then
                Button_ExecuteUpdate.Enabled = True
            Else
                Button_ExecuteUpdate.Enabled = False
            End If
        End If
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' デバイスが接続された時に実行される関数です.
    ''' </summary>
    Private Sub UserDeviceAttach(pDev As Class_UsbDevice)
        ' USB events that arrive while Ethernet is selected are dropped without touching the list.
        If RBtn_Ethernet.Checked Then
            Exit Sub
        End If

        ' _bUsbBusy stays True while the GUI callback runs. Control.Invoke runs it on the form's
        ' thread and blocks until it returns, so the interface switch handlers refuse to run
        ' during that time.
        _bUsbBusy = True
        Dim dEvent As New D_ATTACH_GUI_CALLBACK(AddressOf DeviceAttachGuiCb)
        Me.Invoke(dEvent, pDev)
        _bUsbBusy = False
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' DeviceAtach callback
    ''' </summary>
    Private Sub DeviceAttachGuiCb(pDev As Class_UsbDevice)
        'Initialize
        Dim cUsb As New Class_Usb(pDev)
        ' This code starts as success. In boot mode, or in a mode that is neither boot nor VFD, it
        ' is never passed to a call, so such a new drive is always added at the end of this
        ' method.
        Dim eGetDevInfoErrorCode As Class_Communication.ErrorCode_e = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Dim Device As New Class_VfdInfo
        Dim iRowIdx As Integer

        '新しく挿されたDeviceのSerialNumberを取得
        With Device
            .VfdComm.VfdUSB = Nothing
            .VfdComm.VfdUSB = cUsb
            .VfdComm.CheckVfdMode(Class_Communication.VfdCommType_e.COMM_TYPE_USB)
            ' A serial number is needed before the list lookup below. A drive in boot mode gives
            ' it through BootReadSerialInfo; otherwise it comes from GetSerialNumber.
            If .VfdComm.VfdMode = Class_Communication.VfdMode_e.MODE_BOOT Then
                .VfdComm.BootReadSerialInfo(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
            Else
                .VfdComm.GetSerialNumber(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL, Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
            End If

            'List作成済みのDeviceに追加されたDeviceと一致するSerialNumberがあるか探す
            'UpdateDataGridViewもしくはCreateDataGridViewItem後にUserDeviceAttach関数へ入ってきた場合
            If SearchDevice(.VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL), _lstVfdInfo, iRowIdx) OrElse SearchDeviceUSB(.VfdComm.VfdUSB.Location, _lstVfdInfo, iRowIdx) Then
                'Already connected Device
                With _lstVfdInfo.Item(iRowIdx)
                    ' The drive is already listed, matched by serial number or by USB location.
                    ' Its entry takes the new USB handle and its mode and details are read again,
                    ' so the same row is refreshed instead of a duplicate being added.
                    .VfdComm.VfdUSB = Nothing
                    .VfdComm.VfdUSB = cUsb
                    .VfdComm.CheckVfdMode(Class_Communication.VfdCommType_e.COMM_TYPE_USB)
                    If .VfdComm.VfdMode = Class_Communication.VfdMode_e.MODE_BOOT Then
                        .VfdComm.BootInitMode(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
                        ' Basic boot information is read only when all three model codes are still
                        ' zero, which means it has not been obtained for this entry yet.
                        If (.VfdComm.ModelCode1 = 0) And (.VfdComm.ModelCode2 = 0) And (.VfdComm.ModelCode3 = 0) Then
                            .VfdComm.BootReadBasicInfo(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
                        End If
                        .DeviceStatus = Class_VfdInfo.DeviceStatus_e.BootMode
                    Else
                        .VfdComm.GetVfdInfo(eGetDevInfoErrorCode)
                        .VfdComm.GetSwVersion(eGetDevInfoErrorCode)
                        .VfdComm.GetDriveStatus(eGetDevInfoErrorCode)
                        .VfdComm.GetSerialNumber(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL, eGetDevInfoErrorCode)
                        .VfdComm.GetSerialNumber(Class_Communication.CommandIndex_e.MODEL_COMM_NO_DIFFERENT, eGetDevInfoErrorCode)
                        .DeviceStatus = Class_VfdInfo.DeviceStatus_e.VfdMode
                    End If
                End With

            Else
                'New Device connected
                Device = New Class_VfdInfo
                ' A new entry gets the model-name table loaded at startup and the standard install
                ' ID, and its update fields start cleared and unchecked.
                With Device
                    .VfdComm.VfdModelNameData = Class_Main.gastVfdModelName
                    .VfdComm.InstallID = Class_Communication.INSTALL_ID_STD
                    .VfdComm.VfdUSB = Nothing
                    .VfdComm.VfdUSB = cUsb
                    .VfdComm.CheckVfdMode(Class_Communication.VfdCommType_e.COMM_TYPE_USB)
                    .StatusMsg = ""
                    .CheckBox = False
                    .InstallDate = ""
                    .InstallTime = ""
                    .PrCleared = False
                    .ErrCleared = False

                    ' A boot-mode drive is initialised and its basic and serial information read.
                    ' Its status message is the UpdateStatus_Boot text from the language file.
                    If .VfdComm.VfdMode = Class_Communication.VfdMode_e.MODE_BOOT Then
                        .DeviceStatus = Class_VfdInfo.DeviceStatus_e.BootMode
                        .VfdComm.BootInitMode(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
                        .VfdComm.BootReadBasicInfo(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
                        .VfdComm.BootReadSerialInfo(Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS)
                        .StatusMsg = GetIniValue(Class_Main.gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot", "")

                    ElseIf .VfdComm.VfdMode = Class_Communication.VfdMode_e.MODE_VFD Then
                        .VfdComm.GetVfdInfo(eGetDevInfoErrorCode)
                        .VfdComm.GetSwVersion(eGetDevInfoErrorCode)
                        .VfdComm.GetDriveStatus(eGetDevInfoErrorCode)
                        .VfdComm.GetSerialNumber(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL, eGetDevInfoErrorCode)
                        .VfdComm.GetSerialNumber(Class_Communication.CommandIndex_e.MODEL_COMM_NO_DIFFERENT, eGetDevInfoErrorCode)
                        .StatusMsg = ""
                        .DeviceStatus = Class_VfdInfo.DeviceStatus_e.VfdMode

                    End If
                End With

                ' A new drive joins the list only when the VFD-mode queries left the error code at
                ' success. The grid is rebuilt from the list right after.
                If eGetDevInfoErrorCode = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    _lstVfdInfo.Add(Device)
                    Call UpdateDataGridView()
                End If
            End If
            ' Clearing the current cell removes the selection the grid may have made after the
            ' list changed, as in the LostFocus handler.
            DataGridView_VFD.CurrentCell = Nothing
        End With
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' デバイスが取り外されたときに実行される関数です.
    ''' </summary>
    Private Sub UserDeviceDetach(pDev As Class_UsbDevice)
        If RBtn_Ethernet.Checked Then
            Exit Sub
        End If

        ' This is the same busy guard and thread marshalling as UserDeviceAttach, for removal.
        _bUsbBusy = True
        Dim dEvent As New D_DETACH_GUI_CALLBACK(AddressOf DeviceDetachGuiCb)
        Me.Invoke(dEvent, pDev)
        _bUsbBusy = False
    End Sub

    ''==============================================================================
    ''' <summary>
    ''' DeviceDetach callback
    ''' </summary>
    Private Sub DeviceDetachGuiCb(pDev As Class_UsbDevice)
        'Initialize
        Dim iVfdCount As Integer = _lstVfdInfo.Count

        ' The entry whose USB device object is pDev is located. Only entries in VfdMode, BootMode
        ' or UpdateSuccessful are handled; any other status leaves the entry as it is.
        For iCount As Integer = 1 To iVfdCount
            With _lstVfdInfo.Item(iCount - 1)
                If .VfdComm.VfdUSB.Device IsNot pDev Then Continue For
                If .DeviceStatus <> Class_VfdInfo.DeviceStatus_e.VfdMode AndAlso _
                    .DeviceStatus <> Class_VfdInfo.DeviceStatus_e.BootMode AndAlso _
                    .DeviceStatus <> Class_VfdInfo.DeviceStatus_e.UpdateSuccessful Then Continue For

                ' During an update the entry is kept and marked Detached, so the running update
                ' can still see it. Otherwise it is removed from the list.
                If _eInstallFlag = InstallStatus_e.Updating Then
                    _lstVfdInfo.Item(iCount - 1).DeviceStatus = Class_VfdInfo.DeviceStatus_e.Detached
                Else
                    _lstVfdInfo.RemoveAt(iCount - 1)
                End If
                ' Leaving the loop at once after RemoveAt keeps the shifted indices from being
                ' used for later items.
                Exit For
            End With
        Next
        DataGridView_VFD.CurrentCell = Nothing
    End Sub

#Region "Firmware define"

    ''==============================================================================
    ''' <remarks>Firmware欄にtextを入力するとFirmWere情報をクリアし,Updateボタン・FirmWereを読み込むを無効にする.存在するFirmwareファイル指定であればFirmWere読み込み可能にする</remarks>
    Private Sub TBox_Firmware_TextChanged(sender As System.Object, e As System.EventArgs) Handles TBox_Firmware.TextChanged

        'FirmWere表示欄クリアと表示色を反転させる
        TBox_Model.Text = ""
        ' Clearing TBox_Model also stops ChangeExecuteButton from enabling Execute until a
        ' firmware file is read again.
        TBox_Version.Text = ""
        TBox_Version1.Text = ""
        TBox_Version2.Text = ""
        TBox_Version3.Text = ""
        TBox_Version4.Text = ""
        ' All selection buttons stay disabled until new firmware information has been loaded.
        Button_ExecuteUpdate.Enabled = False
        Button_SelectAllVFDs.Enabled = False
        Button_SelectOldVFDs.Enabled = False
        Button_ClearSelectVfds.Enabled = False

        'Firmware欄に存在するFirmwareファイル指定があればFirmWere読み込み可能にする
        Button_ReadVfdFile.Enabled = System.IO.File.Exists(TBox_Firmware.Text)

    End Sub

    ''==============================================================================
    ''' <summary>
    ''' drag and drop event
    ''' </summary>
    ''' <remarks>Accept Drag From File List Of EXPLORER Handling Only January 1-file TextBox Controll Sender.</remarks>
    Private Sub TBox_DragDrop(sender As System.Object, _
                              e As System.Windows.Forms.DragEventArgs) Handles TBox_Firmware.DragDrop, _
                                                                               TBox_InstallLog.DragDrop

        ' TBox_DragEnter only accepts file drops, so FileDrop data is present here. Only the first
        ' dropped path is used.
        Dim tTextBox As TextBox = CType(sender, TextBox)

        'Setting text
        tTextBox.Text = CType(e.Data.GetData(DataFormats.FileDrop), String())(0)

        'Release text selection
        tTextBox.Select(tTextBox.Text.Length, 0)

    End Sub

    ''==============================================================================
    ''' <summary>
    ''' drag and drop event
    ''' </summary>
    ''' <remarks>Accept Drag From File List Of EXPLORER Handling Only File.</remarks>
    Private Sub TBox_DragEnter(sender As System.Object, _
                               e As System.Windows.Forms.DragEventArgs) Handles TBox_Firmware.DragEnter, _
                                                                                TBox_InstallLog.DragEnter

        ' Copy is offered only for file-list data. Text or other formats show the no-drop cursor,
        ' and DragDrop does not fire for them.
        If (e.Data.GetDataPresent(DataFormats.FileDrop) = True) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub
#End Region

#Region "InstallLog define"

    ''==============================================================================
    ''' <summary>
    ''' Select InstallLog File Button Clicked
    ''' </summary>
    Private Sub Btn_InstallLog_Click(sender As System.Object, e As System.EventArgs) Handles Btn_InstallLog.Click

        'Install Log Fileのパスを取得する
        Dim sLogFilePath As String = GetFilenameDialog(DialogType.FileSave, _
                                                       My.Resources.IDS_DLG_EXT_CSV, _
                                                       My.Resources.IDS_DLG_FILTER_CSV, _
                                                       TBox_InstallLog.Text, _
                                                       "")

        ' An empty path from the dialog leaves the current log path unchanged.
        If (sLogFilePath.Length > 0) Then
            'Setting text
            TBox_InstallLog.Text = sLogFilePath

            'Release text selection
            TBox_InstallLog.Select(TBox_InstallLog.Text.Length, 0)
        End If

    End Sub

#End Region

#Region "CheckBox define"

    ''==============================================================================
    ''' <summary>
    ''' DataGridView内のCheckBox操作に関する実装
    ''' </summary>
    Private Sub Button_SelectAllVFDs_Click(sender As System.Object, _
                                           e As System.EventArgs) Handles Button_SelectAllVFDs.Click

        '全てのVFDを更新対象とする
        'Update fail, Already update VFD(Same version) は除外
        For i As Integer = 0 To _lstVfdInfo.Count - 1
            ' Entries that are not InstallAvailable keep whatever CheckBox value they already had.
            ' This button never clears a selection.
            If _lstVfdInfo.Item(i).InstallAvailable Then
                _lstVfdInfo.Item(i).CheckBox = True
            End If
        Next i

        'Update DataGridView
        Call UpdateDataGridView()

        Call ChangeExecuteButton()

    End Sub

    Private Sub Button_SelectOldVFDs_Click(sender As System.Object, _
                                           e As System.EventArgs) Handles Button_SelectOldVFDs.Click

        '現在Firmwareと比較して保留中のVFDのみを更新対象とする
        'Update fail, Already update VFD(Same version) は除外
        For i As Integer = 0 To _lstVfdInfo.Count - 1
            ' Every box is cleared first, then only drives that are both installable and
            ' OlderVersion are checked. Example: an entry that is available but not older ends up
            ' unchecked.
            _lstVfdInfo.Item(i).CheckBox = False
            If _lstVfdInfo.Item(i).InstallAvailable And _lstVfdInfo.Item(i).OlderVersion Then
                _lstVfdInfo.Item(i).CheckBox = True
            End If
        Next i

        'Update DataGridView
        Call UpdateDataGridView()

        Call ChangeExecuteButton()

    End Sub

    Private Sub Button_ClearSelectVfds_Click(sender As System.Object, _
                                             e As System.EventArgs) Handles Button_ClearSelectVfds.Click

        '全てのVFDを更新対象外とする
        For i As Integer = 0 To _lstVfdInfo.Count - 1
            ' Clearing every box makes ChangeExecuteButton disable Execute whenever it
            ' re-evaluates.
            _lstVfdInfo.Item(i).CheckBox = False
        Next i

        'Update DataGridView
        Call UpdateDataGridView()

        Call ChangeExecuteButton()

    End Sub
#End Region

#Region "DataGridView CheckBox Cell Edit control"
    ''==============================================================================
    ''' <summary>
    ''' DataGridViewの1つのRowに存在するCheckBoxがクリック可能かどうかを判定します.
    ''' </summary>
    ''' <param name="iRow">更新対象VFD情報のindex</param>
    ''' <returns>クリック可能かどうか</returns>
    Private Function CheckBoxEnabled(iRow As Integer) As Boolean
        'Initialize
        Dim iVfdInfoIndex As Integer

        'Install中はCheckBox操作不可
        If _eInstallFlag <> InstallStatus_e.Wait Then Return False
        'Itemが存在しない場合は,tagetではない
        If SearchDevice(DataGridView_VFD.Rows(iRow), _lstVfdInfo, iVfdInfoIndex) = False Then Return False

        'WriteProtectedはCheckBox操作不可
        If RBtn_Ethernet.Checked = True Then
            ' On Ethernet, a drive whose IP address is flagged as duplicate has its box forced off
            ' and cannot be ticked. This check comes before the mode check, so it applies even in
            ' AdminMode.
            If _lstVfdInfo.Item(iVfdInfoIndex).VfdComm.VfdEthernet.IpAddrDuplicate = True Then
                DataGridView_VFD.Item(ColumnIndex_e.CheckBox, iRow).Value = False
                Return False
            End If
        End If

        'Modeによる判断
        If Class_Main.geInstallerMode <> Class_VfdInfo.ApplicationMode_e.AdminMode _
            And _bForceProgramMode = False Then
            ' Outside AdminMode, and unless _bForceProgramMode is set, a drive that is not
            ' InstallAvailable is forced unchecked and locked. In AdminMode every listed drive
            ' that passes the earlier checks can be ticked.
            If _lstVfdInfo.Item(iVfdInfoIndex).InstallAvailable = False Then
                DataGridView_VFD.Item(ColumnIndex_e.CheckBox, iRow).Value = False
                Return False
            End If
        End If

        Return True
    End Function


    Private Sub DataGridView_VFD_CellBeginEdit(sender As Object,
                                               e As DataGridViewCellCancelEventArgs) Handles DataGridView_VFD.CellBeginEdit
        '管理者モードが有効の場合以外では、アップデートが不可能なVFDはcheckboxをクリックできない
        If e.RowIndex >= 0 Then
            ' Cancelling the begin-edit stops the grid from toggling a locked checkbox itself.
            ' Permitted cells are toggled by DataGridView_VFD_CellClick.
            If CheckBoxEnabled(e.RowIndex) = False Then e.Cancel = True
        End If
    End Sub
    ''==============================================================================
    ''' <summary>
    ''' DataGridViewからFocusが外れた時にCurrentCellを初期化します.
    ''' </summary>
    ''' <remarks>DataGridViewにFocusがある間のみCheckBoxのEnableでないCellをReadOnly化できるため</remarks>
    Private Sub DataGridView_VFD_LostFocus(sender As Object,
                                           e As EventArgs) Handles DataGridView_VFD.LostFocus
        'DataGridViewからFocusが外れた時にCurrentCellを初期化
        '⇒DataGridViewにFocusがある間のみCheckBoxのEnableでないCellをReadOnly化できるため

        DataGridView_VFD.CurrentCell = Nothing

    End Sub

    ''==============================================================================
    ''' <summary>
    ''' DataGridViewのSort実行時に更新があるようにします.
    ''' </summary>
    Private Sub DataGridView_VFD_Sorted(sender As Object,
                                        e As EventArgs) Handles DataGridView_VFD.Sorted
        'DataGridViewのSort実行時に更新

        UpdateDataGridView()

    End Sub
#End Region

    ''==============================================================================
    ''' <summary>
    ''' DataGridView操作
    ''' </summary>
    ''' <remarks>DataGridViewからCheckBox,Column追加,追加したColumnはCheckBoxModeNameSoftVirsionBootVirsionSerialNumberStatusUsbSoftVersionUsbSoftModifiedDate,ErrorCode</remarks>
    Private Sub DataGridView_VFD_CellClick(sender As Object, _
                                           e As DataGridViewCellEventArgs) Handles DataGridView_VFD.CellClick, _
                                                                                   DataGridView_VFD.CellDoubleClick


        '座標が不適切であればreturn
        If e.RowIndex < 0 Then Exit Sub

        'Dgv個別のCell.Checkedに対する処理の条件判断
        If CheckBoxEnabled(e.RowIndex) = False Then Exit Sub

        '目的のCheckBoxCell.Valueに対する処理
        If CBool(DataGridView_VFD.Rows(e.RowIndex).Cells(ColumnIndex_e.CheckBox).Value) Then
            ' The checkbox value is flipped by hand for any cell of the row once CheckBoxEnabled
            ' allows it. Clicking anywhere on an enabled row therefore toggles its selection.
            DataGridView_VFD.Rows(e.RowIndex).Cells(ColumnIndex_e.CheckBox).Value = False
        Else
            DataGridView_VFD.Rows(e.RowIndex).Cells(ColumnIndex_e.CheckBox).Value = True
        End If

        'ExecuteUpdateのEnable判定
        Call ChangeExecuteButton()
    End Sub

End Class
