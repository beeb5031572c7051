Imports VFD_Update_Tool2.Class_VfdInfo

''' <summary>
''' Install: selecting drives, the update sequence of Btn_Install_Click over USB and Ethernet
''' against the drive stand-in, the install log, and the rules the sequence rests on.
''' </summary>
Public Class InstallTests

    ''' <summary>
    ''' Runs the whole install path of the main window against DriveStandIn drives started per test.
    ''' The drives are listed, the sample file is read and drives are checked, then
    ''' Btn_Install_Click runs the update while the test pumps window messages. Afterwards each test
    ''' checks the grid's status column, the flash areas and EEPROM words that DriveStandIn
    ''' recorded, and, where enabled, the CSV install log. Other tests check the rules around the
    ''' sequence: which rows can be checked, what an empty or declined install does, a refused boot
    ''' version, and the log file naming when files are locked.
    ''' </summary>
    Private Shared ReadOnly SAMPLE As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_e800.ini")

    Private Shared Function StatusOf(ByVal oForm As Form_Main, ByVal iRow As Integer) As String
        ' Column 10 of the grid holds the status text each row gets from the update.
        Return CStr(oForm.DataGridView_VFD.Rows(iRow).Cells(10).Value)
    End Function

    ''' <summary>
    ''' Reads the sample file, checks every installable drive and runs Execute; the window refuses
    ''' to close while the update runs.
    ''' </summary>
    Private Shared Sub InstallSample(ByVal oForm As Form_Main)
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vfd")
        ' A fresh GUID-named copy of the packed sample keeps each install independent of the
        ' others.
        File.WriteAllBytes(sFile, VfdPacker.VfdPacker.Pack(SAMPLE))
        oForm.TBox_Firmware.Text = sFile
        RunHandler(oForm, "Btn_ReadVfdFile_Click")
        RunHandler(oForm, "Button_SelectAllVFDs_Click")
        ' Yes answers every message box shown during the install, including its confirmation.
        Using New MessageBoxAnswer(DialogResult.Yes)
            RunHandler(oForm, "Btn_Install_Click", EventArgs.Empty)
            ' Closing while the update runs must be refused, so the form is not disposed.
            oForm.Close()
            Assert.False(oForm.IsDisposed)
            ' The update is over once Execute or Read is enabled again; PumpUntil keeps handling
            ' the form's messages for up to 180 seconds while waiting.
            Assert.True(PumpUntil(Function() oForm.Button_ExecuteUpdate.Enabled OrElse oForm.Button_ReadVfdFile.Enabled, 180))
        End Using
    End Sub

    <Fact>
    Public Sub Usb_InstallsIntoTheCheckedDrivesAndLogsThem()
        Dim sLog As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1", "usb2"), oForm As Form_Main = NewMainWindow()
            oForm.TBox_InstallLog.Text = sLog
            oForm.CheckBox_UpdateLogFile.Checked = True
            oForm.CheckBox_ClearParameter.Checked = True
            oForm.CheckBox_ClearAlarmHistory.Checked = True
            ' Rows appear only after the form has found the drives, so the test waits until both
            ' are listed.
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 2))

            InstallSample(oForm)

            For iRow As Integer = 0 To 1
                Assert.StartsWith("Success", StatusOf(oForm, iRow))
                ' Cell 6 shows the version the drive reports after the update.
                Assert.Equal("7201B(2.10)", oForm.DataGridView_VFD.Rows(iRow).Cells(6).Value)
            Next
            ' Area 1 of the first drive's flash holds exactly the plain area 1 image.
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_area1.bin")), oStandIn.Drives(0).Flash(1).Values.ToArray())
            Assert.Equal(CUShort(1), oStandIn.Drives(1).Eeprom(&H100))
        End Using
        ' The log is read only after the Using block, once the form and DriveStandIn are disposed.
        Dim asLog As String() = File.ReadAllLines(sLog, Text.Encoding.Default)
        ' One header line plus one line per drive gives three lines.
        Assert.Equal(3, asLog.Length)
        Assert.StartsWith("""Date"",""Time"",""Result""", asLog(0))
        ' The two data lines are joined, so the check holds whichever drive was logged first.
        Assert.Contains(",""Success"",""FR-E820-0.75K(5A)-1"",""E820U0000001"","""",""02"",""02"",""True"",""True"",""USB""", asLog(1) & asLog(2))
    End Sub

    <Fact>
    Public Sub Rules_AFailingStepStopsOnlyThatDrive()
        ' Fail=8FA5 is a setting for the first drive only; the second is a plain usb2.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1;Fail=8FA5", "usb2"), oForm As Form_Main = NewMainWindow()
            oForm.CheckBox_UpdateLogFile.Checked = False
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 2))
            ' Sorting ascending by serial puts usb1 in row 0, which fixes the failing drive's row
            ' index.
            oForm.DataGridView_VFD.Sort(oForm.DataGridView_VFD.Columns(2), ComponentModel.ListSortDirection.Ascending)

            InstallSample(oForm)

            Assert.Equal("Update failed(#8100)", StatusOf(oForm, 0))
            ' A failed row is marked in (255,128,128) and a successful one in (64,192,255).
            Assert.Equal(Color.FromArgb(255, 128, 128), oForm.DataGridView_VFD.Rows(0).Cells(1).Style.BackColor)
            ' The first drive has no EEPROM writes and no area 1 flash, so its failure came before
            ' any write, while the second drive still completed.
            Assert.Empty(oStandIn.Drives(0).Eeprom)
            Assert.False(oStandIn.Drives(0).Flash.ContainsKey(1))
            Assert.StartsWith("Success", StatusOf(oForm, 1))
            Assert.Equal(Color.FromArgb(64, 192, 255), oForm.DataGridView_VFD.Rows(1).Cells(1).Style.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub Ethernet_InstallsIntoTheCheckedDrives()
        ' EthernetTests.NewEthernetWindow and EthernetTests.Scan list the two Ethernet drives; the
        ' callback sets the scan dialog to broadcast with a wait time of 1.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("eth1", "eth2"), oForm As Form_Main = EthernetTests.NewEthernetWindow()
            oForm.CheckBox_UpdateLogFile.Checked = False
            EthernetTests.Scan(oForm, Sub(oDialog)
                                          CType(oDialog.Controls.Find("RadioButton_Broardcast", True)(0), RadioButton).Checked = True
                                          oDialog.Controls.Find("TextBox_Waittime_for_Reset", True)(0).Text = "1"
                                      End Sub)
            Assert.Equal(2, oForm.DataGridView_VFD.RowCount)

            InstallSample(oForm)

            For iRow As Integer = 0 To 1
                Assert.StartsWith("Success", StatusOf(oForm, iRow))
            Next
            ' On Ethernet the test checks area 2 of the second drive against sample_area2.bin.
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_area2.bin")), oStandIn.Drives(1).Flash(2).Values.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Rules_SelectionOlderVersionsAndExecuteChecks()
        ' The second drive gets its own Area1 setting, and the third is a copy of usb2 with its
        ' own name, serial, location and VfdCode.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1", "usb2;Area1=7201,2,210", "usb2;Name=usb3;Serial=A820U0000003;Location=Port_#0003.Hub_#0001;VfdCode=0x10000000"),
              oForm As Form_Main = NewMainWindow()
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 3))
            ' Sorting descending by serial gives the fixed row order usb2, usb1, usb3 that the
            ' next line checks.
            oForm.DataGridView_VFD.Sort(oForm.DataGridView_VFD.Columns(2), ComponentModel.ListSortDirection.Descending)
            Assert.Equal({"E820U0000002", "E820U0000001", "A820U0000003"}, oForm.DataGridView_VFD.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(2).Value)))
            oForm.TBox_Firmware.Text = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vfd")
            File.WriteAllBytes(oForm.TBox_Firmware.Text, VfdPacker.VfdPacker.Pack(SAMPLE))
            RunHandler(oForm, "Btn_ReadVfdFile_Click")
            Dim fnChecked = Function() oForm.DataGridView_VFD.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CBool(r.Cells(0).Value)).ToArray()
            ' CheckBoxEnabled is private, so it is called through reflection with the row index.
            Dim fnClickable = Function(iRow As Integer) CBool(GetType(Form_Main).GetMethod("CheckBoxEnabled", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {iRow}))

            ' Select Old checks only the usb1 row; the usb2 row with its changed Area1 setting and
            ' the usb3 row stay unchecked.
            RunHandler(oForm, "Button_SelectOldVFDs_Click")
            Assert.Equal({False, True, False}, fnChecked())
            Assert.True(oForm.Button_ExecuteUpdate.Enabled)
            ' Select All checks every row except the usb3 row, which CheckBoxEnabled reports as
            ' not clickable.
            RunHandler(oForm, "Button_SelectAllVFDs_Click")
            Assert.Equal({True, True, False}, fnChecked())
            Assert.False(fnClickable(2))
            RunHandler(oForm, "Button_ClearSelectVfds_Click")
            Assert.Equal({False, False, False}, fnChecked())
            ' With nothing checked, Execute is disabled again.
            Assert.False(oForm.Button_ExecuteUpdate.Enabled)

            Using oAnswer As New MessageBoxAnswer(DialogResult.No)
                ' The first install has nothing checked and gives ERR#5000; the second shows the
                ' confirmation DialogMessage_01, which is answered No.
                RunHandler(oForm, "Btn_Install_Click")
                RunHandler(oForm, "Button_SelectOldVFDs_Click")
                RunHandler(oForm, "Btn_Install_Click")
                Assert.Equal({"No VFD is selected.(ERR#5000)", GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_01")}, oAnswer.Messages)
            End Using
            ' Read is enabled, the usb1 row has no status and the first drive has no EEPROM
            ' writes, so the No answer started nothing.
            Assert.True(oForm.Button_ReadVfdFile.Enabled)
            Assert.Equal("", StatusOf(oForm, 1))
            Assert.Empty(oStandIn.Drives(0).Eeprom)
        End Using
        ' In admin mode a drive with the same VfdCode is checkable.
        Using oForm As Form_Main = NewMainWindow(ApplicationMode_e.AdminMode), oStandIn As DriveStandIn.StandIn = NewStandIn("usb1;VfdCode=0x10000000")
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 1))
            Assert.True(CBool(GetType(Form_Main).GetMethod("CheckBoxEnabled", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {0})))
        End Using
    End Sub

    <Fact>
    Public Sub Rules_BootVersionFloorInNormalMode()
        ' Boot=104,1,1 gives the only drive a boot version that normal mode refuses with #7000,
        ' before any EEPROM write.
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1;Boot=104,1,1"), oForm As Form_Main = NewMainWindow()
            oForm.CheckBox_UpdateLogFile.Checked = False
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 1))

            InstallSample(oForm)

            Assert.Equal("This VFD version is not supported(#7000)", StatusOf(oForm, 0))
            Assert.Empty(oStandIn.Drives(0).Eeprom)
        End Using
    End Sub

    <Fact>
    Public Sub Rules_ALogFileThatCannotBeOpenedGetsTheNextFreeName()
        Dim sLog As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Dim sNext As String = sLog.Replace(".csv", "_(1).csv")
        ' Both the log file and its first numbered name exist and are held with FileShare.None, so
        ' SaveLogData can open neither of them.
        File.WriteAllText(sLog, "")
        File.WriteAllText(sNext, "")
        Using oForm As Form_Main = NewMainWindow(),
              oLocked As New FileStream(sLog, FileMode.Open, FileAccess.ReadWrite, FileShare.None),
              oLockedToo As New FileStream(sNext, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Dim oDrive As New Class_VfdInfo With {.DeviceStatus = DeviceStatus_e.UpdateFailed, .StatusMsg = "failed", .InstallDate = "2026/12/15", .InstallTime = "10:00:00"}
            ' SaveLogData is private and takes the log path and one drive, so it is invoked
            ' directly without running an install.
            GetType(Form_Main).GetMethod("SaveLogData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {sLog, oDrive})
        End Using
        ' The entry lands in the _(2) name, the next one after the two locked files, and that new
        ' file holds a header and the drive's line.
        Dim asLog As String() = File.ReadAllLines(sLog.Replace(".csv", "_(2).csv"), Text.Encoding.Default)
        Assert.Equal(2, asLog.Length)
        ' The line starts with the drive's date, time and status message, each quoted.
        Assert.StartsWith("""2026/12/15"",""10:00:00"",""failed"",", asLog(1))
    End Sub

End Class
