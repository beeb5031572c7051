''' <summary>
''' The nine steps of the update that Btn_Install_Click runs, one task per drive. Each step hands
''' the drive's result of the step before it to the form's own step.
''' </summary>
Partial Public Class Form_Main

    ''' <summary>
    ''' Step 1 has no earlier result, so it passes only the index and the parameter-clear checkbox.
    ''' ParameterCheck returns success for unchecked drives after its 500 ms pause.
    ''' </summary>
    Private Function InstallSequence_Step1(ByVal iIndex As Integer) As Class_Communication.ErrorCode_e
        Return ParameterCheck(iIndex, CheckBox_ClearParameter.Checked)
    End Function

    ''' <summary>
    ''' aeResult is the whole array from the previous Task.WhenAll, and iIndex picks this drive's
    ''' entry because WhenAll keeps list order. ReleaseLevel3 returns a nonsuccess earlier code
    ''' unchanged.
    ''' </summary>
    Private Function InstallSequence_Step2(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return ReleaseLevel3(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step3(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return EepromWrite(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step4(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return StartBootProgram(iIndex, aeResult(iIndex))
    End Function

    ''' <summary>
    ''' WaitBootProgram polls only drives that StartBootProgram left in StartBootPRG. It fails with
    ''' VFD_NOT_BOOT_STARTED once the elapsed minutes reach WAITTIME_BOOT_START_M.
    ''' </summary>
    Private Function InstallSequence_Step5(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return WaitBootProgram(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step6(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return UpdateFirmware(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step7(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return VfdReset(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step8(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        Return WaitVfdProgram(iIndex, aeResult(iIndex))
    End Function

    Private Function InstallSequence_Step9(ByVal iIndex As Integer, ByVal aeResult As Class_Communication.ErrorCode_e()) As Class_Communication.ErrorCode_e
        ' Both checkboxes are read when this step runs. ChangeControl(False) disabled them for the
        ' whole run, so they still hold the values set before the update began.
        Dim bPrClear As Boolean = CheckBox_ClearParameter.Checked
        Dim bErrClear As Boolean = CheckBox_ClearAlarmHistory.Checked
        Return VfdPrClear(iIndex, bPrClear, bErrClear, aeResult(iIndex))
    End Function

End Class
