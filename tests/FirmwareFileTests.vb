Imports VFD_Update_Tool2.Class_VfdInfo

''' <summary>
''' Firmware files: the Read job, DecryptVfdFile's checks and the S-record calls. The input is made
''' by the packer stand-in from descriptions like stubs/VfdPacker/sample_e800.ini.
''' </summary>
Public Class FirmwareFileTests

    ''' <summary>
    ''' Checks how firmware files are read, from the Read button of the main window down to
    ''' DecryptVfdFile and the S-record reader and writer. Each test builds its input with
    ''' VfdPacker.Pack from the sample description in the base directory. Where the form needs a
    ''' path, the bytes go to a uniquely named temp file, and the test then runs the form's private
    ''' handler; otherwise it calls the class directly. The decrypt tests break one byte of a
    ''' known-good image at a time, so each expected error code is tied to that single byte.
    ''' </summary>
    Private Shared ReadOnly SAMPLE As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_e800.ini")

    ''' <summary>
    ''' Each call writes to a new GUID-named file in the temp folder, so no two tests share an input
    ''' file.
    ''' </summary>
    Private Shared Function WriteSample(ByVal aucData As Byte()) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vfd")
        File.WriteAllBytes(sFile, aucData)
        Return sFile
    End Function

    ''' <summary>The sample description, unencrypted, so that single headers can be broken.</summary>
    Private Shared Function PackPlain() As Byte()
        Dim sIni As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        ' Turning Encrypt=1 into Encrypt=0 leaves the header texts readable so they can be found
        ' and broken. Prefixing each Data= value with the base directory lets the data paths
        ' resolve from the test output folder, although the ini now lies in the temp folder.
        File.WriteAllText(sIni, File.ReadAllText(SAMPLE).Replace("Encrypt=1", "Encrypt=0").Replace("Data=", "Data=" & AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar))
        Return VfdPacker.VfdPacker.Pack(sIni)
    End Function

    <Fact>
    Public Sub Read_ShowsModelAndVersion()
        Using oForm As Form_Main = NewMainWindow()
            oForm.TBox_Firmware.Text = WriteSample(VfdPacker.VfdPacker.Pack(SAMPLE))
            ' The Read button is already enabled once the firmware path is filled in, before
            ' anything is read.
            Assert.True(oForm.Button_ReadVfdFile.Enabled)

            RunHandler(oForm, "Btn_ReadVfdFile_Click")

            Assert.Equal("FR-E800 sample firmware", oForm.TBox_Model.Text)
            Assert.Equal("02", oForm.TBox_Version.Text)
            ' Only a successful read enables Select All, which the install tests rely on.
            Assert.True(oForm.Button_SelectAllVFDs.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Read_MissingOrBrokenFile_ShowsTheErrorWithItsCode()
        Dim aucBroken As Byte() = VfdPacker.VfdPacker.Pack(SAMPLE)
        ' Xor with &H55 always changes the byte 20 bytes before the end, so the file still exists
        ' but no longer reads.
        aucBroken(aucBroken.Length - 20) = aucBroken(aucBroken.Length - 20) Xor &H55
        Using oForm As Form_Main = NewMainWindow(), oAnswer As New MessageBoxAnswer(DialogResult.OK)
            oForm.TBox_Firmware.Text = WriteSample(aucBroken)
            RunHandler(oForm, "Btn_ReadVfdFile_Click")
            oForm.TBox_Firmware.Text = Path.Combine(Path.GetTempPath(), "missing.vfd")
            RunHandler(oForm, "Btn_ReadVfdFile_Click")

            Assert.Equal(2, oAnswer.Messages.Count)
            ' For the broken file only the message prefix is fixed and its error number is not
            ' pinned; the missing file gives the fixed ERR#1004.
            Assert.StartsWith("The firmware file cannot be read.(ERR#", oAnswer.Messages(0))
            Assert.Equal("The firmware file cannot be found.(ERR#1004)", oAnswer.Messages(1))
            ' After both failures the model box stays empty and Select All stays disabled.
            Assert.Equal("", oForm.TBox_Model.Text)
            Assert.False(oForm.Button_SelectAllVFDs.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DecryptVfdFile_RefusesBrokenFiles()
        Dim aucGood As Byte() = PackPlain()
        Dim stFile As VfdFile_t
        ' ASCII decoding turns every byte into exactly one character, so the index of the first
        ' VFD.FILE text is also its byte offset in the image.
        Dim iFirstBlock As Integer = Text.Encoding.ASCII.GetString(aucGood).IndexOf("VFD.FILE")

        ' Each case clones the good image and changes a single byte, so one broken header cannot
        ' hide another; stFile is reused across all calls.
        Dim check = Function(iOffset As Integer, ucValue As Byte) As AppErrorCode_e
                        Dim aucData As Byte() = CType(aucGood.Clone(), Byte())
                        aucData(iOffset) = ucValue
                        Return New Class_Decrypt().DecryptVfdFile(aucData, stFile, False)
                    End Function

        ' The unbroken image must pass first, otherwise the error codes below could not be tied to
        ' the changed bytes.
        Assert.Equal(AppErrorCode_e.Success, New Class_Decrypt().DecryptVfdFile(aucGood, stFile, False))
        Assert.Equal(AppErrorCode_e.Error_Decrypt_VfdInfo_ID, check(0, AscW("X"c)))
        ' The same byte at offset 8 gives a different error code for each of the two values
        ' written.
        Assert.Equal(AppErrorCode_e.Error_Decrypt_VfdInfo_DataType, check(8, &HE4))
        Assert.Equal(AppErrorCode_e.Error_Decrypt_VfdInfo_FileVersion, check(8, &HF2))
        Assert.Equal(AppErrorCode_e.Error_Decrypt_Firmware_ID, check(iFirstBlock, AscW("X"c)))
        ' Xor with &HFF flips every bit, so the byte always differs from the original; damage this
        ' near the end is reported as a signature mismatch rather than a header error.
        Assert.Equal(AppErrorCode_e.Error_Decrypt_Signature_Not_Match, check(aucGood.Length - 60, aucGood(aucGood.Length - 60) Xor CByte(&HFF)))
        ' An image cut to its first 200 bytes is refused as unreadable.
        Assert.Equal(AppErrorCode_e.Error_Read_Firmware, New Class_Decrypt().DecryptVfdFile(aucGood.Take(200).ToArray(), stFile, False))
    End Sub

    <Fact>
    Public Sub DecryptVfdFile_AdminMode_DecryptsTheFirmware()
        Dim stFile As VfdFile_t

        ' With True as the last argument, the encrypted sample yields plain area 1 firmware equal
        ' to sample_area1.bin, and the second block keeps its area, ROM number and CRC flag.
        Assert.Equal(AppErrorCode_e.Success, New Class_Decrypt().DecryptVfdFile(VfdPacker.VfdPacker.Pack(SAMPLE), stFile, True))

        Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample_area1.bin")), stFile.aucFirmwareData(0).stData.aucPlainFirmware)
        Assert.Equal(InstallArea_e.Area2, stFile.aucFirmwareData(1).eArea)
        Assert.Equal("7302*", stFile.aucFirmwareData(1).stVersion.sRomNo & stFile.aucFirmwareData(1).stVersion.sRomNoSub)
        Assert.False(stFile.aucFirmwareData(1).bCrcCheck)
    End Sub

    <Fact>
    Public Sub SRecord_ReadAndWriteBack()
        ' The S3 record has count &H15, i.e. 4 address bytes, 16 data bytes and the checksum, and
        ' loads bytes 0 to 15 at address &H1000; S7 is the end record for S3 data.
        Dim sText As String = "S00600004844521B" & vbLf &
                              "S31500001000000102030405060708090A0B0C0D0E0F62" & vbLf &
                              "S70500000000FA" & vbLf
        ' The range &H1000 to &H101F is 32 bytes, so bytes 16 to 31 get no record data, and the
        ' asserts show that they read as &HFF.
        Dim stFirmware As New Firmware_t With {.ulTopAddr = &H1000, .ulEndAddr = &H101F, .usFlashMinSize = &H10}
        Dim cRecord As New Class_S_Record

        Assert.Equal(Class_S_Record.FlashErrCode.Successful, cRecord.ReadSRecord(stFirmware, Text.Encoding.ASCII.GetBytes(sText)))
        Assert.Equal(32, stFirmware.stData.aucPlainFirmware.Length)
        Assert.Equal(CByte(&HF), stFirmware.stData.aucPlainFirmware(15))
        Assert.Equal(CByte(&HFF), stFirmware.stData.aucPlainFirmware(16))

        Dim sFile As String = Path.GetTempFileName()
        ' Writing the range and reading it back must give an identical buffer.
        Assert.True(cRecord.WriteSRecord(sFile, stFirmware))
        Dim stBack As New Firmware_t With {.ulTopAddr = &H1000, .ulEndAddr = &H101F, .usFlashMinSize = &H10}
        Assert.Equal(Class_S_Record.FlashErrCode.Successful, cRecord.ReadSRecord(stBack, File.ReadAllBytes(sFile)))
        Assert.Equal(stFirmware.stData.aucPlainFirmware, stBack.stData.aucPlainFirmware)
    End Sub

    <Fact>
    Public Sub SRecord_LongRecordsAndTheDefaultHeader()
        ' One S1 record of 128 data bytes, so its count byte is &H83
        Dim aucRecord As Byte() = New Byte() {&H83, &H10, &H0}.Concat(Enumerable.Range(0, 128).Select(Function(i) CByte(i))).ToArray()
        ' The checksum is 255 minus the byte sum mod 256, since Mod binds tighter than minus: &H83
        ' + &H10 + 0 + (0 + ... + 127) = 131 + 16 + 8128 = 8275, and 8275 mod 256 = 83, so the
        ' line ends in AC (172).
        Dim sLine As String = "S1" & String.Concat(aucRecord.Select(Function(b) b.ToString("X2"))) & (255 - aucRecord.Sum(Function(b) CInt(b)) Mod 256).ToString("X2")
        ' &H1000 to &H107F is exactly 128 bytes, the data of the one record.
        Dim stFirmware As New Firmware_t With {.ulTopAddr = &H1000, .ulEndAddr = &H107F, .usFlashMinSize = &H10}
        Dim cRecord As New Class_S_Record

        ' S0030000FC and S9030000FC are an empty header and an end record, each with count 3 and
        ' checksum 255 - 3 = &HFC.
        Assert.Equal(Class_S_Record.FlashErrCode.Successful, cRecord.ReadSRecord(stFirmware, Text.Encoding.ASCII.GetBytes("S0030000FC" & vbLf & sLine & vbLf & "S9030000FC" & vbLf)))
        Assert.Equal(CByte(127), stFirmware.stData.aucPlainFirmware(127))
        Dim sFile As String = Path.GetTempFileName()
        Assert.True(cRecord.WriteSRecord(sFile, stFirmware))
        ' The written second line equals the input, so the writer keeps the 128-byte record length
        ' and the S1 type it read.
        Assert.Equal(sLine, File.ReadAllLines(sFile)(1))

        ' With no format read and empty S0 data, the header record is an empty one
        Dim stNew As New Firmware_t With {.ulTopAddr = &H1000, .ulEndAddr = &H100F}
        ' stNew never went through ReadSRecord, so the writer has no stored record format to
        ' follow.
        stNew.stData.aucPlainFirmware = New Byte(15) {}
        stNew.stMotorola.aucS0Data = New Byte() {}
        Assert.True(cRecord.WriteSRecord(sFile, stNew))
        Assert.Equal("S0030000FC", File.ReadAllLines(sFile)(0))
    End Sub

End Class
