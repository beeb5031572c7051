' Loads the firmware file, picks the Ethernet adapter and scans the network from the main form,
' and also holds the per-device steps of an update run. The read handler decrypts the chosen file
' into _tVfdFile. The scan handler fills _lstVfdInfo with one Class_VfdInfo per device found
' through the chosen adapter. Both lock the form while they work and refresh the grid afterwards.
' ParameterCheck, ReleaseLevel3, EepromWrite, StartBootProgram and WaitBootProgram each take a row
' index into _lstVfdInfo and act only on checked rows; all but the first take the previous step's
' result and return it unchanged when it is not success, so a chain stops working at the first
' failure. StartBootProgram sets the StartBootPRG status that WaitBootProgram waits on, so that
' pair must run in that order, and status text reaches the grid through InstallProgress, which may
' be called from another thread.
Option Strict On

Imports VFD_Update_Tool2.Class_Main
Imports VFD_Update_Tool2.Class_Communication
Imports VFD_Update_Tool2.Class_VfdInfo

Imports System.IO                                    'File確認用
Imports System.Net.NetworkInformation          'ネットワーク情報用
Imports System.Net.Sockets

Partial Public Class Form_Main

    '----------------------------------------------------------------------
    'プログレスバーのインクリメント
    '----------------------------------------------------------------------
    Private Sub ProgressBarInc()
        ' The net effect is that Value rises by one: the bar is pushed up two and back one. This
        ' first branch applies while there is room for the +2 step.
        With PBar_File
            If .Value + 2 <= .Maximum Then
                .Value += 2
                .Value -= 1
            ' With one step left, +2 would pass Maximum, which a ProgressBar rejects with an
            ' exception, so Maximum is raised by one around the step and then put back. Example:
            ' Maximum 1 and Value 0 give Maximum 2, Value 2, Value 1, Maximum 1. When Value
            ' already equals Maximum neither branch runs and nothing changes.
            ElseIf .Value + 1 = .Maximum Then
                '最大値の増加でプログレスバーのバーが滑らかにならないための処置
                .Maximum += 1
                .Value += 2
                .Value -= 1
                .Maximum -= 1
            End If
        End With
    End Sub
    '----------------------------------------------------------------------
    'ファームウェアファイル読み込みボタン押下
    '----------------------------------------------------------------------
    Private Sub Btn_ReadVfdFile_Click(sender As Object, e As EventArgs) Handles Button_ReadVfdFile.Click
        Dim aucFileData As Byte()
        Dim tVfdCrypt As New Class_Decrypt
        Dim uiRet As AppErrorCode_e

        ' A missing path stops here before any control is disabled, so nothing needs restoring.
        If File.Exists(TBox_Firmware.Text) = False Then
            'ファームウェアアップデートファイル均しい
            Using msgbox As New Class_MsgBox(Me)
                ' The suffix is the error enum value as four upper-case hex digits; for example,
                ' 26 would show as (ERR#001A).
                MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_07") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_File_Not_Found).ToString("X4") & ")", GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_07"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Using
            Exit Sub
        End If

        '暗号化されたファームウェアファイルを読み込み
        aucFileData = File.ReadAllBytes(TBox_Firmware.Text)

        '無関係のコンポーネントを無効　start
        TBox_Firmware.Select()
        ' Controls are locked before decryption so that the file, interface and install settings
        ' cannot change while _tVfdFile is rebuilt; both branches below unlock them again.
        Button_ReadVfdFile.Enabled = False : Button_ReadVfdFile.Refresh()
        MenuStrip1.Enabled = False
        GroupBox_SelectInterface.Enabled = False
        GroupBox_ExecuteInstall.Enabled = False
        Button_SelectAllVFDs.Enabled = False
        Button_SelectOldVFDs.Enabled = False
        Button_ClearSelectVfds.Enabled = False

        ' The old file details are blanked first, so a failed decrypt leaves no stale model or
        ' versions on screen.
        TBox_Model.Text = "" : TBox_Version.Text = ""
        TBox_Version1.Text = "" : TBox_Version2.Text = ""
        TBox_Version3.Text = "" : TBox_Version4.Text = ""

        ' The bar runs from 0 to 1, so the single ProgressBarInc call after a good decrypt fills
        ' it.
        PBar_File.Value = 0 : PBar_File.Step = 1
        PBar_File.Minimum = 0 : PBar_File.Maximum = 1
        PBar_File.Visible = True

        SleepDoEvents(200)
        '無関係のコンポーネントを無効　end

        'ファームウェアファイルを解読
        If geInstallerMode = ApplicationMode_e.NormalMode Then
            ' Normal mode passes False and every other installer mode passes True; in both cases
            ' the result lands in _tVfdFile.
            uiRet = tVfdCrypt.DecryptVfdFile(aucFileData, _tVfdFile, False)
        Else
            uiRet = tVfdCrypt.DecryptVfdFile(aucFileData, _tVfdFile, True)
        End If

        If uiRet <> AppErrorCode_e.SUCCESS Then
            '解読失敗

            'アプリを復旧 - ファームウェアボックス選択
            PBar_File.Visible = False
            Using msgbox As New Class_MsgBox(Me)
                ' Here the hex code is the decrypt return value itself, not a fixed enum value.
                MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_08") & "(ERR#" & Convert.ToUInt16(uiRet).ToString("X4") & ")", GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_08"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Using
            ' The three select buttons are not re-enabled on this path. Because the model box was
            ' cleared above, only a later successful load turns them back on.
            MenuStrip1.Enabled = True
            GroupBox_SelectInterface.Enabled = True
            GroupBox_ExecuteInstall.Enabled = True
            Button_ReadVfdFile.Enabled = True : Button_ReadVfdFile.Select()

            '関連してないのコンポーネントを有効　end
        Else

            'ファイル情報を表示

            Call ProgressBarInc()                                               'ProgressBar[ファームウェアファイル]。
            SleepDoEvents(100)                                            '強制的にタイマー処理にする

            ' Each firmware block's send size is overwritten with BLOCK_SIZE_512, whatever the
            ' decrypted file held.
            For icount As Integer = 0 To _tVfdFile.aucFirmwareData.Length - 1
                _tVfdFile.aucFirmwareData(icount).usSendBlockSize = BLOCK_SIZE_512     'ブロックサイズを指定し直す。
            Next

            'ファイル情報を表示
            DispFileInformation()
            ' The grid is drawn once with the new file. Then every row whose InstallAvailable is
            ' False is unchecked, and the grid is drawn again so the checkboxes match.
            UpdateDataGridView()
            For icount As Integer = 0 To (_lstVfdInfo.Count) - 1            'インストール利用不可ですのVFDをチェックはずし
                If _lstVfdInfo.Item(icount).InstallAvailable = False Then
                    _lstVfdInfo.Item(icount).CheckBox = False
                End If
            Next icount
            UpdateDataGridView()

            'アプリを復旧　- ファームウェアボックス選択
            PBar_File.Visible = False
            MenuStrip1.Enabled = True
            GroupBox_SelectInterface.Enabled = True
            GroupBox_ExecuteInstall.Enabled = True
            Button_ReadVfdFile.Enabled = True : Button_ReadVfdFile.Select()

            ' The select buttons come back only when the model box has text after
            ' DispFileInformation; the scan handler uses the same rule.
            If TBox_Model.Text.Length > 0 Then
                '初期化
                Button_SelectAllVFDs.Enabled = True
                Button_SelectOldVFDs.Enabled = True
                Button_ClearSelectVfds.Enabled = True
            End If
        End If

    End Sub
    '----------------------------------------------------------------------
    'Ethernetアダプターダイアログ表示
    '----------------------------------------------------------------------
    Private Sub Button_EtherAdapter_Click(sender As Object, e As EventArgs) Handles MenuItem_Interface_EtherAdapter.Click, Button_EtherAdapter.Click
        Dim AdapterList As New ArrayList
        Dim nic As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        Dim d As Integer

        ' One entry is added per qualifying address, not per adapter. The adapter must be Up and
        ' report a non-empty physical address, and the address must be DNS-eligible IPv4, so an
        ' adapter with two such addresses gives two entries.
        For d = 0 To nic.Length - 1
            Dim ni As NetworkInterface = nic(d)

            'Ethernet
            If ni.OperationalStatus = OperationalStatus.Up Then
                Dim ipAddrInfoList As UnicastIPAddressInformationCollection = ni.GetIPProperties.UnicastAddresses
                For Each addrInfo As UnicastIPAddressInformation In ipAddrInfoList
                    If addrInfo.IsDnsEligible = True And addrInfo.Address.AddressFamily = AddressFamily.InterNetwork Then
                        If ni.GetPhysicalAddress.ToString().Length > 0 Then
                            AdapterList.Add(New Class_EthernetAdapter(ni.Name, ni.Description, ni.GetPhysicalAddress.ToString(), addrInfo.Address.ToString, addrInfo.IPv4Mask.ToString))
                        End If
                    End If
                Next
            End If
        Next

        ' With no qualifying address the dialog is never shown and the current adapter is kept.
        If AdapterList.Count = 0 Then
            'Ethernetアダプター探し失敗
            Using msgbox As New Class_MsgBox(Me)
                MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_10") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_No_Ethernet_Adapter).ToString("X4") & ")", GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_10"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Using
            Exit Sub
        End If

        ' ArrayList.Sort uses the elements' own comparison, so Class_EthernetAdapter entries must
        ' be comparable or this call throws.
        AdapterList.Sort() 'ソート

        'Ethernetアダプター選択ダイアログ
        With _FormEtherAdapter
            .AdapterList = AdapterList
            .EthernetAdapter = _tEthernetAdapter
            ' The adapter is replaced and applied only on OK; cancelling leaves _tEthernetAdapter
            ' as it was.
            If .ShowDialog(Me) = DialogResult.OK Then
                _tEthernetAdapter = .EthernetAdapter

                Call UpdateEthernetAdapter(_tEthernetAdapter)
            End If
        End With
    End Sub

    '----------------------------------------------------------------------
    'ネットワーク探しボタン押下
    '----------------------------------------------------------------------
    Private Sub Btn_Scan_Click(sender As Object, e As EventArgs) Handles Button_NetworkScan.Click, MenuItem_Interface_ScanNetwork.Click
        Dim tDeviceInfo As Class_VfdInfo

        '無関係のコンポーネントを無効　start
        Call ChangeControl(False, ChangeControl_e.CONTRL_SCAN)
        Button_SelectAllVFDs.Enabled = False
        Button_SelectOldVFDs.Enabled = False
        Button_ClearSelectVfds.Enabled = False

        ' The search dialog opens only when the stored adapter still exists; otherwise the
        ' no-adapter error is shown and the form is unlocked.
        If ExistEthernetAdapter(_tEthernetAdapter) = True Then
            With _FormSearchNode
                .EthernetAdapter = _tEthernetAdapter    'ポップアップ画面の呼出  Value設定
                ' Only OK replaces the device list; cancelling keeps the previous rows untouched.
                If .ShowDialog(Me) = DialogResult.OK Then
                    '選択されたインバータを取得
                    _tEthernetAdapter = .EthernetAdapter

                    '既存リストをクリアー
                    _lstVfdInfo.Clear()

                    'アップデートの実行ボタン使用不可
                    Button_ExecuteUpdate.Enabled = False

                    'Ver1.006 検出したEthernetデバイス分処理  Start
                    For Each FR_Eth As Class_Ethernet In .VfdInformation
                        'Ver1.006 検出したデバイス分処理  End
                        '検出デバイス分処理繰り返り
                        Dim errCode As Class_Communication.ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS
                        ' Each found device gets a fresh Class_VfdInfo and Class_Communication,
                        ' and its Ethernet entry from the dialog is stored through Clone.
                        tDeviceInfo = New Class_VfdInfo
                        tDeviceInfo.VfdComm = New Class_Communication
                        tDeviceInfo.VfdComm.VfdEthernet = FR_Eth.Clone
                        ' A device that reports a duplicate IP is not contacted. Only a model name
                        ' is set from its model code, with a generic name for unknown codes, and
                        ' because errCode stays at its initial success the row is still listed.
                        If tDeviceInfo.VfdComm.VfdEthernet.IpAddrDuplicate Then
                            'IP重複している
                            Select Case CType(tDeviceInfo.VfdComm.VfdEthernet.ModelCode, VfdMachineCode)
                                Case VfdMachineCode.ID_A800 : tDeviceInfo.VfdComm.ModelName = "FR-A800 series"
                                Case VfdMachineCode.ID_F800 : tDeviceInfo.VfdComm.ModelName = "FR-F800 series"
                                Case VfdMachineCode.ID_B2B : tDeviceInfo.VfdComm.ModelName = "FR-A800-B2B series"
                                Case VfdMachineCode.ID_E800 : tDeviceInfo.VfdComm.ModelName = "FR-E800 series"
                                Case VfdMachineCode.ID_D800 : tDeviceInfo.VfdComm.ModelName = "FR-D800 series"
                                Case Else : tDeviceInfo.VfdComm.ModelName = "FR-xxxx series"
                            End Select

                        Else

                            '通信を初期化　[0:アイテムカウント]
                            tDeviceInfo.VfdComm.CheckVfdMode(VfdCommType_e.COMM_TYPE_ETHER)
                            tDeviceInfo.VfdComm.VfdModelNameData = gastVfdModelName

                            ' The mode check chooses which reads follow. Boot-mode devices get the
                            ' boot init, basic and serial reads; other devices get info, software
                            ' version, drive status, both serial numbers and Ethernet status.
                            If tDeviceInfo.VfdComm.VfdMode = VfdMode_e.MODE_BOOT Then
                                'BOOTモードの場合
                                tDeviceInfo.VfdComm.BootInitMode(errCode)
                                tDeviceInfo.VfdComm.BootReadBasicInfo(errCode)
                                tDeviceInfo.VfdComm.BootReadSerialInfo(errCode)

                                tDeviceInfo.DeviceStatus = DeviceStatus_e.BootMode
                                '"BOOTモードに移行中　[Bootから起動]"
                                tDeviceInfo.StatusMsg = GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot")
                            Else
                                tDeviceInfo.DeviceStatus = DeviceStatus_e.VfdMode
                                tDeviceInfo.StatusMsg = ""

                                tDeviceInfo.VfdComm.GetVfdInfo(errCode)                 ' インバータの型名(AU)とBoot/OS1バージョンを取得。
                                tDeviceInfo.VfdComm.GetSwVersion(errCode)               ' OSバージョンを取得
                                tDeviceInfo.VfdComm.GetDriveStatus(errCode)             ' ドライブの状態(モード)を取得
                                tDeviceInfo.VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_SERIAL, errCode)         ' シリアル番号の設定(present)
                                tDeviceInfo.VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_NO_DIFFERENT, errCode)         ' シリアル番号の設定(expected)

                                tDeviceInfo.VfdComm.GetEthernetStatus(0, errCode)    ' Ethernet設定を取得
                            End If
                        End If

                        'Return Value が正常の場合一覧に追加
                        If errCode = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            ' A device is listed only if errCode is still success after all its
                            ' reads; a failing device is left out without any message.
                            _lstVfdInfo.Add(tDeviceInfo)
                        End If

                    Next

                    'グリッドを更新
                    UpdateDataGridView()
                    ' Clearing CurrentCell leaves no row selected after the refresh.
                    DataGridView_VFD.CurrentCell = Nothing

                    ' The not-found warning appears both when no device was found and when every
                    ' found device failed its reads.
                    If _lstVfdInfo.Count = 0 Then
                        'ストでするデバイスが見つかりません
                        Using msgbox As New Class_MsgBox(Me)
                            MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_11") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_VFD_Not_Found).ToString("X4") & ")", GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_11"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End Using
                    End If
                End If
            End With

        Else
            'Ethernetアダプター探し失敗
            Using msgbox As New Class_MsgBox(Me)
                MessageBox.Show(GetIniValue(gastLanguageData.astMainWindow, "DialogMessage_10") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_No_Ethernet_Adapter).ToString("X4") & ")", GetIniValue(gastLanguageData.astMainWindow, "DialogCaption_10"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Using
            'アプリを復旧
        End If

        'アプリを復旧　- ネットワーク探し
        Call ChangeControl(True, ChangeControl_e.CONTRL_SCAN)
        ' This follows the same rule as after a file load: the select buttons return only when a
        ' file model is shown. Button_ExecuteUpdate, turned off after a confirmed search, is not
        ' restored here.
        If TBox_Model.Text.Length > 0 Then
            '初期化
            Button_SelectAllVFDs.Enabled = True
            Button_SelectOldVFDs.Enabled = True
            Button_ClearSelectVfds.Enabled = True
        End If

    End Sub

    '----------------------------------------------------------------------
    '無関係のコンポーネントを無効
    '----------------------------------------------------------------------
    Private Sub ChangeControl(ByVal bEnable As Boolean, Optional eControl As ChangeControl_e = ChangeControl_e.CONTRL_ALL)
        ' All settings controls are switched together; bEnable False locks them and True unlocks
        ' them.
        MenuStrip1.Enabled = bEnable

        'ファームウェアボックス
        Label_Firmware.Enabled = bEnable
        Label_VfdModel.Enabled = bEnable
        Label_Version.Enabled = bEnable
        Label_Version1.Enabled = bEnable
        Label_Version2.Enabled = bEnable
        Label_Version3.Enabled = bEnable
        Label_Version4.Enabled = bEnable

        TBox_Firmware.Enabled = bEnable
        TBox_Model.Enabled = bEnable
        TBox_Version.Enabled = bEnable
        TBox_Version1.Enabled = bEnable
        TBox_Version2.Enabled = bEnable
        TBox_Version3.Enabled = bEnable
        TBox_Version4.Enabled = bEnable

        Btn_SelectFirmware.Enabled = bEnable
        RBtn_USB.Enabled = bEnable
        RBtn_Ethernet.Enabled = bEnable
        PBox_USB.Enabled = bEnable
        PBox_Ethernet.Enabled = bEnable
        Button_EtherAdapter.Enabled = bEnable
        Button_NetworkScan.Enabled = bEnable

        Label_HostAddress.Enabled = bEnable
        TBox_IP_Addr1.Enabled = bEnable
        TBox_IP_Addr2.Enabled = bEnable
        TBox_IP_Addr3.Enabled = bEnable
        TBox_IP_Addr4.Enabled = bEnable
        Label_dot1.Enabled = bEnable
        Label_dot2.Enabled = bEnable
        Label_dot3.Enabled = bEnable

        CheckBox_ClearParameter.Enabled = bEnable
        CheckBox_ClearAlarmHistory.Enabled = bEnable
        CheckBox_UpdateLogFile.Enabled = bEnable
        TBox_InstallLog.Enabled = bEnable
        Btn_InstallLog.Enabled = bEnable

        ' Only CONTRL_ALL also switches the action buttons, so a caller passing CONTRL_SCAN must
        ' handle those buttons itself.
        If eControl = ChangeControl_e.CONTRL_ALL Then
            Button_ReadVfdFile.Enabled = bEnable
            Button_SelectAllVFDs.Enabled = bEnable
            Button_SelectOldVFDs.Enabled = bEnable
            Button_ClearSelectVfds.Enabled = bEnable
            Button_ExecuteUpdate.Enabled = bEnable

            ' In admin mode the four version columns are hidden while locked and shown again on
            ' unlock; other modes leave their visibility alone here.
            If geInstallerMode = ApplicationMode_e.AdminMode Then
                ' 上級者モードの場合
                DataGridView_VFD.Columns(ColumnIndex_e.Version1).Visible = bEnable
                DataGridView_VFD.Columns(ColumnIndex_e.Version2).Visible = bEnable
                DataGridView_VFD.Columns(ColumnIndex_e.Version3).Visible = bEnable
                DataGridView_VFD.Columns(ColumnIndex_e.Version4).Visible = bEnable
            End If
        End If
    End Sub

    '----------------------------------------------------------------------
    'インストール進持状態を更新
    '----------------------------------------------------------------------
    Public Sub InstallProgress(ByVal iIndex As Integer, ByVal sMsg As String)
        'Thread対策でDelegateで呼ばれた場合の処理
        If DataGridView_VFD.InvokeRequired = True Then
            ' When called from a worker thread, the call is re-sent to the grid's UI thread
            ' through Invoke. Invoke waits until the re-entered call has run, so the status is set
            ' before the caller continues.
            Dim d As New Delegate_InstallProgress(AddressOf InstallProgress)
            DataGridView_VFD.Invoke(d, New Object() {iIndex, sMsg})
        Else
            ' iIndex must be a valid index into _lstVfdInfo. The message is stored on the row
            ' object, and Refresh makes the grid repaint it.
            _lstVfdInfo(iIndex).StatusMsg = sMsg

            DataGridView_VFD.Refresh() 'ハングアップしないようにメッセージ発行
        End If
    End Sub

    '----------------------------------------------------------------------
    'ファームウェアのパラメータチェック
    '----------------------------------------------------------------------
    Public Function ParameterCheck(ByVal iIndex As Integer, ByVal bPrClear As Boolean) As ErrorCode_e
        ' eRet starts as success, so an unchecked row returns success with no device traffic, and
        ' so does a checked row while USB is selected.
        Dim eRet As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Dim tVfdInfo As Class_VfdInfo = _lstVfdInfo(iIndex)

        If tVfdInfo.CheckBox = True Then
            ' Only the Ethernet path re-reads the device; with USB selected, the data already
            ' stored on the row is used for the checks below.
            If RBtn_Ethernet.Checked = True Then

                ' These reads repeat the scan's per-mode reads, so the version checks below see
                ' current data.
                tVfdInfo.VfdComm.CheckVfdMode(VfdCommType_e.COMM_TYPE_ETHER)
                tVfdInfo.VfdComm.VfdModelNameData = gastVfdModelName

                If tVfdInfo.VfdComm.VfdMode = VfdMode_e.MODE_BOOT Then
                    'BOOTモードの場合
                    tVfdInfo.VfdComm.BootInitMode(eRet)
                    tVfdInfo.VfdComm.BootReadBasicInfo(eRet)
                    tVfdInfo.VfdComm.BootReadSerialInfo(eRet)

                    tVfdInfo.DeviceStatus = DeviceStatus_e.BootMode
                    '"BOOTモードに移行中　[Bootから起動]"
                    tVfdInfo.StatusMsg = GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot")
                Else
                    tVfdInfo.DeviceStatus = DeviceStatus_e.VfdMode
                    tVfdInfo.StatusMsg = ""

                    tVfdInfo.VfdComm.GetVfdInfo(eRet)                 ' インバータの型名(AU)とBoot/OS1バージョンを取得。
                    tVfdInfo.VfdComm.GetSwVersion(eRet)               ' OSバージョンを取得
                    tVfdInfo.VfdComm.GetDriveStatus(eRet)             ' ドライブの状態(モード)を取得
                    tVfdInfo.VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_SERIAL, eRet)         ' シリアル番号の設定(present)
                    tVfdInfo.VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_NO_DIFFERENT, eRet)         ' シリアル番号の設定(expected)

                    tVfdInfo.VfdComm.GetEthernetStatus(0, eRet)    ' Ethernet設定を取得
                End If
            End If


            'Return Value が正常の場合一覧に追加
            If eRet <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                '//*** 初期化時にアクセスエラーの場合
                '"VFD通信初期化に失敗しました"
                tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed
                '"アップデートに失敗しました"
                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pr_Chk0).ToString("X4") & ")")
                ' Any read failure marks the row failed and returns the raw communication error,
                ' skipping the version checks and the closing pause.
                Return eRet
            End If

            ' Only normal mode enforces minimum boot versions. E800 needs BootVersion(0) of at
            ' least 105 and D800 at least 103, so 104 fails on an E800 but passes on a D800; other
            ' machine codes are not checked.
            If geInstallerMode = ApplicationMode_e.NormalMode Then
                'FR-E800 Bootdデバイスバージョンのチェック
                If (tVfdInfo.VfdComm.MachineCode = VfdMachineCode.ID_E800) Then
                    If (tVfdInfo.VfdComm.BootVersion(0) < 105) Then
                        'サポートしていません
                        tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed

                        '"このバージョンはサポートしていません"
                        Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_NotSupport") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Not_Supported_VFD).ToString("X4") & ")")
                        Return ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD
                    End If
                ElseIf (tVfdInfo.VfdComm.MachineCode = VfdMachineCode.ID_D800) Then
                    If (tVfdInfo.VfdComm.BootVersion(0) < 103) Then
                        'サポートしていません
                        tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed

                        '"このバージョンはサポートしていません"
                        Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_NotSupport") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Not_Supported_VFD).ToString("X4") & ")")
                        Return ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD
                    End If
                End If
            End If

        End If
        ' This clears only the local reference; the row object stays in _lstVfdInfo.
        tVfdInfo = Nothing

        Call SleepDoEvents(500)
        Return eRet
    End Function

    '----------------------------------------------------------------------
    'システムのモード変更
    '----------------------------------------------------------------------
    Public Function ReleaseLevel3(ByVal iIndex As Integer, ByVal Result As ErrorCode_e) As ErrorCode_e
        Dim eRet As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS

        ' A failure from an earlier step is passed through untouched, and no status text is
        ' written.
        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        Dim tVfdInfo As Class_VfdInfo = _lstVfdInfo(iIndex)
        If tVfdInfo.CheckBox = True Then
            ' Only a device in VFD mode gets the ReleaseLevel3 command; a device already in boot
            ' mode just shows the boot status and returns success.
            If tVfdInfo.VfdComm.VfdMode = VfdMode_e.MODE_VFD Then
                'VFDモードの場合
                '"VFDモードに移行中　[RESETする]"
                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_02"))

                eRet = tVfdInfo.VfdComm.ReleaseLevel3()

                If eRet <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    '//*** 初期化時にアクセスエラーの場合
                    '状態終了モードに移行に失敗
                    tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed
                    '"アップデートに失敗しました"
                    Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Program0).ToString("X4") & ")")

                    ' The device's own error code is returned, while the status text shows the
                    ' fixed Error_Boot_Program0 code.
                    Return eRet
                End If
            Else
                '"BOOTモードに移行中　[Bootから起動]"
                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot"))
            End If
        End If
        tVfdInfo = Nothing

        Call SleepDoEvents(500)
        Return eRet
    End Function

    '----------------------------------------------------------------------
    'EEPROM設定
    '----------------------------------------------------------------------
    Public Function EepromWrite(ByVal iIndex As Integer, ByVal Result As ErrorCode_e) As ErrorCode_e
        Dim eRet As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS

        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        Dim tVfdInfo As Class_VfdInfo = _lstVfdInfo(iIndex)

        If tVfdInfo.CheckBox = True Then
            ' Writes happen only for a VFD-mode device whose file holds EEPROM entries; every
            ' other case falls to the Else and shows the boot status. The Nothing test sits before
            ' the AndAlso, so a file with no EEPROM array is never asked for its Length.
            If tVfdInfo.VfdComm.VfdMode = VfdMode_e.MODE_VFD And _tVfdFile.stVfdInfoData.astEepromData IsNot Nothing AndAlso _tVfdFile.stVfdInfoData.astEepromData.Length > 0 Then
                'VFDモードの場合
                '"VFDモードに移行中　[RESETする]"
                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_02"))

                ' Entries are written in file order, one address/data pair each. The first failure
                ' stops the loop, and the pairs already sent stay written.
                For i As Integer = 0 To _tVfdFile.stVfdInfoData.astEepromData.Length - 1

                    eRet = tVfdInfo.VfdComm.EromWrite(_tVfdFile.stVfdInfoData.astEepromData(i).usAddr, _tVfdFile.stVfdInfoData.astEepromData(i).usData)
                    If eRet <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

                        '状態終了モードに移行に失敗
                        tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed
                        '"アップデートに失敗しました"
                        Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Program0).ToString("X4") & ")")

                        Return eRet
                    End If
                Next
            Else
                '"BOOTモードに移行中　[Bootから起動]"
                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot"))
            End If
        End If
        tVfdInfo = Nothing

        Call SleepDoEvents(500)
        Return eRet
    End Function

    '----------------------------------------------------------------------
    'ファームウェア書き込み起動
    '----------------------------------------------------------------------
    Public Function StartBootProgram(ByVal iIndex As Integer, ByVal Result As ErrorCode_e) As ErrorCode_e
        Dim eRet As ErrorCode_e = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS

        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        Dim tVfdInfo As Class_VfdInfo = _lstVfdInfo(iIndex)

        If tVfdInfo.CheckBox = True Then
            If tVfdInfo.VfdComm.VfdMode = VfdMode_e.MODE_VFD Then
                'VFDモードの場合
                'FR-E800のNCCのファームウェアを更新する場合、比較的に大きいファイルのため、20秒かかります
                Dim FR_E800_Flag As Boolean = False
                ' The E800 path is taken when the masked model code equals MODEL_E800 and at least
                ' one firmware block targets Area3 or Area19; the loop stops at the first such
                ' block.
                If ((tVfdInfo.VfdComm.ModelCode1 And MODEL_MASK) = MODEL_E800) Then
                    For j As Integer = 1 To _tVfdFile.aucFirmwareData.Length
                        If _tVfdFile.aucFirmwareData(j - 1).eArea = Class_VfdInfo.InstallArea_e.Area3 Or _tVfdFile.aucFirmwareData(j - 1).eArea = Class_VfdInfo.InstallArea_e.Area19 Then
                            FR_E800_Flag = True
                            Exit For
                        End If
                    Next
                End If

                ' StartBootPRG is set before the command is sent, because WaitBootProgram polls
                ' only rows with this status.
                tVfdInfo.DeviceStatus = DeviceStatus_e.StartBootPRG

                Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_02"))
                If FR_E800_Flag = True Then

                    ' This path uses its own start command followed by a fixed wait of 7000.
                    eRet = tVfdInfo.VfdComm.StartBootProgramE800
                    SleepDoEvents(7000)

                Else

                    'FR-E800にエラーモード起動には操作ボタンも復旧対象ですので、時間がGW300より少し長いです
                    'もし、設定した時間(12)以内に起動できなければ、アドペーターが切断してしまい
                    Dim FR_E800_Set As Boolean = False
                    'GW300_VERを確定する
                    If ((tVfdInfo.VfdComm.ModelCode1 And MODEL_MASK) = MODEL_E800) AndAlso IsNumeric(tVfdInfo.VfdComm.VfdVersion(0).sLocalVersion) AndAlso Convert.ToDouble(tVfdInfo.VfdComm.VfdVersion(0).sLocalVersion) >= 2.06 Then
                        FR_E800_Set = True
                    End If

                    ' On Ethernet with a qualifying version, the adapter's ResetWaitTime is sent
                    ' and the wait is that value times 1000 plus 2000, so 10 gives 12000.
                    ' Otherwise the fixed 65535 is sent and the wait is 2000.
                    If FR_E800_Set = True And RBtn_Ethernet.Checked = True Then
                        eRet = tVfdInfo.VfdComm.StartBootProgram(_tEthernetAdapter.ResetWaitTime)
                        SleepDoEvents(CUInt(_tEthernetAdapter.ResetWaitTime * 1000 + 2000))
                    Else
                        eRet = tVfdInfo.VfdComm.StartBootProgram(65535)
                        SleepDoEvents(2000)
                    End If

                End If

                ' A start failure shows Error_Boot_Program1 in the status and returns the device's
                ' own error.
                If eRet <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

                    tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed
                    Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Program1).ToString("X4") & ")")

                    Return eRet
                End If
            Else
                '"BOOTモードに移行中　[Bootから起動]"
                With tVfdInfo.VfdComm
                    ' A device already in boot mode gets only BootInitMode and is marked BootMode,
                    ' so WaitBootProgram skips its polling loop for it; eRet stays at success
                    ' here.
                    .BootInitMode()
                    tVfdInfo.DeviceStatus = DeviceStatus_e.BootMode

                    Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Boot"))
                End With
            End If
        End If
        tVfdInfo = Nothing

        Call SleepDoEvents(500)
        Return eRet
    End Function

    '----------------------------------------------------------------------
    'ファームウェア書き込み起動状態をwait
    '----------------------------------------------------------------------
    Public Function WaitBootProgram(ByVal iIndex As Integer, ByVal Result As ErrorCode_e) As ErrorCode_e
        Dim eRet As ErrorCode_e = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Dim eRetBoot As ErrorCode_e

        'FR-E800エラーモードの状態が復旧できなかれば、復旧してもらえる予定がない
        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        Dim tVfdInfo As Class_VfdInfo = _lstVfdInfo(iIndex)

        If tVfdInfo.CheckBox = True Then
            ' Only rows left in StartBootPRG by StartBootProgram are polled; rows already in boot
            ' mode go straight to the capability checks.
            If tVfdInfo.DeviceStatus = DeviceStatus_e.StartBootPRG Then
                '起動する時、Waitする
                Dim StartTime As Date = Now
                ' Every pass waits 100 and, on Ethernet, tries the boot model-info read. Its first
                ' success switches the row to boot mode and ends the loop.
                Do
                    SleepDoEvents(100)
                    If RBtn_Ethernet.Checked = True Then
                        eRetBoot = tVfdInfo.VfdComm.BootReadModelInfo()

                        If eRetBoot = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            'BOOTモード起動した
                            tVfdInfo.VfdComm.VfdMode = VfdMode_e.MODE_BOOT
                            tVfdInfo.DeviceStatus = DeviceStatus_e.BootMode
                        End If
                    End If
                    ' The elapsed minutes since StartTime are compared with WAITTIME_BOOT_START_M;
                    ' on timeout the row fails and VFD_NOT_BOOT_STARTED is returned.
                    If DateAndTime.Now.Subtract(StartTime).Minutes >= WAITTIME_BOOT_START_M Then
                        'タイムアウト
                        tVfdInfo.DeviceStatus = DeviceStatus_e.UpdateFailed
                        Call InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Program2).ToString("X4") & ")")

                        Return ErrorCode_e.VFD_NOT_BOOT_STARTED
                    End If
                Loop While tVfdInfo.DeviceStatus <> DeviceStatus_e.BootMode
            End If
            ' Capability flags follow BootVersion(0) per machine family and are only set True
            ' here, never cleared. For A800/F800, reset starts at 19 and decrypt at 21; for E800,
            ' reset starts at 102, reset wait at 104 and decrypt at 105.
            Select Case tVfdInfo.VfdComm.MachineCode
                Case VfdMachineCode.ID_A800, VfdMachineCode.ID_F800
                    If tVfdInfo.VfdComm.BootVersion(0) >= 19 Then
                        tVfdInfo.ResetAvailable = True

                    End If
                    If tVfdInfo.VfdComm.BootVersion(0) >= 21 Then
                        tVfdInfo.DecryptAvailable = True
                    End If
                Case VfdMachineCode.ID_E800
                    If tVfdInfo.VfdComm.BootVersion(0) >= 102 Then
                        tVfdInfo.ResetAvailable = True
                    End If
                    If tVfdInfo.VfdComm.BootVersion(0) >= 104 Then
                        tVfdInfo.ResetWaitAvailable = True
                    End If
                    If tVfdInfo.VfdComm.BootVersion(0) >= 105 Then
                        tVfdInfo.DecryptAvailable = True
                    End If
                ' For D800, reset and reset wait start at 1. Decrypt needs 103 to 199 or 203 to
                ' 299, so 150 and 250 qualify but 200 and 300 do not.
                Case VfdMachineCode.ID_D800
                    If tVfdInfo.VfdComm.BootVersion(0) >= 1 Then
                        tVfdInfo.ResetAvailable = True
                        tVfdInfo.ResetWaitAvailable = True
                    End If
                    If tVfdInfo.VfdComm.BootVersion(0) >= 103 And tVfdInfo.VfdComm.BootVersion(0) <= 199 Then
                        tVfdInfo.DecryptAvailable = True
                    End If
                    If tVfdInfo.VfdComm.BootVersion(0) >= 203 And tVfdInfo.VfdComm.BootVersion(0) <= 299 Then
                        tVfdInfo.DecryptAvailable = True
                    End If
                ' Any other machine code gets no capability flags.
                Case Else

            End Select
        End If

        tVfdInfo = Nothing

        Call SleepDoEvents(500)
        ' eRet is never reassigned in this function, so reaching this line always returns success.
        Return eRet
    End Function

End Class
