Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Reads a container made of an info block, a sequence of firmware records and a signature record.
''' It checks each record's ID, type and version, and verifies a SHA-256 hash. It decrypts the
''' AES-CBC parts with 16-byte keys that native routines produce from the stored IVs.
''' </summary>
Public Class Class_Decrypt

    ''' <summary>
    ''' Both native routines take a pointer to a 16-byte IV and a pointer to a 16-byte buffer that
    ''' receives the key. They are called only through the _CreateKey wrappers below.
    ''' </summary>
    Declare Auto Sub CreateKey Lib "VFD_Lib_x64.dll" _
       (ByVal IV As IntPtr, ByVal key As IntPtr)

    Declare Auto Sub CreateKey2 Lib "VFD_Lib2_x64.dll" _
                      (ByVal IV As IntPtr, ByVal key As IntPtr)

    ''' <summary>
    ''' Copies the first 16 bytes of IvData into unmanaged memory, lets the native routine write 16
    ''' key bytes, and copies them into KeyData, which must already hold at least 16 elements.
    ''' DecryptVfdFile uses this key for the info-block ciphertext.
    ''' </summary>
    Private Sub _CreateKey(ByRef IvData() As Byte, ByRef KeyData() As Byte)
        Dim pIV As IntPtr
        Dim pKey As IntPtr

        pIV = Marshal.AllocCoTaskMem(16)
        pKey = Marshal.AllocCoTaskMem(16)
        Marshal.Copy(IvData, 0, pIV, 16)
        CreateKey(pIV, pKey)
        Marshal.Copy(pKey, KeyData, 0, 16)

        ' The unmanaged buffers are released only after the key has been copied back to managed
        ' memory.
        Marshal.FreeCoTaskMem(pIV)
        Marshal.FreeCoTaskMem(pKey)

    End Sub

    ''' <summary>
    ''' Same marshalling as _CreateKey, but it calls the second native routine; DecryptVfdFile uses
    ''' this key only for the firmware payloads.
    ''' </summary>
    Private Sub _CreateKey2(ByRef IvData() As Byte, ByRef KeyData() As Byte)
        Dim pIV As IntPtr
        Dim pKey As IntPtr

        pIV = Marshal.AllocCoTaskMem(16)
        pKey = Marshal.AllocCoTaskMem(16)
        Marshal.Copy(IvData, 0, pIV, 16)
        CreateKey2(pIV, pKey)
        Marshal.Copy(pKey, KeyData, 0, 16)

        Marshal.FreeCoTaskMem(pIV)
        Marshal.FreeCoTaskMem(pKey)

    End Sub


    ''' <summary>
    ''' Parses in a fixed order: info header, IV, optional in-place decryption of the remainder,
    ''' info, model and EEPROM blocks, then ucFileCount firmware records, then the signature record
    ''' and hash check, and finally optional firmware decryption. Each failed check returns its own
    ''' error code. Firmware errors add the record index i to the base code, so record 2 with a bad
    ''' ID returns Error_Decrypt_Firmware_ID + 2.
    ''' </summary>
    Public Function DecryptVfdFile(ByRef aucCryptFile As Byte(),
                                 ByRef stVfdFile As Class_VfdInfo.VfdFile_t,
                                 ByVal bDecryptFirmware As Boolean) As Class_VfdInfo.AppErrorCode_e
        ' These byte tables are compared with the first bytes of the info header, the signature
        ' header and each firmware header to recognise the record kind.
        Dim ucCheckVfd() As Byte = {86, 70, 68, 46, 73, 78, 70, 79}
        Dim ucCheckSignature() As Byte = {86, 70, 68, 46, 83, 73, 71, 78}
        Dim ucCheckFile() As Byte = {86, 70, 68, 46, 70, 73, 76, 69}

        Dim ucKeyIV(0 To 15) As Byte

        Dim ulDataPos As Integer
        Dim ulSize As Integer
        Dim ulInfoPos As Integer

        Dim usDataType As UInt16
        Dim usVersion As UInt16

        Dim ulVfdEndPos As Integer
        Dim i As Integer
        Dim j As Integer

        Dim usDataSize As UInt16
        Dim tmpData() As Byte
        Dim ByteCount() As Byte

        Dim ulCryptPos As Integer
        Dim aucPlainInfo() As Byte

        ulDataPos = 0
        ulVfdEndPos = 0

        Try
            '全データをコピー
            ReDim tmpData(0 To aucCryptFile.Length - 1)
            ' Parsing works on a copy so that replacing the ciphertext with plaintext and resizing
            ' the buffer never alters the caller's array.
            Array.Copy(aucCryptFile, 0, tmpData, 0, aucCryptFile.Length)

            'VFD.INFOヘッダーチェック
            If CmpArrayData(tmpData, ucCheckVfd, ucCheckVfd.Length) = False Then
                Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_VfdInfo_ID
            End If

            'VFD.INFOデータタイプチェック
            usDataType = GetData16(tmpData, 8) And Class_VfdInfo.FileDataType_e.Mask
            If usDataType <> Class_VfdInfo.FileDataType_e.VfdInfo Then
                Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_VfdInfo_DataType
            End If

            'VFD.INFOx.xx バージョンチェック
            usVersion = GetData16(tmpData, 8) And Class_VfdInfo.FileFormat_e.Mask
            ' Only Version3 and later are accepted; Version4 additionally carries the EEPROM
            ' block.
            If usVersion < Class_VfdInfo.FileFormat_e.Version3 Then
                Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_VfdInfo_FileVersion
            End If


            'VFD_INFOヘッダーデータ
            ulSize = 0
            With stVfdFile.stVfdInfoData.stData
                ' The header length is read from offset 14 of the file, and the header is copied
                ' from position 0, so it includes the ID bytes.
                ulSize = GetData32(tmpData, 14)
                ReDim .aucHeader(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucHeader, 0, ulSize)
                ulDataPos += ulSize

                'IV
                ulSize = GetData32(.aucHeader, 18)
                ReDim .aucCBCIV(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucCBCIV, 0, ulSize)
                ulDataPos += ulSize

                '暗号化されたデータの復号化
                If (GetData16(.aucHeader, 8) And Class_VfdInfo.CryptFlag_e.Mask) = Class_VfdInfo.CryptFlag_e.CryptData Then
                    ' The ciphertext starts right after the header and IV, which is the same
                    ' position ulDataPos has reached at this point.
                    ulCryptPos = GetData32(.aucHeader, 14) + GetData32(.aucHeader, 18)
                    ReDim aucPlainInfo(0)
                    For j = 0 To 16 - 1
                        ' The AES IV is taken from bytes 8 to 23 of the stored IV field, so that
                        ' field must be at least 24 bytes long.
                        ucKeyIV(j) = .aucCBCIV(j + 8)
                    Next j

                    Using Cipher As AesManaged = New AesManaged
                        Dim Key(15) As Byte
                        _CreateKey(ucKeyIV, Key)
                        Cipher.BlockSize = 128
                        Cipher.Mode = CipherMode.CBC
                        Cipher.Padding = PaddingMode.PKCS7

                        Using Transform As ICryptoTransform = Cipher.CreateDecryptor(Key, ucKeyIV)
                            ' Everything from ulCryptPos to the end of the file is decrypted as
                            ' one CBC stream with PKCS7 padding. This covers the info block, all
                            ' firmware records and the signature record. A wrong key or bad
                            ' padding throws and ends in the catch.
                            aucPlainInfo = Transform.TransformFinalBlock(tmpData, ulCryptPos,
                                                                         tmpData.Length - ulCryptPos)
                        End Using
                    End Using

                    ' Padding removal makes the plaintext 1 to 16 bytes shorter than the
                    ' ciphertext, so the buffer is cut to ulCryptPos plus the plaintext length.
                    ' The later offsets and the hash range then refer to plaintext.
                    ReDim Preserve tmpData(0 To ulCryptPos + aucPlainInfo.Length - 1)
                    Array.Copy(aucPlainInfo, 0, tmpData, ulCryptPos, aucPlainInfo.Length)
                End If

                'VFD_INFO
                ulSize = GetData32(.aucHeader, 22)
                ReDim .aucVfdInfo(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucVfdInfo, 0, ulSize)
                ulDataPos += ulSize

                'Model Data
                ulSize = GetData32(.aucHeader, 26)
                ReDim .aucModelData(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucModelData, 0, ulSize)
                ulDataPos += ulSize

                'EEPROM Data
                If usVersion >= Class_VfdInfo.FileFormat_e.Version4 Then
                    ulSize = GetData32(.aucHeader, 30)
                    ReDim .aucEepromData(0 To ulSize - 1)
                    Array.Copy(tmpData, ulDataPos, .aucEepromData, 0, ulSize)
                    ulDataPos += ulSize
                End If

            End With

            'VFD_INFOヘッダーをコピー
            With stVfdFile.stVfdInfoData
                ulInfoPos = 0
                ' The model name is length-prefixed: a 16-bit byte count followed by UTF-8 bytes
                ' with trailing NUL padding trimmed. The following reads all go through ulInfoPos,
                ' so their order must match the field order of the block.
                usDataSize = GetData16(.stData.aucVfdInfo, ulInfoPos)
                ReDim ByteCount(0 To usDataSize - 1)
                GetDataAny(.stData.aucVfdInfo, ulInfoPos, ByteCount, 0, usDataSize)
                .sModelName = Encoding.UTF8.GetString(ByteCount).TrimEnd(Chr(0))
                ' ucFileCount decides how many firmware records are parsed after the info block
                ' and how many are decrypted at the end.
                .ucFileCount = GetData16(.stData.aucVfdInfo, ulInfoPos)
                .stModelMask.ulModelCode1 = GetData32(.stData.aucVfdInfo, ulInfoPos)
                .stModelMask.ulModelCode2 = GetData32(.stData.aucVfdInfo, ulInfoPos)
                .stModelMask.ulModelCode3 = GetData32(.stData.aucVfdInfo, ulInfoPos)

                ulInfoPos = 0
                usDataSize = GetData16(.stData.aucModelData, ulInfoPos)
                ' The model data is a 16-bit count followed by that many entries of three 32-bit
                ' codes, 12 bytes each.
                ReDim .astModelCode(0 To usDataSize - 1)
                For i = 0 To usDataSize - 1
                    .astModelCode(i).ulModelCode1 = GetData32(.stData.aucModelData, ulInfoPos)
                    .astModelCode(i).ulModelCode2 = GetData32(.stData.aucModelData, ulInfoPos)
                    .astModelCode(i).ulModelCode3 = GetData32(.stData.aucModelData, ulInfoPos)
                Next i

                'EEPROMデータコピー
                If usVersion >= Class_VfdInfo.FileFormat_e.Version4 Then
                    ulInfoPos = 0
                    usDataSize = GetData16(.stData.aucEepromData, ulInfoPos)
                    ' EEPROM entries are pairs of 16-bit address and data, 4 bytes per entry,
                    ' after a 16-bit count.
                    ReDim .astEepromData(0 To usDataSize - 1)
                    For j = 0 To usDataSize - 1
                        .astEepromData(j).usAddr = GetData16(.stData.aucEepromData, ulInfoPos)
                        .astEepromData(j).usData = GetData16(.stData.aucEepromData, ulInfoPos)
                    Next j
                End If
            End With

            'サイズ予約
            ReDim stVfdFile.aucFirmwareData(0 To stVfdFile.stVfdInfoData.ucFileCount - 1)

            'ファームウェアデータ
            For i = 0 To stVfdFile.stVfdInfoData.ucFileCount - 1
                ' Each firmware record starts at the current position, and its header length is
                ' read at offset 14 from that start, just as for the info header.
                ulVfdEndPos = ulDataPos
                With stVfdFile.aucFirmwareData(i)
                    With .stData
                        'VFD.FILEデータのサイズ取得
                        ulSize = GetData32(tmpData, ulVfdEndPos + 14)
                        ReDim .aucHeader(0 To ulSize - 1)
                        Array.Copy(tmpData, ulDataPos, .aucHeader, 0, ulSize)
                        ulDataPos += ulSize

                        'VFD.FILE チェック
                        If CmpArrayData(.aucHeader, ucCheckFile, ucCheckFile.Length) = False Then
                            Return CType(Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Firmware_ID + i,
                                             Class_VfdInfo.AppErrorCode_e)
                        End If

                        'VFD.FILEデータタイプチェック
                        usDataType = GetData16(.aucHeader, 8) And Class_VfdInfo.FileDataType_e.Mask
                        ' A record must be either a firmware type with CRC or one without; its CRC
                        ' flag is set from that same type below.
                        If usDataType <> Class_VfdInfo.FileDataType_e.FirmwareWithCrc And
                       usDataType <> Class_VfdInfo.FileDataType_e.FirmwareNoCrc Then
                            Return CType(Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Firmware_DataType + i,
                                             Class_VfdInfo.AppErrorCode_e)
                        End If

                        'VFD.FILE x.xx バージョンチェック
                        usVersion = GetData16(.aucHeader, 8) And Class_VfdInfo.FileFormat_e.Mask
                        If usVersion < Class_VfdInfo.FileFormat_e.Version3 Then
                            Return CType(Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Firmware_DataType + i,
                                             Class_VfdInfo.AppErrorCode_e)
                        End If

                        'CRCチェックフラグ
                        Select Case GetData16(.aucHeader, 8) And Class_VfdInfo.FileDataType_e.Mask
                            Case Class_VfdInfo.FileDataType_e.FirmwareWithCrc
                                stVfdFile.aucFirmwareData(i).bCrcCheck = True
                            Case Class_VfdInfo.FileDataType_e.FirmwareNoCrc
                                stVfdFile.aucFirmwareData(i).bCrcCheck = False
                            Case Else
                                stVfdFile.aucFirmwareData(i).bCrcCheck = True
                        End Select

                        'IVとCrypt部取得
                        ulSize = GetData32(.aucHeader, 18)
                        ReDim .aucCBCIV(0 To ulSize - 1)
                        Array.Copy(tmpData, ulDataPos, .aucCBCIV, 0, ulSize)
                        ulDataPos += ulSize

                        ulSize = GetData32(.aucHeader, 22)
                        ReDim .aucFWInfo(0 To ulSize - 1)
                        Array.Copy(tmpData, ulDataPos, .aucFWInfo, 0, ulSize)
                        ulDataPos += ulSize

                        ulSize = GetData32(.aucHeader, 26)
                        ReDim .aucCryptFirmware(0 To ulSize - 1)
                        Array.Copy(tmpData, ulDataPos, .aucCryptFirmware, 0, ulSize)
                        ulDataPos += ulSize

                    End With
                    'ファームウェアInfoコピー
                    ulInfoPos = 0
                    usDataSize = GetData16(.stData.aucFWInfo, ulInfoPos)
                    ReDim ByteCount(0 To usDataSize - 1)
                    GetDataAny(.stData.aucFWInfo, ulInfoPos, ByteCount, 0, usDataSize)
                    .sFilename = Encoding.UTF8.GetString(ByteCount).TrimEnd(Chr(0))
                    .ulTopAddr = GetData32(.stData.aucFWInfo, ulInfoPos)
                    .ulEndAddr = GetData32(.stData.aucFWInfo, ulInfoPos)
                    ' Only the low byte of the 16-bit install-area and display-area words is kept.
                    .eArea = CType(GetData16(.stData.aucFWInfo, ulInfoPos) And &HFFUS,
                                        Class_VfdInfo.InstallArea_e)
                    .ucDisplayArea = CType(GetData16(.stData.aucFWInfo, ulInfoPos) And &HFFUS,
                                                Byte)
                    .ucVersionCheck = CType(GetData16(.stData.aucFWInfo, ulInfoPos),
                                                 Byte)
                    .stVersion.sRomNo = GetData16(.stData.aucFWInfo, _
                                                 ulInfoPos).ToString
                    usDataSize = GetData16(.stData.aucFWInfo, ulInfoPos)
                    If usDataSize = 0 Then
                        .stVersion.sRomNoSub = "*"
                    Else
                        ' A sub number of 0 becomes "*"; 1 gives "A", 2 gives "B", and so on.
                        .stVersion.sRomNoSub = Chr(65 + usDataSize - 1)
                    End If
                    ' The stored value is in hundredths; for example, 123 becomes "1.23".
                    .stVersion.sLocalVersion = (GetData16(.stData.aucFWInfo, _
                                                ulInfoPos) / 100.0).ToString("F2")
                    .usInstallID = GetData16(.stData.aucFWInfo, ulInfoPos)
                    .usFlashMinSize = GetData16(.stData.aucFWInfo, ulInfoPos)
                    usDataSize = GetData16(.stData.aucFWInfo, ulInfoPos)

                    ' The high byte is the record data format and the low byte the record length;
                    ' for example, 0x0310 gives format 3 and length 16.
                    .stMotorola.ucDataFormat = CType(usDataSize >> 8,
                                                          Byte)
                    .stMotorola.usRecordLength = usDataSize And &HFFUS
                    ' The S0 record length is the high byte of the next word, and that many S0
                    ' bytes follow; for example, 0x2000 reads 32 bytes.
                    .stMotorola.usS0RecordLength = GetData16(.stData.aucFWInfo, ulInfoPos) >> 8
                    ReDim .stMotorola.aucS0Data(0 To .stMotorola.usS0RecordLength - 1)
                    GetDataAny(.stData.aucFWInfo, ulInfoPos,
                               .stMotorola.aucS0Data, 0,
                               .stMotorola.usS0RecordLength)
                End With

            Next i

            '署名データ
            With stVfdFile.stSignatureData
                ulVfdEndPos = ulDataPos
                ' The signature header length and the signature length are read at offsets 14 and
                ' 18 from the record start, so the header offsets here are taken from tmpData.
                ulSize = GetData32(tmpData, ulVfdEndPos + 14)
                ReDim .aucHeader(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucHeader, 0, ulSize)
                ulDataPos += ulSize

                If CmpArrayData(.aucHeader,
                                ucCheckSignature,
                                ucCheckSignature.Length) = False Then
                    Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Signature_ID
                End If

                'VFD.Signatureデータタイプチェック
                usDataType = GetData16(.aucHeader, 8) And Class_VfdInfo.FileDataType_e.Mask
                If usDataType <> Class_VfdInfo.FileDataType_e.Signature Then
                    Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Signature_DataType
                End If

                'VFD.Signature x.xx バージョンチェック
                usVersion = GetData16(.aucHeader, 8) And Class_VfdInfo.FileFormat_e.Mask
                If usVersion < Class_VfdInfo.FileFormat_e.Version3 Then
                    Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Signature_DataType
                End If

                ulSize = GetData32(tmpData, ulVfdEndPos + 18)
                ReDim .aucSignature(0 To ulSize - 1)
                Array.Copy(tmpData, ulDataPos, .aucSignature, 0, ulSize)
                ulDataPos += ulSize

                'hash check
                Dim SHA256 As System.Security.Cryptography.SHA256 =
               New System.Security.Cryptography.SHA256Managed()
                Dim sha256Val() As Byte
                ' The hash covers every byte before the signature, so the signature must be the
                ' last item in the buffer. For example, with 1000 bytes of data and a 32-byte
                ' signature, bytes 0 to 967 are hashed. For encrypted files this is the decrypted
                ' data.
                sha256Val = SHA256.ComputeHash(tmpData,
                                       0,
                            tmpData.Length -
                            .aucSignature.Length)


                ' Only the 32 hash bytes are compared, so the signature must be at least that
                ' long.
                If CmpArrayData(sha256Val,
                                    .aucSignature,
                                    sha256Val.Length) = False Then
                    Return Class_VfdInfo.AppErrorCode_e.Error_Decrypt_Signature_Not_Match
                End If

            End With

            'ファームウェアのデータ復号化
            If bDecryptFirmware = True Then
                For i = 0 To stVfdFile.stVfdInfoData.ucFileCount - 1


                    With stVfdFile.aucFirmwareData(i).stData
                        'ファームウェア復号化
                        For j = 0 To 16 - 1
                            ' The firmware IV is the first 16 bytes of the record's IV field,
                            ' unlike the info block, which uses bytes 8 to 23.
                            ucKeyIV(j) = .aucCBCIV(j)
                        Next j

                        Using Cipher As AesManaged = New AesManaged
                            Dim Key(15) As Byte
                            _CreateKey2(ucKeyIV, Key)
                            Cipher.BlockSize = 128
                            Cipher.Mode = CipherMode.CBC
                            Cipher.Padding = PaddingMode.PKCS7

                            Using Transform As ICryptoTransform = Cipher.CreateDecryptor(Key, ucKeyIV)
                                ' Each firmware payload is decrypted on its own with its own IV
                                ' and a key from the second native routine. The plaintext goes
                                ' into aucPlainFirmware and aucCryptFirmware is kept.
                                .aucPlainFirmware = Transform.TransformFinalBlock(.aucCryptFirmware, 0,
                                                                                  .aucCryptFirmware.Length)
                            End Using
                        End Using

                    End With
                Next

            End If
            Return Class_VfdInfo.AppErrorCode_e.Success

        Catch ex As Exception
            ' Any exception, such as a length field pointing past the end of the data or a failed
            ' decryption, is reported as Error_Read_Firmware, and stVfdFile may then be partly
            ' filled.
            Return Class_VfdInfo.AppErrorCode_e.Error_Read_Firmware
        End Try

    End Function

End Class
