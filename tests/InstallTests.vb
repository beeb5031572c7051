Imports VFD_Update_Tool2.Class_VfdInfo

''' <summary>
''' Install: selecting drives, the update sequence of Btn_Install_Click over USB and Ethernet
''' against the drive stand-in, the install log, and the rules the sequence rests on.
''' </summary>
Public Class InstallTests

    Private Shared ReadOnly SAMPLE As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_e800.ini")

    Private Shared Function StatusOf(ByVal oForm As Form_Main, ByVal iRow As Integer) As String
        Return CStr(oForm.DataGridView_VFD.Rows(iRow).Cells(10).Value)
    End Function

    ''' <summary>Reads the sample file, checks every installable drive and runs Execute.</summary>
    Private Shared Sub InstallSample(ByVal oForm As Form_Main)
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vfd")
        File.WriteAllBytes(sFile, VfdPacker.VfdPacker.Pack(SAMPLE))
        oForm.TBox_Firmware.Text = sFile
        RunHandler(oForm, "Btn_ReadVfdFile_Click")
        RunHandler(oForm, "Button_SelectAllVFDs_Click")
        Using New MessageBoxAnswer(DialogResult.Yes)
            RunHandler(oForm, "Btn_Install_Click", EventArgs.Empty)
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
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 2))

            InstallSample(oForm)

            For iRow As Integer = 0 To 1
                Assert.StartsWith("Success", StatusOf(oForm, iRow))
                Assert.Equal("7201B(2.10)", oForm.DataGridView_VFD.Rows(iRow).Cells(6).Value)
            Next
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_area1.bin")), oStandIn.Drives(0).Flash(1).Values.ToArray())
            Assert.Equal(CUShort(1), oStandIn.Drives(1).Eeprom(&H100))
        End Using
        Dim asLog As String() = File.ReadAllLines(sLog, Text.Encoding.Default)
        Assert.Equal(3, asLog.Length)
        Assert.StartsWith("""Date"",""Time"",""Result""", asLog(0))
        Assert.Contains(",""Success"",""FR-E820-0.75K(5A)-1"",""E820U0000001"","""",""02"",""02"",""True"",""True"",""USB""", asLog(1) & asLog(2))
    End Sub

End Class
