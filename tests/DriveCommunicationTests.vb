Imports VFD_Update_Tool2.Class_Communication

''' <summary>
''' The drives over USB and Ethernet: the list of USB drives, Class_Communication's reads, writes
''' and boot session against the drive stand-in, and the protocol rules they rest on. Ethernet
''' drives sit on loopback addresses here.
''' </summary>
Public Class DriveCommunicationTests

    <Fact>
    Public Sub UsbDrive_IsListedRemovedWhenUnpluggedAndListedAgain()
        ' One USB drive is attached, and the main window's list fills only after a callback, so
        ' PumpUntil polls until the row appears and must return True.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1"), oForm As Form_Main = NewMainWindow()
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 1))
            Dim oRow As DataGridViewRow = oForm.DataGridView_VFD.Rows(0)
            ' Columns 1, 2, 3 and 5 of the row are checked; column 3 holds the device's location
            ' text.
            Assert.Equal("FR-E820-0.75K(5A)-1", oRow.Cells(1).Value)
            Assert.Equal("E820U0000001", oRow.Cells(2).Value)
            Assert.Equal("Port_#0001.Hub_#0001", oRow.Cells(3).Value)
            Assert.Equal("02", oRow.Cells(5).Value)

            ' Unplugging must take the row away, and plugging back in must give exactly one row
            ' again, not a leftover plus a new one.
            oStandIn.Drives(0).Unplug()
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 0))
            oStandIn.Drives(0).Plug()
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 1))
        End Using
    End Sub

    <Fact>
    Public Sub Ethernet_ReadsWritesAndABootSession()
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("eth1;IpAddr=127.0.0.21")
            ' NewEthernetComm uses the same IP address as the drive's IpAddr setting, and the mode
            ' is already known when it returns, before any command is sent.
            Dim cComm As Class_Communication = NewEthernetComm("127.0.0.21")
            Dim eStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS
            Assert.Equal(VfdMode_e.MODE_VFD, cComm.VfdMode)
            ' All three calls report into the same eStatus, which is checked once after them.
            cComm.GetVfdInfo(eStatus) : cComm.GetSwVersion(eStatus) : cComm.GetSerialNumber(1, eStatus)
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, eStatus)
            Assert.Equal(VfdMachineCode.ID_E800, cComm.MachineCode)
            ' The ROM number is split over sRomNo and sRomNoSub, so they are joined before
            ' comparing.
            Assert.Equal("7201A", cComm.VfdVersion(0).sRomNo & cComm.VfdVersion(0).sRomNoSub)
            Assert.Equal("2.07", cComm.VfdVersion(0).sLocalVersion)
            Assert.Equal(105, cComm.BootVersion(0))
            ' The serial read by GetSerialNumber comes back through Class_Communication's default
            ' indexer keyed by CommandIndex_e.
            Assert.Equal("E840N0000001", cComm(CommandIndex_e.MODEL_COMM_SERIAL))

            Dim ulValue As UInteger
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.EromWrite(&H100, &H1234))
            ' PrWrite then PrRead of parameter 79 is a round trip, and the value 2 must come back.
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.PrWrite(79, 2))
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.PrRead(79, ulValue))
            Assert.Equal(2UI, ulValue)
            Assert.Equal(CUShort(&H1234), oStandIn.Drives(0).Eeprom(&H100))

            ' The drive is still in VFD mode here, so RunBootSession takes its StartBootProgram
            ' branch.
            RunBootSession(cComm, oStandIn.Drives(0))
        End Using
    End Sub

    <Fact>
    Public Sub Usb_BootSessionOfOneArea()
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1")
            Dim oPicked As WD_API.Class_UsbDevice = Nothing
            ' Only the attach callback is given; Watch checks the detach callback for Nothing
            ' before calling it. The callback runs on the manager's thread, so the test polls
            ' oPicked.
            Using oManager As New WD_API.Class_UsbDeviceManager(Sub(p) oPicked = p, Nothing, Nothing, 1747, 7776, "EZSocketInv", "")
                Assert.True(PumpUntil(Function() oPicked IsNot Nothing))
                Dim cComm As New Class_Communication With {.VfdUSB = New Class_Usb(oPicked)}
                cComm.CheckVfdMode(VfdCommType_e.COMM_TYPE_USB)
                Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.GetVfdInfo())

                ' StartBootProgram must make the drive attach again. Watch creates a new
                ' Class_UsbDevice for each ATTACH line, so oPicked is cleared first and the new
                ' device is wrapped in a new Class_Usb.
                oPicked = Nothing
                cComm.StartBootProgram()
                Assert.True(PumpUntil(Function() oPicked IsNot Nothing))
                cComm.VfdUSB = New Class_Usb(oPicked)
                cComm.CheckVfdMode(VfdCommType_e.COMM_TYPE_USB)
                ' The drive is now in boot mode, so RunBootSession takes its else branch and reads
                ' the model info once.
                RunBootSession(cComm, oStandIn.Drives(0))
            End Using
        End Using
    End Sub

    ''' <summary>One area written encrypted, as UpdateFirmware and InstallProgram do it.</summary>
    Private Shared Sub RunBootSession(ByVal cComm As Class_Communication, ByVal oDrive As DriveStandIn.Drive)
        ' Attempts made before the drive has switched to boot mode may fail, so BootReadModelInfo
        ' is retried until it succeeds.
        If cComm.VfdMode = VfdMode_e.MODE_VFD Then
            cComm.StartBootProgram()
            Assert.True(PumpUntil(Function() cComm.BootReadModelInfo() = ErrorCode_e.WD_USBD_STATUS_SUCCESS))
        Else
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootReadModelInfo())
        End If
        Dim stFile As Class_VfdInfo.VfdFile_t
        ' The packed sample_e800.ini is decrypted into stFile, and only its first firmware area is
        ' sent below.
        Call New Class_Decrypt().DecryptVfdFile(VfdPacker.VfdPacker.Pack(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_e800.ini")), stFile, False)
        Dim stArea As Class_VfdInfo.Firmware_t = stFile.aucFirmwareData(0)
        ' The IV goes in front of the encrypted data. The test counts it as 16 bytes: the first
        ' write's 16 + 1024 bytes then hold 1024 firmware bytes, which is why the second write
        ' starts at ulTopAddr + 1024.
        Dim aucSend As Byte() = stArea.stData.aucCBCIV.Concat(stArea.stData.aucCryptFirmware).ToArray()
        Dim stStatus As CmdStatus_t

        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootInitMode())
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootJudgeModelInfo())
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootWriteMemory(&H60000, New Byte(15) {}, 16))
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootCommandSetting(1, 1))
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootCommandStart())
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootClearFlash())
        ' The erase runs on the drive, and this loop ends only when RunState reads 0.
        Do
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootCommandStatus(stStatus))
        Loop Until stStatus.RunState = 0
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootWriteVerifyData(stArea.ulTopAddr, 0, aucSend.Take(16 + 1024).ToArray()))
        ' This call differs from the first in its second argument, UInteger.MaxValue instead of 0,
        ' and it sends every byte after the first 1040.
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootWriteVerifyData(stArea.ulTopAddr + 1024UI, UInteger.MaxValue, aucSend.Skip(16 + 1024).ToArray()))
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootJudgeCRC())
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootCommandEnd())
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cComm.BootReset())

        ' Area 1's flash must equal the plain bytes in sample_area1.bin, so the drive must have
        ' decrypted what it was sent.
        Dim aucFlash As Byte() = oDrive.Flash(1).Values.ToArray()
        Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_area1.bin")), aucFlash)
    End Sub

    <Fact>
    Public Sub Rules_StationPollAndBootModeDetection()
        ' Drive usb1 answers as station 3, and usb2 starts in boot mode.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1;Station=3", "usb2;Mode=Boot")
            Dim lstDevices As New List(Of WD_API.Class_UsbDevice)
            Using oManager As New WD_API.Class_UsbDeviceManager(Sub(p)
                                                                    ' The callback runs on the manager's thread while
                                                                    ' the test thread reads Count, so both sides share
                                                                    ' the lock.
                                                                    SyncLock lstDevices
                                                                        lstDevices.Add(p)
                                                                    End SyncLock
                                                                End Sub, Nothing, Nothing, 1747, 7776, "EZSocketInv", "")
                Assert.True(PumpUntil(Function() lstDevices.Count = 2))
                ' Sorting by location is expected to put the Station=3 drive at index 0 and the
                ' boot-mode drive at index 1.
                Dim acComm As Class_Communication() = lstDevices.OrderBy(Function(p) p.DeviceLocationInfo()).Select(Function(p) New Class_Communication With {.VfdUSB = New Class_Usb(p)}).ToArray()
                acComm(0).CheckVfdMode(VfdCommType_e.COMM_TYPE_USB)
                acComm(1).CheckVfdMode(VfdCommType_e.COMM_TYPE_USB)

                Assert.Equal(VfdMode_e.MODE_VFD, acComm(0).VfdMode)
                Assert.Equal(3, acComm(0).StationNo)
                Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, acComm(0).GetVfdInfo())
                acComm(0).StationNo = 4
                ' With station 4 set, the drive at station 3 must answer with a NAK, not stay
                ' silent.
                Assert.Equal(ErrorCode_e.VFD_NAK_ERR, acComm(0).GetVfdInfo())

                Assert.Equal(VfdMode_e.MODE_BOOT, acComm(1).VfdMode)
                ' The machine code is known after CheckVfdMode even for a drive in boot mode.
                Assert.Equal(VfdMachineCode.ID_E800, acComm(1).MachineCode)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Rules_ChecksumNakAndBootErrorWords()
        ' The second Ethernet drive starts in boot mode with a Fail setting, and the USB drive is
        ' used only for the frame test.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("eth1;IpAddr=127.0.0.22", "eth2;IpAddr=127.0.0.23;Mode=Boot;Fail=0x90", "usb1")
            Dim oPicked As WD_API.Class_UsbDevice = Nothing
            Using oManager As New WD_API.Class_UsbDeviceManager(Sub(p) oPicked = p, Nothing, Nothing, 1747, 7776, "EZSocketInv", "")
                Assert.True(PumpUntil(Function() oPicked IsNot Nothing))
                Dim aucFrame As Byte() = {0, 0, 10, 0, 5, AscW("6"c), AscW("4"c), AscW("0"c), AscW("5"c), AscW("0"c), AscW("0"c), AscW("0"c), AscW("0"c), AscW("0"c)}
                Dim aucReply As Byte() = Nothing
                ' This fixed frame must give VFD_SUMCHECK_ERR from DataSendReceive.
                Assert.Equal(ErrorCode_e.VFD_SUMCHECK_ERR, New Class_Usb(oPicked).DataSendReceive(aucFrame, aucFrame.Length, aucReply, 1))
            End Using

            ' A boot command sent to a drive in VFD mode gives VFD_PROTOCOL_ERR.
            Assert.Equal(ErrorCode_e.VFD_PROTOCOL_ERR, NewEthernetComm("127.0.0.22").BootInitMode())

            Dim cBoot As Class_Communication = NewEthernetComm("127.0.0.23")
            Assert.Equal(VfdMode_e.MODE_BOOT, cBoot.VfdMode)
            Assert.Equal(ErrorCode_e.VFD_BOOT_PROGRAM_ERR, cBoot.BootClearFlash())
            cBoot.InstallID = 1234
            ' With InstallID set to 1234, BootJudgeModelInfo must refuse the drive.
            Assert.Equal(ErrorCode_e.VFD_BOOT_NOT_SUPPORT_VFD, cBoot.BootJudgeModelInfo())
        End Using

        ' No answer to the boot request (here no transport at all) is resent, not read
        Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, New Class_Communication().StartBootProgram())
    End Sub

    <Fact>
    Public Sub Rules_EthernetSequenceNumberAndTimeout()
        Using oPeer As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Parse("127.0.0.24"), 5001))
            Dim cEther As New Class_Ethernet With {.LocalIpAddr = "127.0.0.1", .IpAddr = "127.0.0.24"}
            Dim aucRequest As Byte() = Text.Encoding.ASCII.GetBytes("x")
            Dim aucReply As Byte() = Nothing
            Dim iSize As Integer = 1
            ' The peer answers one request with its sequence number plus iShift, after iDelay ms
            Dim answer = Function(iShift As Integer, iDelay As Integer) Threading.Tasks.Task.Run(
                             Sub()
                                 Dim oFrom As New Net.IPEndPoint(Net.IPAddress.Any, 0)
                                 Dim aucGot As Byte() = oPeer.Receive(oFrom)
                                 ' The 42-byte reply carries the request's bytes 35 and 36 in its
                                 ' bytes 37 and 38, with iShift added to the first. A shift of 1
                                 ' gives a reply that does not match.
                                 Dim aucBack(41) As Byte
                                 aucBack(37) = CByte(aucGot(35) + iShift)
                                 aucBack(38) = aucGot(36)
                                 Threading.Thread.Sleep(iDelay)
                                 oPeer.Send(aucBack, aucBack.Length, oFrom)
                             End Sub)
            Dim oAnswer = answer(1, 0)
            ' A reply whose sequence number does not match must give VFD_COMMUNICATION_ERR.
            Assert.Equal(ErrorCode_e.VFD_COMMUNICATION_ERR, cEther.SendReceive(aucRequest, aucReply, iSize, 2000))
            ' Waiting lets the peer finish its Receive before the next task reads from the same
            ' socket.
            oAnswer.Wait()

            ' Without a timeout argument the Timeout property (1000 ms) is waited
            oAnswer = answer(0, 100)
            iSize = 1
            Assert.Equal(ErrorCode_e.WD_USBD_STATUS_SUCCESS, cEther.SendReceive(aucRequest, aucReply, iSize))
            oAnswer.Wait()

            iSize = 1
            ' No answer task is started, so nothing replies and the 300 ms wait ends in
            ' VFD_TIMEOUT_ERR.
            Assert.Equal(ErrorCode_e.VFD_TIMEOUT_ERR, cEther.SendReceive(aucRequest, aucReply, iSize, 300))
        End Using
    End Sub

End Class
