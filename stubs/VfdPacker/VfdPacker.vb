' STAND-IN for the drive maker's firmware files (.vfd), which are not here. It writes a .vfd file
' in exactly the layout Class_Decrypt.DecryptVfdFile reads, from a short description (an INI file):
'
'   [VFD]     ModelName, Mask (three codes), ModelCode / ModelCode2 / ... (three codes each),
'             Encrypt (1: the part after the VFD.INFO IV is encrypted with the CreateKey key),
'             Eeprom (addr:data,addr:data,...)
'   [FILE1].. Name, TopAddr, EndAddr, Area, DisplayArea, VersionCheck, RomNo, RomNoSub (0 = "*"),
'             Version (e.g. 2.07), InstallID, FlashMinSize, Crc (1/0), Data (firmware bytes file,
'             relative to the description)
'
' Firmware blocks are encrypted with the CreateKey2 key, as the drive stand-in decrypts them.
' Numbers take Library.Str2Uint32's form ("0x" for hexadecimal).
'   usage: VfdPacker <description.ini> <output.vfd>
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Public Module VfdPacker

    Public Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: VfdPacker <description.ini> <output.vfd>")
            Return 2
        End If
        File.WriteAllBytes(args(1), Pack(args(0)))
        Console.WriteLine("written: " & args(1))
        Return 0
    End Function

    Public Function Pack(ByVal sDescription As String) As Byte()
        Dim dictIni As Dictionary(Of String, Dictionary(Of String, String))
        Using fs As New FileStream(sDescription, FileMode.Open, FileAccess.Read)
            dictIni = ReadIni(fs)
        End Using
        Dim dictVfd As Dictionary(Of String, String) = dictIni("VFD")
        Dim bEncrypt As Boolean = Value(dictVfd, "Encrypt") = 1UI
        Dim lstFiles As New List(Of Dictionary(Of String, String))
        Do While dictIni.ContainsKey("FILE" & (lstFiles.Count + 1))
            lstFiles.Add(dictIni("FILE" & (lstFiles.Count + 1)))
        Loop

        ' VFD_INFO, model data and EEPROM data
        Dim oInfo As New MemoryStream
        Dim aucName As Byte() = Text.Encoding.UTF8.GetBytes(dictVfd("ModelName"))
        Put16(oInfo, aucName.Length) : oInfo.Write(aucName, 0, aucName.Length)
        Put16(oInfo, lstFiles.Count)
        PutCodes(oInfo, dictVfd("Mask"))
        Dim oModel As New MemoryStream
        Dim lstCodes As List(Of String) = dictVfd.Where(Function(k) k.Key.StartsWith("ModelCode")).Select(Function(k) k.Value).ToList()
        Put16(oModel, lstCodes.Count)
        For Each sCodes As String In lstCodes
            PutCodes(oModel, sCodes)
        Next
        Dim oEeprom As New MemoryStream
        Dim asEeprom As String() = If(dictVfd.ContainsKey("Eeprom") AndAlso dictVfd("Eeprom").Length > 0, dictVfd("Eeprom").Split(","c), New String() {})
        Put16(oEeprom, asEeprom.Length)
        For Each sEntry As String In asEeprom
            Put16(oEeprom, Str2Uint32(sEntry.Split(":"c)(0).Trim()))
            Put16(oEeprom, Str2Uint32(sEntry.Split(":"c)(1).Trim()))
        Next

        Dim aucIv As Byte() = RandomBytes(24)
        Dim oHead As New MemoryStream
        oHead.Write(Text.Encoding.ASCII.GetBytes("VFD.INFO"), 0, 8)
        Put16(oHead, &HF000 Or &H400 Or &H2 Or If(bEncrypt, 1, 0))
        Put32(oHead, 0)
        Put32(oHead, 34)
        Put32(oHead, aucIv.Length)
        Put32(oHead, oInfo.Length)
        Put32(oHead, oModel.Length)
        Put32(oHead, oEeprom.Length)
        oHead.Write(aucIv, 0, aucIv.Length)

        Dim oBody As New MemoryStream
        oInfo.WriteTo(oBody) : oModel.WriteTo(oBody) : oEeprom.WriteTo(oBody)
        For Each dictFile As Dictionary(Of String, String) In lstFiles
            WriteFirmwareBlock(oBody, dictFile, Path.GetDirectoryName(Path.GetFullPath(sDescription)))
        Next

        ' VFD.SIGN: the SHA-256 of everything before it, as the reader sees it (decrypted)
        oBody.Write(Text.Encoding.ASCII.GetBytes("VFD.SIGN"), 0, 8)
        Put16(oBody, &HE000 Or &H400)
        Put32(oBody, 0)
        Put32(oBody, 22)
        Put32(oBody, 32)
        Dim oPlain As New MemoryStream
        oHead.WriteTo(oPlain) : oBody.WriteTo(oPlain)
        Dim aucHash As Byte() = SHA256.Create().ComputeHash(oPlain.ToArray())
        oBody.Write(aucHash, 0, aucHash.Length)

        Dim oOut As New MemoryStream
        oHead.WriteTo(oOut)
        If bEncrypt Then
            Dim aucKeyIv(15) As Byte
            Array.Copy(aucIv, 8, aucKeyIv, 0, 16)
            Dim aucCrypt As Byte() = Encrypt(oBody.ToArray(), aucKeyIv, AddressOf Class_Decrypt.CreateKey)
            oOut.Write(aucCrypt, 0, aucCrypt.Length)
        Else
            oBody.WriteTo(oOut)
        End If
        Return oOut.ToArray()
    End Function

    Private Sub WriteFirmwareBlock(ByVal oBody As MemoryStream, ByVal dictFile As Dictionary(Of String, String), ByVal sFolder As String)
        Dim aucFirmware As Byte() = File.ReadAllBytes(Path.Combine(sFolder, dictFile("Data")))
        Dim aucIv As Byte() = RandomBytes(16)
        Dim aucCrypt As Byte() = Encrypt(aucFirmware, aucIv, AddressOf Class_Decrypt.CreateKey2)

        Dim oFwInfo As New MemoryStream
        Dim aucName As Byte() = Text.Encoding.UTF8.GetBytes(dictFile("Name"))
        Put16(oFwInfo, aucName.Length) : oFwInfo.Write(aucName, 0, aucName.Length)
        Put32(oFwInfo, Value(dictFile, "TopAddr"))
        Put32(oFwInfo, Value(dictFile, "EndAddr"))
        Put16(oFwInfo, Value(dictFile, "Area"))
        Put16(oFwInfo, Value(dictFile, "DisplayArea"))
        Put16(oFwInfo, Value(dictFile, "VersionCheck"))
        Put16(oFwInfo, Value(dictFile, "RomNo"))
        Put16(oFwInfo, Value(dictFile, "RomNoSub"))
        Put16(oFwInfo, CInt(Math.Round(Double.Parse(dictFile("Version"), Globalization.CultureInfo.InvariantCulture) * 100)))
        Put16(oFwInfo, Value(dictFile, "InstallID"))
        Put16(oFwInfo, Value(dictFile, "FlashMinSize"))
        Put16(oFwInfo, &H320)       ' S3 records of 32 bytes
        Put16(oFwInfo, 0)           ' no S0 record

        oBody.Write(Text.Encoding.ASCII.GetBytes("VFD.FILE"), 0, 8)
        Put16(oBody, If(Value(dictFile, "Crc") = 1UI, &HC000, &HD000) Or &H400)
        Put32(oBody, 0)
        Put32(oBody, 30)
        Put32(oBody, aucIv.Length)
        Put32(oBody, oFwInfo.Length)
        Put32(oBody, aucCrypt.Length)
        oBody.Write(aucIv, 0, aucIv.Length)
        oFwInfo.WriteTo(oBody)
        oBody.Write(aucCrypt, 0, aucCrypt.Length)
    End Sub

    Public Delegate Sub CreateKey_d(ByVal pIV As IntPtr, ByVal pKey As IntPtr)

    ''' <summary>The stand-in key of an IV, from CreateKey or CreateKey2.</summary>
    Public Function StandInKey(ByVal aucIv As Byte(), ByVal fnCreateKey As CreateKey_d) As Byte()
        Dim pIv As IntPtr = Marshal.AllocCoTaskMem(16)
        Dim pKey As IntPtr = Marshal.AllocCoTaskMem(16)
        Dim aucKey(15) As Byte
        Marshal.Copy(aucIv, 0, pIv, 16)
        fnCreateKey(pIv, pKey)
        Marshal.Copy(pKey, aucKey, 0, 16)
        Marshal.FreeCoTaskMem(pIv)
        Marshal.FreeCoTaskMem(pKey)
        Return aucKey
    End Function

    Private Function Encrypt(ByVal aucPlain As Byte(), ByVal aucIv As Byte(), ByVal fnCreateKey As CreateKey_d) As Byte()
        Using oAes As New AesManaged With {.Mode = CipherMode.CBC, .Padding = PaddingMode.PKCS7}
            Using oTransform As ICryptoTransform = oAes.CreateEncryptor(StandInKey(aucIv, fnCreateKey), aucIv)
                Return oTransform.TransformFinalBlock(aucPlain, 0, aucPlain.Length)
            End Using
        End Using
    End Function

    Private Function Value(ByVal dict As Dictionary(Of String, String), ByVal sKey As String) As UInteger
        Return If(dict.ContainsKey(sKey), Str2Uint32(dict(sKey)), 0UI)
    End Function

    Private Sub PutCodes(ByVal oStream As MemoryStream, ByVal sCodes As String)
        For Each sCode As String In sCodes.Split(","c)
            Put32(oStream, Str2Uint32(sCode.Trim()))
        Next
    End Sub

    Private Sub Put16(ByVal oStream As MemoryStream, ByVal ulData As UInteger)
        Dim aucData(1) As Byte
        SetData16(aucData, 0, CUShort(ulData And &HFFFFUI))
        oStream.Write(aucData, 0, 2)
    End Sub

    Private Sub Put32(ByVal oStream As MemoryStream, ByVal ulData As UInteger)
        Dim aucData(3) As Byte
        SetData32(aucData, 0, ulData)
        oStream.Write(aucData, 0, 4)
    End Sub

    Private Function RandomBytes(ByVal iCount As Integer) As Byte()
        Dim aucData(iCount - 1) As Byte
        Using oRandom As New RNGCryptoServiceProvider
            oRandom.GetBytes(aucData)
        End Using
        Return aucData
    End Function

End Module
