Option Compare Text

''' <summary>
''' Converts between Motorola S-record text and a flat byte buffer. Option Compare Text makes the
''' record-type and checksum comparisons case-insensitive, so lowercase hex lines are accepted.
''' </summary>
Public Class Class_S_Record
    'Enumerater
    Enum FlashErrCode As Integer
        Successful = &H1
        ErrAddress = &H101
        ErrSRecord = &H102
    End Enum

    Private _sS0Record As String = ""

    ''' <summary>
    ''' Returns the two-digit checksum of a record given without its checksum. It skips the two type
    ''' characters, sums the remaining byte pairs and takes the ones' complement of the low byte.
    ''' For "S9030000" the sum is 3, giving "FC". An odd-length input returns "".
    ''' </summary>
    Private Function MakeSRecordSum(sSRecord As String) As String
        Dim ucSum, uiIndex As Integer

        uiIndex = 2             'Reset position
        MakeSRecordSum = ""
        If Not CBool(sSRecord.Length Mod 2) Then    'Odd length string isn't to calculate by 2 character
            ucSum = 0           'Reset SRecordSum
            Do While uiIndex < sSRecord.Length   'Calculate with hex, 2 character at a step
                ucSum = (ucSum + Convert.ToByte(sSRecord.Substring(uiIndex, 2), 16)) And 255
                uiIndex += 2     '2 character every time
            Loop

            MakeSRecordSum = Hex((511 - ucSum) And 255).PadLeft(2, "0")
        End If
    End Function

    Private Function CheckSRecordSum(sSRecord As String) As Boolean
        If CBool(sSRecord.Length Mod 2) Then
            CheckSRecordSum = False
        Else
            If sSRecord.Substring(sSRecord.Length - 2, 2) = MakeSRecordSum(sSRecord.Substring(0, sSRecord.Length - 2)) Then
                CheckSRecordSum = True
            Else
                CheckSRecordSum = False
            End If
        End If
    End Function

    Private Function CheckSRecord(ByRef sSRecord As String, ByRef sSCode As String, ByRef usLength As UShort, ByRef ulAddr As UInteger, ByRef sData As String) As Boolean
        Dim bResult As Boolean

        bResult = False
        ' Lines shorter than six characters, blank lines included, are rejected, and an unknown
        ' type makes the whole read fail. For S0 to S3, usLength is the count byte doubled, i.e.
        ' the hex characters after the count field. sData is the text between address and
        ' checksum. The count is not compared with the line's actual length.
        If sSRecord.Length >= 6 Then
            sSCode = sSRecord.Substring(0, 2)
            Select Case sSCode
                Case "S1"
                    usLength = CUShort(Convert.ToByte(sSRecord.Substring(2, 2), 16) * 2)
                    If usLength >= 8 Then
                        bResult = True
                        ulAddr = Convert.ToUInt32(sSRecord.Substring(4, 4), 16)
                        sData = sSRecord.Substring(8, sSRecord.Length - 10)
                    End If
                Case "S2"
                    usLength = CUShort(Convert.ToByte(sSRecord.Substring(2, 2), 16) * 2)
                    If usLength >= 10 Then
                        bResult = True
                        ulAddr = Convert.ToUInt32(sSRecord.Substring(4, 6), 16)
                        sData = sSRecord.Substring(10, sSRecord.Length - 12)
                    End If
                Case "S3"
                    usLength = CUShort(Convert.ToByte(sSRecord.Substring(2, 2), 16) * 2)
                    If usLength >= 12 Then
                        bResult = True
                        ulAddr = Convert.ToUInt32(sSRecord.Substring(4, 8), 16)
                        sData = sSRecord.Substring(12, sSRecord.Length - 14)
                    End If
                ' Accepted without parsing, so the ByRef outputs keep the previous record's
                ' values.
                Case "S4", "S5", "S6", "S7", "S8", "S9"
                    bResult = True
                Case "S0"
                    bResult = True
                    usLength = CUShort(Convert.ToByte(sSRecord.Substring(2, 2), 16) * 2)
                    ulAddr = Convert.ToUInt32(sSRecord.Substring(4, 4), 16)
                    sData = sSRecord.Substring(8, sSRecord.Length - 10)
            End Select
        End If

        If Not bResult Then             'Doesn't suit
            CheckSRecord = False
        ElseIf Not CheckSRecordSum(sSRecord) Then       'Wrong Sum
            CheckSRecord = False
        Else
            CheckSRecord = True
        End If
    End Function

    ''' <summary>
    ''' Copies hex text into aucMem at ulAddr - ulOffset. A record below ulOffset or running past
    ''' the buffer end is skipped silently. Example: ulAddr 0x1010, ulOffset 0x1000 and 16 data
    ''' bytes need a buffer of at least 0x20 bytes.
    ''' </summary>
    Private Sub MemorySet(ByRef aucMem() As Byte, ulAddr As UInteger, ByRef sData As String, ByRef ulOffset As UInteger)
        Dim uiIndex As Integer

        If Not (IsNothing(ulAddr) Or IsNothing(sData) Or IsNothing(ulOffset)) Then
            If ulAddr >= ulOffset Then
                If aucMem.Length >= ulAddr + sData.Length / 2 - ulOffset Then
                    For uiIndex = 0 To sData.Length - 1 Step 2
                        aucMem(ulAddr - ulOffset) = Convert.ToByte(sData.Substring(uiIndex, 2), 16)
                        ' Keeps the address from wrapping past the top of the 32-bit range.
                        If (ulAddr < UInteger.MaxValue) Then
                            ulAddr += 1
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    '
    '   ReadSRecord    read the file to dim structer
    '       parameter   -   stFirmware, see it's type for detail
    '                   -   data   byte array of the file

    Public Function ReadSRecord(ByRef stFirmware As Class_VfdInfo.Firmware_t, data As Byte()) As FlashErrCode
        Using Stream As New IO.MemoryStream(data)
            ReadSRecord = ReadSRecord(stFirmware, Stream)
        End Using
    End Function

    '
    '   ReadSRecord    read the file to dim structer
    '       parameter   -   stFirmware, see it's type for detail
    '                   -   cMemStream   MemoryStream of data to read

    Public Function ReadSRecord(ByRef stFirmware As Class_VfdInfo.Firmware_t, ByRef cMemStream As IO.MemoryStream) As FlashErrCode
        Dim sReadLine As String
        Dim usLength As UShort = 0
        Dim uiIndex As Integer
        Dim ulAddr As UInteger
        Dim sSCode As String = ""
        Dim sData As String = ""

        ' Min starts at End and Max at Top, so the first stored record sets both. With no data
        ' records Min remains above Max.
        _sS0Record = ""
        'Want to get the min address and the max address of data and get the size of data firmware
        stFirmware.ulMinAddr = stFirmware.ulEndAddr
        stFirmware.ulMaxAddr = stFirmware.ulTopAddr
        ' The buffer spans ulTopAddr rounded down to a page up to ulEndAddr rounded up, so
        ' usFlashMinSize must be a power of two. With Top 0x1000, End 0x1FFF and page 0x100 the
        ' upper bound is 0x0FFF, i.e. 0x1000 bytes. Index 0 maps to ulTopAddr.
        ReDim stFirmware.stData.aucPlainFirmware(CInt((stFirmware.ulEndAddr Or (stFirmware.usFlashMinSize - 1)) - (stFirmware.ulTopAddr And (Not (stFirmware.usFlashMinSize - 1)))))
        For uiIndex = 0 To stFirmware.stData.aucPlainFirmware.Length - 1
            ' Bytes that no record covers stay 0xFF.
            stFirmware.stData.aucPlainFirmware(uiIndex) = 255
        Next

        cMemStream.Seek(0, IO.SeekOrigin.Begin)
        Using cReader As New IO.StreamReader(cMemStream, System.Text.Encoding.ASCII)
            Do Until cReader.Peek() < 0
                'Divide fileData to lines
                sReadLine = cReader.ReadLine()
                If CheckSRecord(sReadLine, sSCode, usLength, ulAddr, sData) Then
                    Select Case sSCode
                        Case "S0"                   'Filename
                            stFirmware.stMotorola.usS0RecordLength = usLength
                            ' aucS0Data holds the hex text itself as bytes, not decoded bytes,
                            ' and WriteSRecord writes it back as text.
                            stFirmware.stMotorola.aucS0Data = System.Text.Encoding.UTF8.GetBytes(sData)
                            _sS0Record = sData
                        Case "S1", "S2", "S3"      'Composite firmware
                            ' Format and record length come from the first data record only,
                            ' and WriteSRecord reuses them.
                            If stFirmware.stMotorola.ucDataFormat = 0 Then
                                stFirmware.stMotorola.ucDataFormat = CByte(sSCode.Substring(1, 1))
                            End If
                            If stFirmware.stMotorola.usRecordLength = 0 Then
                                stFirmware.stMotorola.usRecordLength = usLength
                            End If
                            If sData.Length <> 0 Then                 'The line has data
                                ' Only records lying wholly inside ulTopAddr..ulEndAddr are
                                ' stored; others are skipped without error. ulMaxAddr is the
                                ' last byte written, e.g. 16 bytes at 0x1000 give 0x100F.
                                If Not (ulAddr < stFirmware.ulTopAddr Or ulAddr > stFirmware.ulEndAddr Or stFirmware.ulEndAddr < ulAddr + sData.Length / 2 - 1) Then
                                    If (ulAddr + sData.Length / 2 - 1) > stFirmware.ulMaxAddr Then
                                        stFirmware.ulMaxAddr = ulAddr + sData.Length() / 2 - 1
                                    End If
                                    If ulAddr < stFirmware.ulMinAddr Then
                                        stFirmware.ulMinAddr = ulAddr
                                    End If
                                    MemorySet(stFirmware.stData.aucPlainFirmware, ulAddr, sData, stFirmware.ulTopAddr)
                                End If
                            End If
                    End Select
                Else
                    ' Returns on the first bad line, leaving the buffer partly filled.
                    ReadSRecord = FlashErrCode.ErrSRecord
                    Exit Function
                End If
            Loop

            'fit to Page size
            stFirmware.ulMinAddr = stFirmware.ulMinAddr And (Not (stFirmware.usFlashMinSize - 1))
            ' With page 0x100, a min of 0x1234 becomes 0x1200 and a max of 0x1234 becomes
            ' 0x12FF.
            stFirmware.ulMaxAddr = stFirmware.ulMaxAddr Or (stFirmware.usFlashMinSize - 1)

        End Using

        ReadSRecord = FlashErrCode.Successful
    End Function

    Public Function WriteSRecord(sFileFullPath As String, ByRef stFirmware As Class_VfdInfo.Firmware_t) As Boolean
        Dim cWriter As IO.StreamWriter
        Dim eAddrType As Class_VfdInfo.MotorolaFormat_e
        Dim sAddrType, sOrigin, sS9Record As String
        Dim ulDat As ULong
        Dim iIndex As Integer
        Dim sLine As String
        Dim ulCounter As ULong

        WriteSRecord = False
        ' The read-only flag is cleared first because deleting a read-only file fails.
        If IO.File.Exists(sFileFullPath) Then     'exist, want to delete it
            With New IO.FileInfo(sFileFullPath)
                If (.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                    .Attributes = IO.FileAttributes.Normal
                End If
                .Delete()
            End With
        End If

        cWriter = New IO.StreamWriter(sFileFullPath, False)
        ' The default format is chosen from one past the last buffer address: up to 0xFFFF gives
        ' S1, up to 0xFFFFFF gives S2, otherwise S3.
        If stFirmware.stMotorola.ucDataFormat = 0 Then  'Default setting, need to select format and record length
            stFirmware.stMotorola.usRecordLength = &H20
            stFirmware.stMotorola.usS0RecordLength = 6
            Select Case (stFirmware.ulTopAddr + stFirmware.stData.aucPlainFirmware.Length)
                Case Is <= &HFFFF&
                    stFirmware.stMotorola.ucDataFormat = 1
                Case Is <= &HFFFFFF&
                    stFirmware.stMotorola.ucDataFormat = 2
                Case Else
                    stFirmware.stMotorola.ucDataFormat = 3
            End Select
        End If
        ' Each format gets its termination record (S9, S8 or S7) with a zero start address. The
        ' numeric value of eAddrType is used below as the address width in hex digits.
        Select Case (stFirmware.stMotorola.ucDataFormat)
            Case 1
                eAddrType = Class_VfdInfo.MotorolaFormat_e.TypeS1
                sAddrType = "S1"
                sS9Record = "S9030000"
            Case 2
                eAddrType = Class_VfdInfo.MotorolaFormat_e.TypeS2
                sAddrType = "S2"
                sS9Record = "S804000000"
            Case 3
                eAddrType = Class_VfdInfo.MotorolaFormat_e.TypeS3
                sAddrType = "S3"
                sS9Record = "S70500000000"
            Case Else
                eAddrType = Class_VfdInfo.MotorolaFormat_e.TypeS3
                sAddrType = "S3"
                sS9Record = "S70500000000"
        End Select

        ' The count byte comes from usS0RecordLength, not from the data length, so the two must be
        ' kept consistent. Trailing nulls in aucS0Data are dropped; no aucS0Data writes no text.
        sLine = "S0" + Hex(stFirmware.stMotorola.usS0RecordLength \ 2).PadLeft(2, "0") + "0000" + System.Text.Encoding.UTF8.GetString(If(stFirmware.stMotorola.aucS0Data, New Byte() {})).TrimEnd({ControlChars.NullChar})
        cWriter.WriteLine(sLine + MakeSRecordSum(sLine))
        sOrigin = ""
        sLine = ""
        ulCounter = 0
        ' Writes the whole buffer from ulTopAddr, 0xFF gaps included; ulMinAddr and ulMaxAddr are
        ' not used. Two bytes are read per step, so the buffer length must be even.
        For iIndex = 0 To stFirmware.stData.aucPlainFirmware.Length - 1 Step 2
            If sLine.Length = 0 Then
                sOrigin = Hex(stFirmware.ulTopAddr + iIndex).PadLeft(eAddrType, "0")
            End If
            ulDat = stFirmware.stData.aucPlainFirmware(iIndex) * 256 + stFirmware.stData.aucPlainFirmware(iIndex + 1)
            sLine += Hex(ulDat).PadLeft(4, "0")
            ulCounter += 2
            ' A line is flushed once address, data and checksum characters reach usRecordLength.
            ' An S3 file read with 16 data bytes per line has count 0x15, so usRecordLength is 42,
            ' and 8 + 32 + 2 = 42 reproduces 16-byte lines.
            If (eAddrType + ulCounter * 2 + 2) >= stFirmware.stMotorola.usRecordLength Then
                ' The count byte is (address + data + checksum characters) / 2.
                sLine = sAddrType + Hex((sLine.Length + 2 + eAddrType) / 2).PadLeft(2, "0") + sOrigin + sLine
                sLine += MakeSRecordSum(sLine)
                cWriter.WriteLine(sLine)
                ulCounter = 0
                sLine = ""
            End If
            ' Stops at the top of the 32-bit address range.
            If (stFirmware.ulTopAddr + iIndex >= &HFFFFFFFEUL) Then
                Exit For
            End If
        Next
        ' Flushes the last, shorter line.
        If sLine.Length > 0 Then
            sLine = sAddrType + Hex((sLine.Length + 2 + eAddrType) / 2).PadLeft(2, "0") + sOrigin + sLine
            sLine += MakeSRecordSum(sLine)
            cWriter.WriteLine(sLine)          'S3 record
        End If
        cWriter.WriteLine(sS9Record + MakeSRecordSum(sS9Record))          'S9030000 record
        cWriter.Close()
        WriteSRecord = True
    End Function

End Class
