' Handles the install button for the checked drives. It first checks that at least one grid row is
' checked and asks for confirmation, asking a second time if a checked drive has a nonzero
' TgtAndFileInfo. With Ethernet selected, it also needs an Ethernet adapter. It then locks sorting
' and controls, marks the checked rows and snapshots their versions and install time. Next it runs
' nine install steps: each step starts one task per entry of _lstVfdInfo, all of them are awaited
' before the next step begins, and each step receives the previous step's result array. Finally it
' saves logs for drives that finished, restores the controls and sorting, and refreshes the grid.
Partial Public Class Form_Main

    ''' <summary>
    ''' Awaiting from this UI event handler resumes on the UI thread after each step, while the
    ''' InstallSequence_Step functions run on thread-pool threads through Task.Run.
    ''' </summary>
    Private Async Sub Btn_Install_Click(sender As Object, e As EventArgs) Handles Button_ExecuteUpdate.Click
        Dim eResult1 As Class_Communication.ErrorCode_e()
        Dim eResult2 As Class_Communication.ErrorCode_e()
        Dim eResult3 As Class_Communication.ErrorCode_e()
        Dim eResult4 As Class_Communication.ErrorCode_e()
        Dim eResult5 As Class_Communication.ErrorCode_e()
        Dim eResult6 As Class_Communication.ErrorCode_e()
        Dim eResult7 As Class_Communication.ErrorCode_e()
        Dim eResult8 As Class_Communication.ErrorCode_e()
        Dim lstTask1 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask2 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask3 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask4 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask5 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask6 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask7 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask8 As New List(Of Task(Of Class_Communication.ErrorCode_e))
        Dim lstTask9 As New List(Of Task(Of Class_Communication.ErrorCode_e))

        ' Clearing the current cell takes the grid out of its current cell, so a checkbox the user
        ' just clicked is read as its committed value by the count below.
        DataGridView_VFD.CurrentCell = Nothing

        ' The count reads the grid's checkbox cells, but the later loops decide which drives to
        ' update from each _lstVfdInfo entry's CheckBox property.
        Dim iCheckCount As Integer = 0
        For iRow As Integer = 0 To DataGridView_VFD.RowCount - 1
            If CBool(DataGridView_VFD.Rows(iRow).Cells(ColumnIndex_e.CheckBox).Value) Then
                iCheckCount += 1
            End If
        Next

        If iCheckCount = 0 Then
            Using cMsgBox As New Class_MsgBox(Me)
                ' The code is shown as hex with four digits: Error_VFD_Not_Selected gives "(ERR#5000)".
                MessageBox.Show(Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_09", "") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_VFD_Not_Selected).ToString("X4") & ")", Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_09", ""), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Exit Sub
            End Using
        End If

        Using cMsgBox As New Class_MsgBox(Me)
            If MessageBox.Show(Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_01", ""), Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_01", ""), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                CType(sender, Button).Enabled = True
                Exit Sub
            End If

            Dim bTgtAndFileInfo As Boolean = False
            For i As Integer = 1 To _lstVfdInfo.Count
                With _lstVfdInfo(i - 1)
                    ' A single checked drive with a nonzero TgtAndFileInfo is enough to trigger
                    ' the extra confirmation (DialogMessage_16) below.
                    If .VfdComm.TgtAndFileInfo <> 0 And .CheckBox Then
                        bTgtAndFileInfo = True
                    End If
                End With
            Next

            If bTgtAndFileInfo AndAlso MessageBox.Show(Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_16", ""), Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_01", ""), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                CType(sender, Button).Enabled = True
                Exit Sub
            End If
        End Using

        ' The adapter check runs only when Ethernet is selected; if it fails, the state returns to
        ' Wait and no install work is started.
        If RBtn_Ethernet.Checked AndAlso Not UpdateEthernetAdapter(_tEthernetAdapter) Then
            Using cMsgBox As New Class_MsgBox(Me)
                MessageBox.Show(Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogMessage_10", "") & "(ERR#" & Convert.ToUInt16(Class_VfdInfo.AppErrorCode_e.Error_No_Ethernet_Adapter).ToString("X4") & ")", Library.GetIniValue(Class_Main.gastLanguageData.astMainWindow, "DialogCaption_10", ""), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Using
            _eInstallFlag = InstallStatus_e.Wait
            Exit Sub
        End If

        _eInstallFlag = InstallStatus_e.Updating
        ' Sorting stays off for the whole install because each step task addresses its drive by
        ' position in _lstVfdInfo, and reordering the list mid-install would change which entry an
        ' index refers to.
        _lstVfdInfo.IsSortable = False
        For Each col As DataGridViewColumn In DataGridView_VFD.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' The send block size defaults to 512 and is raised to 1024 only for Area1 firmware over
        ' Ethernet. For example, Area1 over USB gets 512, Area1 over Ethernet gets 1024, and any
        ' other area over Ethernet gets 512.
        For i As Integer = 0 To _tVfdFile.aucFirmwareData.Length - 1
            _tVfdFile.aucFirmwareData(i).usSendBlockSize = Class_VfdInfo.BLOCK_SIZE_512
            If RBtn_Ethernet.Checked And _tVfdFile.aucFirmwareData(i).eArea = Class_VfdInfo.InstallArea_e.Area1 Then
                _tVfdFile.aucFirmwareData(i).usSendBlockSize = Class_VfdInfo.BLOCK_SIZE_1024
            End If
        Next

        ChangeControl(False, ChangeControl_e.CONTRL_ALL)

        For Each row As DataGridViewRow In DataGridView_VFD.Rows
            If CBool(row.Cells(ColumnIndex_e.CheckBox).Value) Then
                row.Cells(ColumnIndex_e.UpdateStatus).Value = ""
                row.Cells(ColumnIndex_e.UpdateStatus).Style.ForeColor = Color.Black
                For Each cell As DataGridViewCell In row.Cells
                    ' Every cell of a row queued for update gets this yellow background; the
                    ' status text is cleared and set to black so earlier results are not shown.
                    cell.Style.BackColor = Color.FromArgb(255, 224, 16)
                Next
            End If
        Next
        DataGridView_VFD.Refresh()

        For i As Integer = 1 To _lstVfdInfo.Count
            With _lstVfdInfo(i - 1)
                If .CheckBox Then
                    ' All four version slots are copied through Library.ObjCopy into VfdVersionOld
                    ' before any step runs, so the pre-install versions stay available once
                    ' VfdVersion changes.
                    For j As Integer = 0 To 3
                        .VfdComm.VfdVersionOld(j) = Library.ObjCopy(Of Class_VfdInfo.SwVersion_t)(.VfdComm.VfdVersion(j))
                    Next
                    ' Install date and time come from two separate Now calls, formatted as
                    ' date-only and time-only strings.
                    .InstallDate = Now.ToString("yyyy/MM/dd")
                    .InstallTime = Now.ToString("HH:mm:ss")
                    .PrCleared = False
                    .ErrCleared = False
                End If
            End With
        Next

        For i As Integer = 1 To _lstVfdInfo.Count
            ' A fresh iIndex on each pass gives every lambda its own value; capturing the loop
            ' variable i would share one variable, and tasks starting later could read a changed
            ' value.
            Dim iIndex As Integer = i - 1
            lstTask1.Add(Task.Run(Function() InstallSequence_Step1(iIndex)))
        Next
        ' Task.WhenAll returns results in the order the tasks were added, so eResult1(k) belongs
        ' to _lstVfdInfo(k). That element is what step 2 for drive k reads.
        eResult1 = Await Task.WhenAll(lstTask1)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask2.Add(Task.Run(Function() InstallSequence_Step2(iIndex, eResult1)))
        Next
        eResult2 = Await Task.WhenAll(lstTask2)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask3.Add(Task.Run(Function() InstallSequence_Step3(iIndex, eResult2)))
        Next
        eResult3 = Await Task.WhenAll(lstTask3)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            ' Each step gets the result array of the step before it, indexed by drive.
            lstTask4.Add(Task.Run(Function() InstallSequence_Step4(iIndex, eResult3)))
        Next
        eResult4 = Await Task.WhenAll(lstTask4)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask5.Add(Task.Run(Function() InstallSequence_Step5(iIndex, eResult4)))
        Next
        eResult5 = Await Task.WhenAll(lstTask5)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask6.Add(Task.Run(Function() InstallSequence_Step6(iIndex, eResult5)))
        Next
        eResult6 = Await Task.WhenAll(lstTask6)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask7.Add(Task.Run(Function() InstallSequence_Step7(iIndex, eResult6)))
        Next
        eResult7 = Await Task.WhenAll(lstTask7)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask8.Add(Task.Run(Function() InstallSequence_Step8(iIndex, eResult7)))
        Next
        eResult8 = Await Task.WhenAll(lstTask8)

        For i As Integer = 1 To _lstVfdInfo.Count
            Dim iIndex As Integer = i - 1
            lstTask9.Add(Task.Run(Function() InstallSequence_Step9(iIndex, eResult8)))
        Next
        ' The last step's results are not kept; each drive's outcome is read afterwards from its
        ' DeviceStatus.
        Await Task.WhenAll(lstTask9)

        For i As Integer = 1 To _lstVfdInfo.Count
            ' A log is written only when the log-file option is checked and the drive ended as
            ' UpdateSuccessful or UpdateFailed, so drives in any other status get no log.
            If (_lstVfdInfo(i - 1).DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateSuccessful Or _lstVfdInfo(i - 1).DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed) AndAlso CheckBox_UpdateLogFile.Checked Then
                SaveLogData(TBox_InstallLog.Text, _lstVfdInfo(i - 1))
            End If
        Next

        ' The controls and the column sort modes are restored only after all nine steps and the
        ' log saving have finished.
        ChangeControl(True, ChangeControl_e.CONTRL_ALL)
        _eInstallFlag = InstallStatus_e.Wait
        _lstVfdInfo.IsSortable = True
        For Each col As DataGridViewColumn In DataGridView_VFD.Columns
            col.SortMode = DataGridViewColumnSortMode.Automatic
        Next
        UpdateDataGridView()
        TBox_Firmware.Select()
        DataGridView_VFD.CurrentCell = Nothing
    End Sub

    '========================================================================================
    Public Enum ChangeControl_e As Integer
        ''' <summary>
        ''' CONTRL_ALL is the value used in this file, to disable and re-enable every control around
        ''' an install.
        ''' </summary>
        CONTRL_ALL = 0
        CONTRL_SCAN
    End Enum

    ''' <summary>
    ''' The values index DataGridView_VFD cells directly, so their order has to match the grid's
    ''' column order; CheckBox is column 0 and UpdateStatus follows the four version columns.
    ''' </summary>
    Private Enum ColumnIndex_e As Integer
        CheckBox = 0
        ModelName           '1
        SerialNumber        '2
        UsbLocation
        IpAddress
        Version
        Version1
        Version2
        Version3
        Version4
        UpdateStatus
    End Enum

    Private Delegate Sub D_ATTACH_GUI_CALLBACK(pDev As Class_UsbDevice)
    Private Delegate Sub D_DETACH_GUI_CALLBACK(pDev As Class_UsbDevice)
    Public Delegate Sub Delegate_InstallProgress(iIndex As Integer, sMsg As String)

    ''' <summary>
    ''' Wait is set when the handler ends or bails out after the adapter check, and Updating is set
    ''' for the whole install sequence.
    ''' </summary>
    Private Enum InstallStatus_e As Integer
        Wait = 0
        Updating
        Searching
    End Enum

    Private Enum ListViewControl_e As Integer
        Create = 0
        Add
        Update
        Delete
    End Enum
End Class
