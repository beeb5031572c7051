' Finishes a drive update for one row of _lstVfdInfo. WaitVfdProgram polls until the drive reports
' VfdMode or BootMode again. VfdPrClear then optionally clears the error history and the
' parameters, and forces the parameter clear when TgtAndFileInfo is 1 or 2. Both take the previous
' step's result and pass it back unchanged when it is not WD_USBD_STATUS_SUCCESS, so calls can be
' chained, and both skip rows whose CheckBox is off. Progress and failures go through
' InstallProgress as localized text plus a four-digit hex error code.
Option Explicit On
Option Strict On
Imports VFD_Update_Tool2.Class_Communication


Partial Public Class Form_Main

    'Windows フォーム デザイナーで必要です。

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the designer components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' VFD 起動待ち
    '''   (0x8A01 更新失敗)
    ''' </summary>
    Public Function WaitVfdProgram(ByVal iIndex As Integer, ByVal Result As ErrorCode_e) As ErrorCode_e

        ' Rtn is never changed, so reaching the end of the method always returns success.
        Dim Rtn = ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Dim rc As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS

        ' A failure from an earlier step is handed straight back, so nothing is polled after a
        ' failed step.
        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result

        End If

        With _lstVfdInfo(iIndex)

            If .CheckBox Then

                Dim start_time As Date = Now

                Do
                    ' Polling runs every 100 ms, so one timeout check happens per pass.
                    SleepDoEvents(100)


                    'Ethernet の場合、起動時にIPアドレスの再取得を待つ
                    'このタイミングであれば、後でPLCチェンジしてもIPアドレスは再取得される
                    If RBtn_Ethernet.Checked Then

                        ' Only the Ethernet path sets DeviceStatus here. With any other
                        ' connection, this loop changes nothing itself and ends only when
                        ' DeviceStatus is changed outside it, or when the wait times out.
                        If .VfdComm.GetVfdInfo(ErrorCode_e.WD_USBD_STATUS_SUCCESS) = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

                            .VfdComm.VfdMode = VfdMode_e.MODE_VFD
                            .DeviceStatus = Class_VfdInfo.DeviceStatus_e.VfdMode

                            ' These reads run only after GetVfdInfo succeeds, to refresh the
                            ' drive's details once it answers again. Their results go into rc and
                            ' are not checked here.
                            .VfdComm.GetSwVersion(rc)
                            .VfdComm.GetDriveStatus(rc)
                            .VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_SERIAL, rc)
                            .VfdComm.GetSerialNumber(CommandIndex_e.MODEL_COMM_NO_DIFFERENT, rc)

                            'IPアドレス再取得
                            .VfdComm.GetEthernetStatus(0, rc)

                        End If

                    End If

                    ' The elapsed time is measured from the start of this wait, not from the start
                    ' of the whole update.
                    Dim sp As TimeSpan = Now - start_time

                    ' The Minutes component is compared, so the timeout fires once a whole minute
                    ' count reaches WAITTIME_INV_START_M.
                    If sp.Minutes >= WAITTIME_INV_START_M Then
                        .DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                        ' The code is shown as four hex digits. For example, 35329 formats as
                        ' "(#8A01)".
                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") + "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Inv_Rst1).ToString("X4") & ")")
                        Return ErrorCode_e.VFD_NOT_RECONNECT
                    End If

                Loop While (Not ((.DeviceStatus = Class_VfdInfo.DeviceStatus_e.VfdMode) Or
                                 (.DeviceStatus = Class_VfdInfo.DeviceStatus_e.BootMode)))

                ' Reaching either mode counts as a successful restart, and the row is marked
                ' UpdateSuccessful.
                .DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateSuccessful

            End If

        End With

        ' A 500 ms pause follows whether or not the row was processed.
        SleepDoEvents(500)

        Return Rtn

    End Function

    Public Function VfdPrClear(ByVal iIndex As Integer, ByRef bPrClear As Boolean, ByRef bErrClear As Boolean, ByVal Result As ErrorCode_e) As ErrorCode_e

        Dim Rtn As ErrorCode_e
        Dim rc As ErrorCode_e
        Dim sp As TimeSpan
        Dim sInvName As String = ""
        Dim bNotBackupParaClear As Boolean
        Dim start_time As DateTime

        ' As in WaitVfdProgram, a failure from an earlier step is passed through untouched.
        If Result <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result

        End If

        With _lstVfdInfo(iIndex)

            If .CheckBox Then

                ' Both clears run only when the drive is in VFD mode. Rows in other modes skip to
                ' the success message below.
                If .VfdComm.VfdMode = VfdMode_e.MODE_VFD Then

                    ' When TgtAndFileInfo is 1, the parameters are always cleared, and before that
                    ' four registers are written and the drive is reset.
                    If _lstVfdInfo(iIndex).VfdComm.TgtAndFileInfo = 1 Then
                        bNotBackupParaClear = True

                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_14", ""))

                        '後継機の EnableChangingRegister()
                        rc = .VfdComm.NewPrWrite(1427, 5001, False)
                        ' All four writes are attempted even if one fails. Rtn keeps the code of
                        ' the last failing write, and the writes are checked together afterward.
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then Rtn = rc

                        rc = .VfdComm.NewPrWrite(1428, 45237, False)
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then Rtn = rc

                        rc = .VfdComm.NewPrWrite(1429, 34962, False)
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then Rtn = rc

                        rc = .VfdComm.NewPrWrite(1430, 65535, False)
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then Rtn = rc

                        If Rtn <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_14E_PR", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pb_Erom_Ini_Pr).ToString("X4") & ")")
                            ' The status column is turned red to mark this drive's failure in the grid.
                            DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                            Return Rtn
                        End If

                        ' The reset is sent only after all four register writes succeed.
                        rc = .VfdComm.InvResetHS()
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_14E_RST", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pb_Erom_Ini_Rst).ToString("X4") & ")")
                            DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                            Return rc
                        End If

                        ' This wait works through sinfo, the same row entry reached by
                        ' _lstVfdInfo(iIndex), and it times out with the same limit as
                        ' WaitVfdProgram.
                        Dim sinfo As Class_VfdInfo = _lstVfdInfo(iIndex)
                        If sinfo.CheckBox Then


                            start_time = Now

                            Do
                                SleepDoEvents(100)

                                sp = Now - start_time

                                If sp.Minutes >= WAITTIME_INV_START_M Then

                                    sinfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed

                                    InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_14E_RST", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pb_Erom_Ini_Rst).ToString("X4") & ")")
                                    DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                                    Return ErrorCode_e.VFD_NOT_RECONNECT

                                End If

                                ' DeviceStatus is only read here. It must be changed outside this
                                ' loop for the wait to end before the timeout.
                                If (sinfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.VfdMode) Or
                                    (sinfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.BootMode) Then

                                    sinfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateSuccessful
                                    Exit Do

                                End If

                            Loop

                        End If

                        sinfo = Nothing

                    ElseIf _lstVfdInfo(iIndex).VfdComm.TgtAndFileInfo = 2 Then
                        ' When TgtAndFileInfo is 2, the parameter clear is forced without the
                        ' register writes or the reset.
                        bNotBackupParaClear = True
                    Else
                        ' For any other value, only bPrClear decides whether the parameters are
                        ' cleared.
                        bNotBackupParaClear = False
                    End If

                    ' The error history is cleared before the parameters when both are requested.
                    If bErrClear Then

                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_13", ""))

                        rc = .VfdComm.ErrHisClear
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_13E", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Alm_Clr).ToString("X4") & ")")
                            DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                            Return rc
                        End If
                        ' ErrCleared is set as soon as the clear command succeeds, before the
                        ' drive answers again.
                        .ErrCleared = True

                        start_time = Now

                        Do
                            SleepDoEvents(100)

                            ' A successful ReadInvName is taken as the sign that the drive is
                            ' responding after the clear. The returned name is not used.
                            rc = .VfdComm.ReadInvName(sInvName)
                            sp = Now - start_time
                            ' A timeout here returns VFD_TIMEOUT_ERR, while a failed clear command
                            ' returns its own code.
                            If sp.Minutes >= WAITTIME_PR_ALM_CLR_M Then
                                InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_13E", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Alm_Clr).ToString("X4") & ")")
                                DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                                Return ErrorCode_e.VFD_TIMEOUT_ERR
                            End If
                        Loop While rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS

                    End If

                    ' The clear runs if the caller asked for it or if the TgtAndFileInfo check
                    ' above forced it.
                    If bPrClear Or bNotBackupParaClear Then

                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_12", ""))

                        rc = .VfdComm.PrAllClear
                        If rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_12E", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pr_All_Clr).ToString("X4") & ")")
                            DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                            Return rc
                        End If
                        ' PrCleared is recorded before waiting for the drive to answer.
                        .PrCleared = True

                        start_time = Now

                        Do
                            SleepDoEvents(100)

                            ' The same ReadInvName polling as the error clear confirms the drive
                            ' is back after the parameter clear.
                            rc = .VfdComm.ReadInvName(sInvName)
                            sp = Now - start_time
                            If sp.Minutes >= WAITTIME_PR_ALM_CLR_M Then
                                InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_12E", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Pr_All_Clr).ToString("X4") & ")")
                                DataGridView_VFD.Rows(iIndex).Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.FromArgb(&HFF, 0, 0)
                                Return ErrorCode_e.VFD_TIMEOUT_ERR
                            End If
                        Loop While rc <> ErrorCode_e.WD_USBD_STATUS_SUCCESS

                    End If

                End If

                ' The reported time runs from the row's StartTime, so it covers the whole update.
                ' Str puts a leading space before positive numbers, so 2 minutes 5 seconds reads
                ' as " 2" and " 5" followed by the minute and second labels.
                sp = Now - .StartTime
                InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Success", "") & " " & Str(sp.Minutes) & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_min", "") & Str(sp.Seconds) & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_sec", ""))

            End If

        End With

        SleepDoEvents(500)

        ' Every early failure has already returned, so any path that reaches this line reports
        ' success.
        Return ErrorCode_e.WD_USBD_STATUS_SUCCESS

    End Function

    Private Sub Form_Main_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' F1 opens the manual at the "MainWindow" entry. Handled is set so the key is not
        ' processed further.
        If e.KeyCode = Keys.F1 Then
            OpenEManual("MainWindow")
            e.Handled = True
        End If
    End Sub

End Class
