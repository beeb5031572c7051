' Installs firmware from the loaded file `_tVfdFile` onto the drive at a given index in
' `_lstVfdInfo`, and can then reset that drive. `UpdateFirmware` checks the drive and chooses an
' InstallID. It reads and judges the model info. When decryption is available, it writes a
' machine-specific boot image in 0x200-byte chunks. It then groups firmware entries by install
' area and calls `InstallProgram` once per area. `InstallProgram` runs each area through a fixed
' device sequence: command setting, start, flash clear with status polling, block writes, an
' optional CRC check, and end. Both public methods take the previous step's Result and pass a
' failure straight through, so they can be chained. Every failure sets `DeviceStatus` to
' `UpdateFailed` and posts a localized message with a four-digit hex application code through
' `InstallProgress`.
Partial Public Class Form_Main

    ''' <summary>
    ''' The return value is one of three things: the incoming failure unchanged, success when the
    ''' drive is unchecked or every area installed, or the first device or install error met along
    ''' the way.
    ''' </summary>
    Public Function UpdateFirmware(ByVal iIndex As Integer, ByVal Result As Class_Communication.ErrorCode_e) As Class_Communication.ErrorCode_e

        Dim tVfdInfo As Class_VfdInfo
        Dim ucIdx As Byte()
        Dim eReturnValue As Class_Communication.ErrorCode_e
        Dim iFirmWareSize As Integer

        ' A failure from an earlier chained step is returned before the drive entry is even looked
        ' up, so nothing is sent to the device.
        If Result <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        tVfdInfo = _lstVfdInfo.Item(iIndex)

        ' Unchecked drives jump to `func_exit` and report success, so a chain over several drives
        ' carries on past them.
        If tVfdInfo.CheckBox = False Then
            GoTo func_exit
        End If

        ' Update InstallID
        tVfdInfo.VfdComm.InstallID = Class_Communication.INSTALL_ID_STD
        ' `aucFirmwareData` holds firmware entries, so this is an entry count rather than a byte
        ' size, and it bounds both entry scans below.
        iFirmWareSize = _tVfdFile.aucFirmwareData.Length

        ' Takes each entry's InstallID in turn and stops at the first INSTALL_ID_BOOT. With no such
        ' entry the last entry's ID stays, and an empty file leaves INSTALL_ID_STD.
        For i As Integer = 1 To iFirmWareSize
            tVfdInfo.VfdComm.InstallID = _tVfdFile.aucFirmwareData(i - 1).usInstallID

            If tVfdInfo.VfdComm.InstallID = Class_Communication.INSTALL_ID_BOOT Then
                Exit For
            End If
        Next

        ' The start time and the `StartInstall` status are set before the first device call, so
        ' they are recorded even if model reading fails at once.
        tVfdInfo.StartTime = Now
        tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.StartInstall

        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_03", ""))

        eReturnValue = tVfdInfo.VfdComm.BootReadModelInfo()
        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            ' `ToString("X4")` pads the application code to four uppercase hex digits. For
            ' example, code 0x1A gives a message ending in "(#001A)".
            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_VFD_Info_Rd).ToString("X4") & ")")
            Return eReturnValue
        End If

        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_04", ""))

        ' Judging runs only after a successful read, and each step reports its own application
        ' code so a message shows which of the two failed.
        eReturnValue = tVfdInfo.VfdComm.BootJudgeModelInfo

        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Judge_VFD_Info0).ToString("X4") & ")")
            Return eReturnValue
        End If

        Dim tUCodeData As Byte()
        Dim ulAddress As UInteger
        Dim usReadLength As UShort
        Dim ucData As Byte()
        ' With decryption available, a boot image chosen by machine code is written into device
        ' memory before any area is installed. Otherwise this whole step is skipped.
        Select Case tVfdInfo.DecryptAvailable
            Case True
                tUCodeData = New Byte(0) {}
                ' F800 and A800 share one image and load address. D800 and E800 each have their
                ' own. The resource bytes are copied into `tUCodeData` before being chunked.
                Select Case tVfdInfo.VfdComm.MachineCode
                    Case Class_Communication.VfdMachineCode.ID_F800, Class_Communication.VfdMachineCode.ID_A800
                        ulAddress = &HFEDF8000UI
                        ReDim tUCodeData(My.Resources.A800_Boot.Length - 1)
                        System.Array.Copy(My.Resources.A800_Boot, tUCodeData, My.Resources.A800_Boot.Length)
                    Case Class_Communication.VfdMachineCode.ID_E800
                        ulAddress = &H60000
                        ReDim tUCodeData(My.Resources.E800_Boot.Length - 1)
                        System.Array.Copy(My.Resources.E800_Boot, tUCodeData, My.Resources.E800_Boot.Length)
                    Case Class_Communication.VfdMachineCode.ID_D800
                        ulAddress = &H20000
                        ReDim tUCodeData(My.Resources.D800_Boot.Length - 1)
                        System.Array.Copy(My.Resources.D800_Boot, tUCodeData, My.Resources.D800_Boot.Length)
                    Case Else

                        ' An unknown machine code fails with `VFD_BOOT_NOT_SUPPORT_VFD` instead of
                        ' a device status, because no image exists to send.
                        tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Judge_VFD_Info1).ToString("X4") & ")")
                        Return Class_Communication.ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD
                End Select

                ' One 512-byte buffer is reused for every chunk. On a short final chunk only the
                ' first `usReadLength` bytes are fresh and the rest still hold earlier data, which
                ' is why the length is passed to `BootWriteMemory` along with the buffer.
                ucData = New Byte(&H1FF) {}

                ' The loop walks the image in 0x200-byte steps from its load address. For example,
                ' a 0x450-byte image at 0x20000 is sent as 0x200 bytes at 0x20000, 0x200 at
                ' 0x20200 and 0x50 at 0x20400.
                For ulAddr As UInteger = ulAddress To ulAddress + tUCodeData.Length - 1 Step &H200

                    ' The remaining byte count decides the chunk size: a full 0x200 while at least
                    ' that much is left, otherwise just the tail.
                    If ulAddress + tUCodeData.Length - ulAddr >= &H200 Then
                        usReadLength = &H200
                    Else
                        usReadLength = ulAddress + tUCodeData.Length - ulAddr
                    End If
                    Array.Copy(tUCodeData, ulAddr - ulAddress, ucData, 0, usReadLength)
                    eReturnValue = tVfdInfo.VfdComm.BootWriteMemory(ulAddr, ucData, usReadLength)

                    If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                        tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Judge_VFD_Info2).ToString("X4") & ")")
                        Return eReturnValue
                    End If
                Next

            ' Without decryption nothing is written here. `InstallProgram` then either rejects the
            ' drive in NormalMode or sends plain firmware in SuperMode or AdminMode.
            Case Else

        End Select

        ' Areas are installed in ascending enum order, one full `InstallProgram` session each. The
        ' first failing area stops every later area.
        For eArea As Class_VfdInfo.InstallArea_e = Class_VfdInfo.InstallArea_e.Area1 To Class_VfdInfo.InstallArea_e.Area255
            ' search area
            ucIdx = Nothing

            ' Indices of entries whose `eArea` matches are collected in file order. For example,
            ' entries 0 and 3 in Area1 give `ucIdx = {0, 3}`. Because they are stored as Bytes,
            ' entry positions above 255 make the conversion throw.
            For i As Integer = 1 To iFirmWareSize
                If _tVfdFile.aucFirmwareData(i - 1).eArea = eArea Then
                    If ucIdx Is Nothing Then
                        ReDim ucIdx(0)
                        ucIdx(0) = i - 1
                    Else
                        ' `ReDim Preserve` to the old length grows the array by exactly one slot,
                        ' which the next line fills.
                        ReDim Preserve ucIdx(ucIdx.Length)
                        ucIdx(ucIdx.Length - 1) = i - 1
                    End If
                End If
            Next

            ' Areas with no entries leave `ucIdx` as Nothing and are skipped without opening a
            ' device session.
            If ucIdx IsNot Nothing Then
                eReturnValue = InstallProgram(eArea, _tVfdFile, ucIdx, iIndex)
                If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    Return eReturnValue
                End If
            End If
        Next

' This point is reached either by skipping an unchecked drive or after every area succeeded. Both
' paths pause 500 ms and report success.
func_exit:
        tVfdInfo = Nothing

        SleepDoEvents(500)

        Return Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS

    End Function

    ''' <summary>
    ''' Runs one install area through the whole device session, using the firmware entries listed in
    ''' `aucRomIdx`. It returns success only if every step passed. Each failure returns its own
    ''' `VFD_BOOT_*` code and posts an application code suffixed with the area number.
    ''' </summary>
    Private Function InstallProgram(ByRef eArea As Class_VfdInfo.InstallArea_e, ByRef stVfdFile As Class_VfdInfo.VfdFile_t, ByRef aucRomIdx As Byte(), ByVal iIndex As Integer) As Class_Communication.ErrorCode_e

        Dim tVfdInfo As Class_VfdInfo
        Dim ulProgressMark As UInteger
        Dim ulProgressCount As UInteger
        Dim tCmdStatus As Class_Communication.CmdStatus_t
        Dim iu As UShort
        Dim usLast As UShort
        Dim eReturnValue As Class_Communication.ErrorCode_e
        Dim ulAddress As UInteger
        Dim ucData As Byte()
        Dim ulSleepStart As Long
        Dim eAreaBaseResult As Class_VfdInfo.InstallArea_e
        Dim sAreaText As String
        Dim sProgress As String


        ' Every message for this area is prefixed with this text, for example "(<area word> 3) ".
        ' `Convert.ToByte` gives the area's numeric value.
        sAreaText = "(" & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Area", "") & " " & Convert.ToByte(eArea).ToString & ") "


        eReturnValue = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS

        ucData = New Byte(-1) {}

        tVfdInfo = _lstVfdInfo(iIndex)

        ' In NormalMode a drive without decryption is rejected before any boot command is sent, so
        ' its flash is never cleared.
        If tVfdInfo.DecryptAvailable = False And geInstallerMode = Class_VfdInfo.ApplicationMode_e.NormalMode Then

            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_NotSupport", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Not_Supported_VFD).ToString("X4") & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD

        End If

        InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_05", ""))

        ' The area is passed through a copy, so `eArea`, which later messages print, is not handed
        ' to `BootCommandSetting` itself.
        eAreaBaseResult = eArea
        eReturnValue = tVfdInfo.VfdComm.BootCommandSetting(1, eAreaBaseResult)
        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            ' `Str` puts a leading space before positive numbers and `Trim` removes it. The result
            ' reads like "(#XXXX.3)", with the area number after the dot.
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Com_Set).ToString("X4") & "." & Trim(Str(eArea)) & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_CMD_SET_ERR

        End If

        InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_06", ""))

        eReturnValue = tVfdInfo.VfdComm.BootCommandStart()
        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Boot_Com_Start).ToString("X4") & "." & Trim(Str(eArea)) & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_CMD_START_ERR

        End If

        sProgress = sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_07", "")

        InstallProgress(iIndex, sProgress)

        ' Flash clearing only begins here. The loop below waits until the device reports that the
        ' clear has finished.
        eReturnValue = tVfdInfo.VfdComm.BootClearFlash()

        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then

            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Flash_Clr0).ToString("X4") & "." & Trim(Str(eArea)) & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_FLASH_CLEAR_ERR

        End If

        ' `usLast` starts at &HFFFF, so the first polled `RunState`, unless it is itself &HFFFF,
        ' counts as a change and is reported.
        usLast = &HFFFF
        ulSleepStart = Environment.TickCount

        ' `RunState` is polled every 100 ms through `SleepDoEvents`. &HFF means failure and 0
        ' means done. Progress is 100*(17-RunState)/17: 17 shows 0.0%, 8 shows 52.9% and 0 shows
        ' 100.0%.
        Do
            eReturnValue = tVfdInfo.VfdComm.BootCommandStatus(tCmdStatus)

            If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Flash_Clr1).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                Return Class_Communication.ErrorCode_e.VFD_BOOT_READ_STATUS_ERR
            End If

            If tCmdStatus.RunState = &HFF Then
                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Flash_Clr2).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                Return Class_Communication.ErrorCode_e.VFD_BOOT_FLASH_CLEAR_ERR
            End If

            ' The stall timer restarts on every change, so the 5000 ms limit applies to each
            ' unchanged stretch rather than to the whole clear.
            If usLast <> tCmdStatus.RunState Then
                usLast = tCmdStatus.RunState
                InstallProgress(iIndex, sProgress & " " & ((100 * (17 - usLast)) / 17#).ToString("F1") & "%")
                ulSleepStart = Environment.TickCount
            Else
                If Environment.TickCount - ulSleepStart > 5000 Then
                    tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                    InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Flash_Clr3).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                    Return Class_Communication.ErrorCode_e.VFD_BOOT_FLASH_CLEAR_ERR
                End If
            End If

            ' The done test follows the failure and stall checks, so a 0 read right after a change
            ' still reports 100% before the loop exits.
            If tCmdStatus.RunState = &H0 Then
                Exit Do
            Else
                SleepDoEvents(100)
            End If

        Loop

        sProgress = sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_08", "")

        InstallProgress(iIndex, sProgress)

        If tVfdInfo.DecryptAvailable = True Then

            ulProgressMark = 0

            ' The counter array is sized for every entry in the file but indexed by entry
            ' position. Only the entries of this area get counts.
            Dim aulBlockCounter(stVfdFile.aucFirmwareData.Length - 1) As UInteger

            For iL As Integer = 0 To aucRomIdx.Length - 1
                iu = aucRomIdx(iL)
                With stVfdFile.aucFirmwareData(iu)

                    ' Block count is a ceiling division. For example, 1000 encrypted bytes with
                    ' 256-byte blocks gives 3 plus a remainder of 232, so 4 blocks.
                    ' `ulProgressMark` sums the counts over the area so the percentage spans all
                    ' its entries.
                    If .stData.aucCryptFirmware.Length Mod .usSendBlockSize = &H0 Then
                        aulBlockCounter(iu) = .stData.aucCryptFirmware.Length \ .usSendBlockSize
                    Else
                        aulBlockCounter(iu) = .stData.aucCryptFirmware.Length \ .usSendBlockSize + 1
                    End If

                    ulProgressMark = ulProgressMark + aulBlockCounter(iu)
                End With
            Next

            ulProgressCount = 0

            For iL As Integer = 0 To aucRomIdx.Length - 1
                iu = aucRomIdx(iL)

                ' Entries with no encrypted data have zero blocks and send nothing.
                If aulBlockCounter(iu) > 0 Then
                    Dim ist As Integer = 0
                    Dim si As UInteger
                    For si = 0 To aulBlockCounter(iu) - 1
                        With stVfdFile.aucFirmwareData(iu)
                            ' `usSendAddr` carries the block ordinal to `BootWriteVerifyData`.
                            ' Only the last block of a multi-block entry carries
                            ' `UInteger.MaxValue` instead. Because the si = 0 test comes first, a
                            ' one-block entry sends 0.
                            Dim usSendAddr As UInteger = si
                            Dim length As Integer

                            Try
                                ' The block address is the block offset added to `ulTopAddr`
                                ' rounded down by the mask. For power-of-two sizes that means
                                ' block-aligned: with block 0x100 and top 0x1234, block 2 goes to
                                ' 0x1400. If the arithmetic overflows `UInteger`, the exception
                                ' sets the address to &HFFFFFFFF.
                                ulAddress = .usSendBlockSize * si + (.ulTopAddr And Not (.usSendBlockSize - 1))
                            Catch ex As Exception
                                ulAddress = &HFFFFFFFFUI
                            End Try

                            If si = 0 Then
                                ' The first block carries the `aucCBCIV` bytes ahead of a full
                                ' block of encrypted data. For example, a 16-byte IV and 256-byte
                                ' blocks give a 272-byte buffer with 256 firmware bytes.
                                ReDim ucData(.usSendBlockSize - 1 + .stData.aucCBCIV.Length)
                                length = ucData.Length - .stData.aucCBCIV.Length
                                Array.Copy(.stData.aucCBCIV, 0, ucData, 0, .stData.aucCBCIV.Length)
                                Array.Copy(.stData.aucCryptFirmware, ist, ucData, .stData.aucCBCIV.Length, length)
                            Else
                                If si = aulBlockCounter(iu) - 1 Then
                                    usSendAddr = UInteger.MaxValue
                                    ' The last block takes whatever is left from `ist`. Continuing
                                    ' the 1000-byte example, offsets go 0, 256, 512, 768, and the
                                    ' last block gets 232 bytes.
                                    ReDim ucData(.stData.aucCryptFirmware.Length - ist - 1)
                                    length = ucData.Length
                                    Array.Copy(.stData.aucCryptFirmware, ist, ucData, 0, length)
                                Else
                                    ReDim ucData(.usSendBlockSize - 1)
                                    length = ucData.Length
                                    Array.Copy(.stData.aucCryptFirmware, ist, ucData, 0, length)
                                End If
                            End If

                            ' In the encrypted path, one combined call both writes and verifies
                            ' each block.
                            eReturnValue = tVfdInfo.VfdComm.BootWriteVerifyData(ulAddress, usSendAddr, ucData)
                            If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Update0).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                                Return Class_Communication.ErrorCode_e.VFD_BOOT_PRG_VERIFY_ERR
                            End If

                            ' `ist` advances by firmware bytes only, since `length` excludes the
                            ' IV prefix, so it always points at the next unsent encrypted byte.
                            ist += length
                            ulProgressCount += 1
                            ' Dividing a `Long` by a `UInteger` with `/` gives a Double. For
                            ' example, block 3 of 8 shows 37.5%.
                            InstallProgress(iIndex, sProgress & " " & ((100L * ulProgressCount) / ulProgressMark).ToString("F1") & "%")

                        End With
                    Next
                End If
            Next

        ElseIf geInstallerMode = Class_VfdInfo.ApplicationMode_e.SuperMode Or geInstallerMode = Class_VfdInfo.ApplicationMode_e.AdminMode Then

            ' In SuperMode or AdminMode without decryption, the plain firmware is sent instead. It
            ' uses the same block counting as the encrypted path.
            ulProgressMark = 0
            Dim aulBlockCounter(stVfdFile.aucFirmwareData.Length - 1) As UInteger

            For iL As Integer = 0 To aucRomIdx.Length - 1
                iu = aucRomIdx(iL)
                With stVfdFile.aucFirmwareData(iu)
                    If .stData.aucPlainFirmware.Length Mod .usSendBlockSize = &H0 Then
                        aulBlockCounter(iu) = .stData.aucPlainFirmware.Length \ .usSendBlockSize
                    Else
                        aulBlockCounter(iu) = .stData.aucPlainFirmware.Length \ .usSendBlockSize + 1
                    End If

                    ulProgressMark = ulProgressMark + aulBlockCounter(iu)
                End With
            Next

            ulProgressCount = 0

            For iL As Integer = 0 To aucRomIdx.Length - 1
                iu = aucRomIdx(iL)

                If aulBlockCounter(iu) > 0 Then
                    Dim ist As Integer = 0
                    For ulAddrCount As UInteger = 0 To aulBlockCounter(iu) - 1
                        With stVfdFile.aucFirmwareData(iu)

                            Try
                                ' The address is computed the same way as in the encrypted path,
                                ' including the &HFFFFFFFF fallback on overflow.
                                ulAddress = .usSendBlockSize * ulAddrCount + (.ulTopAddr And Not (.usSendBlockSize - 1))
                            Catch ex As Exception
                                ulAddress = &HFFFFFFFFUI
                            End Try

                            ' The last block is sized by the bytes left after `ist`. All other
                            ' blocks are exactly `usSendBlockSize`.
                            If ulAddrCount = aulBlockCounter(iu) - 1 Then
                                ReDim ucData(.stData.aucPlainFirmware.Length - ist - 1)
                            Else
                                ReDim ucData(.usSendBlockSize - 1)
                            End If

                            ' The source offset comes from the block address minus `ulTopAddr`,
                            ' not from `ist`. For example, top 0x8000 with 0x100-byte blocks reads
                            ' block 2 from offset 0x200.
                            Array.Copy(.stData.aucPlainFirmware, ulAddress - .ulTopAddr, ucData, 0, ucData.Length)
                            ' In the plain path, writing and verifying are two separate calls, and
                            ' each has its own error code.
                            eReturnValue = tVfdInfo.VfdComm.BootWriteData(ulAddress, ucData)

                            If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Update1).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                                Return Class_Communication.ErrorCode_e.VFD_BOOT_PROGRAM_ERR
                            End If

                            eReturnValue = tVfdInfo.VfdComm.BootVerifyData(ulAddress, ucData)
                            If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Update2).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                                Return Class_Communication.ErrorCode_e.VFD_BOOT_VERIFY_ERR
                            End If

                            ist += ucData.Length
                            ulProgressCount += 1
                            InstallProgress(iIndex, sProgress & " " & ((100L * ulProgressCount) / ulProgressMark).ToString("F1") & "%")

                        End With
                    Next ulAddrCount
                End If
            Next

        Else
            ' Any other mode without decryption is refused as not supported.
            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_NotSupport", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Not_Supported_VFD).ToString("X4") & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD

        End If

        ' `iu` still holds the last index from `aucRomIdx`. So the CRC step follows the
        ' `bCrcCheck` flag of the area's last listed entry.
        If stVfdFile.aucFirmwareData(iu).bCrcCheck = True Then

            sProgress = sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_09", "")

            InstallProgress(iIndex, sProgress)
            ' The CRC judge is polled exactly like the flash clear: 100 ms steps, &HFF for
            ' failure, 0 for done and a 5000 ms stall limit. Only the error codes differ.
            eReturnValue = tVfdInfo.VfdComm.BootJudgeCRC

            If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_CRC_Chk0).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                Return Class_Communication.ErrorCode_e.VFD_BOOT_CRC_CHECK_ERR
            End If

            ' The sentinel and timer are reset so that the CRC progress starts fresh rather than
            ' continuing from the flash-clear values.
            usLast = &HFFFF
            ulSleepStart = Environment.TickCount

            Do
                eReturnValue = tVfdInfo.VfdComm.BootCommandStatus(tCmdStatus)

                If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                    InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_CRC_Chk1).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                    Return Class_Communication.ErrorCode_e.VFD_BOOT_READ_STATUS_ERR
                End If

                If tCmdStatus.RunState = &HFF Then
                    tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                    InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_CRC_Chk2).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                    Return Class_Communication.ErrorCode_e.VFD_BOOT_CRC_CHECK_ERR
                End If

                If usLast <> tCmdStatus.RunState Then
                    usLast = tCmdStatus.RunState
                    InstallProgress(iIndex, sProgress & " " & ((100 * (17 - usLast)) / 17#).ToString("F1") & "%")
                    ulSleepStart = Environment.TickCount
                Else
                    If Environment.TickCount - ulSleepStart > 5000 Then
                        tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
                        InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_CRC_Chk3).ToString("X4") & "." & Trim(Str(eArea)) & ")")
                        Return Class_Communication.ErrorCode_e.VFD_BOOT_CRC_CHECK_ERR
                    End If
                End If

                If tCmdStatus.RunState = &H0 Then
                    Exit Do
                Else
                    SleepDoEvents(100)
                End If

            Loop

        End If

        InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_10", ""))

        ' `BootCommandEnd` closes the session opened by `BootCommandSetting` and
        ' `BootCommandStart`. Each area repeats the whole sequence from setting to end.
        eReturnValue = tVfdInfo.VfdComm.BootCommandEnd

        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, sAreaText & GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Com_End).ToString("X4") & "." & Trim(Str(eArea)) & ")")
            Return Class_Communication.ErrorCode_e.VFD_BOOT_CMD_END_ERR
        End If

        tVfdInfo = Nothing

        ' The 500 ms pause happens before control returns to the area loop, so it separates this
        ' session's end from the next area's command setting.
        SleepDoEvents(500)

        Return Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS

    End Function

    ''' <summary>
    ''' Resets a checked drive that supports reset and returns success or the reset error. Like
    ''' `UpdateFirmware`, it passes an earlier failure through unchanged.
    ''' </summary>
    Public Function VfdReset(ByVal iIndex As Integer, ByVal Result As Class_Communication.ErrorCode_e) As Class_Communication.ErrorCode_e

        Dim tVfdInfo As Class_VfdInfo
        Dim eReturnValue As Class_Communication.ErrorCode_e

        If Result <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return Result
        End If

        tVfdInfo = _lstVfdInfo.Item(iIndex)

        ' Unchecked drives and drives without reset support skip the reset and still report
        ' success.
        If tVfdInfo.CheckBox = False Then
            GoTo func_exit
        End If

        If tVfdInfo.ResetAvailable = False Then
            GoTo func_exit
        End If

        InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_11", ""))

        ' Over Ethernet with `ResetWaitAvailable`, the adapter's wait time is sent to the device
        ' and added to the local pause. For example, `ResetWaitTime` 5 gives
        ' `SleepDoEvents(7000)`. Every other case sends 0 and pauses 2000.
        If tVfdInfo.ResetWaitAvailable = True And RBtn_Ethernet.Checked = True Then
            eReturnValue = tVfdInfo.VfdComm.BootReset(_tEthernetAdapter.ResetWaitTime)
            SleepDoEvents(_tEthernetAdapter.ResetWaitTime * 1000 + 2000)
        Else
            eReturnValue = tVfdInfo.VfdComm.BootReset(0)
            SleepDoEvents(2000)
        End If

        ' The reset result is checked only after the pause, so a failed reset still waits the full
        ' delay before it is reported.
        If eReturnValue <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            tVfdInfo.DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed
            InstallProgress(iIndex, GetIniValue(gastLanguageData.astUpdateStatusMessage, "UpdateStatus_All", "") & "(#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_Inv_Rst0).ToString("X4") & ")")
            Return eReturnValue
        End If

' This point is reached on skip or on success. It ends with the same 500 ms pause as the other
' methods.
func_exit:
        tVfdInfo = Nothing

        SleepDoEvents(500)

        Return Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS
    End Function

End Class
