' STAND-IN for a variable-frequency drive (VFD), a device that can't be had here: one drive of the
' drive stand-in, set up from a small settings file (see drive_*.ini). It answers the frames the
' program's Class_Communication sends, laid out as that class builds requests and reads replies:
' VFD mode (ENQ/STX/ACK/NAK ASCII frames) and boot mode (SOH binary frames), each behind the 4-byte
' ND header. It keeps what was written (flash per area, EEPROM, parameters), restarts when told to,
' and does not answer while it restarts.
' Settings, in section [DRIVE]: Name, Interface (USB or Ethernet), Location (USB), VfdCode, CodeExt,
' CodeSub, Class, Voltage, AddCode1, AddCode2 (the codes of "0501 00"), Serial, SerialExpected,
' Area1 to Area4 (RomNo, minor, version x 100), Boot (three boot versions), Power (1 to 4),
' Station, Mode (VFD or Boot at the start), Fail (a VFD-mode command such as 8FA5, or a boot
' sub-command such as 0x90, that the drive refuses), and for Ethernet IpAddr, MacAddr, SubnetMask,
' DefaultGateway, HostName.
Imports System.Security.Cryptography
Imports System.Text

Public Class Drive

    Private Const ENQ As Byte = &H5, STX As Byte = &H2, ETX As Byte = &H3, ACK As Byte = &H6, NAK As Byte = &H15
    Private Const SOH As Byte = &H1, BOOT_ACK As Byte = &H1, BOOT_NAK As Byte = &H81
    Private Const RESTART_MS As Integer = 1000

    Public ReadOnly Name As String
    Public ReadOnly IsUsb As Boolean
    Public ReadOnly Location As String
    Public ReadOnly IpAddr As String, MacAddr As String, SubnetMask As String, DefaultGateway As String, HostName As String
    Public ReadOnly VfdCode As UInteger
    Public ReadOnly Serial As String, SerialExpected As String

    Private ReadOnly _usCodeExt As UShort, _usClass As UShort
    Private ReadOnly _ucCodeSub As Byte, _ucVoltage As Byte, _ucAddCode1 As Byte, _ucAddCode2 As Byte
    Private ReadOnly _aiArea(3)() As Integer           ' RomNo, minor, version x 100 of areas 1 to 4
    Private ReadOnly _aiBoot(2) As Integer
    Private ReadOnly _ucPower As Byte, _ucStation As Byte
    Private ReadOnly _ucFailSubCommand As Integer      ' a boot sub-command this drive refuses (-1: none)
    Private ReadOnly _sFailCommand As String           ' or a VFD-mode command it refuses

    Public ReadOnly Property InBootMode As Boolean
    Public ReadOnly Property Plugged As Boolean = True
    Public ReadOnly Property Eeprom As New Dictionary(Of UShort, UShort)
    Public ReadOnly Property Parameters As New Dictionary(Of UShort, UInteger)
    Public ReadOnly Property Flash As New Dictionary(Of Integer, SortedDictionary(Of UInteger, Byte))

    ''' <summary>Raised when the drive goes away (restart, unplug) and when it is back.</summary>
    Public Event Detached(ByVal oDrive As Drive)
    Public Event Attached(ByVal oDrive As Drive)

    Private _dtRestartEnd As Date = Date.MinValue
    Private _dtDetachAt As Date = Date.MinValue
    Private _bRestartIntoBoot As Boolean, _bRestartDetaches As Boolean
    Private _bBootCodeLoaded As Boolean
    Private _usCmdArea As UShort, _usCommand As UShort, _usRunState As UShort
    Private _aucCryptIv As Byte(), _oCrypt As IO.MemoryStream, _ulCryptAddr As UInteger

    Public Sub New(ByVal sFile As String)
        Dim dict As Dictionary(Of String, String)
        Using fs As New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read)
            dict = ReadIni(fs)("DRIVE")
        End Using
        Dim fnGet = Function(sKey As String) If(dict.ContainsKey(sKey), dict(sKey), "")
        Dim fnNum = Function(sKey As String) Str2Uint32(fnGet(sKey))
        Name = fnGet("Name")
        IsUsb = fnGet("Interface") <> "Ethernet"
        Location = fnGet("Location")
        IpAddr = fnGet("IpAddr") : MacAddr = fnGet("MacAddr") : SubnetMask = fnGet("SubnetMask")
        DefaultGateway = fnGet("DefaultGateway") : HostName = fnGet("HostName")
        VfdCode = fnNum("VfdCode")
        _usCodeExt = CUShort(fnNum("CodeExt")) : _usClass = CUShort(fnNum("Class"))
        _ucCodeSub = CByte(fnNum("CodeSub")) : _ucVoltage = CByte(fnNum("Voltage"))
        _ucAddCode1 = CByte(fnNum("AddCode1")) : _ucAddCode2 = CByte(fnNum("AddCode2"))
        Serial = fnGet("Serial") : SerialExpected = fnGet("SerialExpected")
        For i As Integer = 0 To 3
            Dim sArea As String = fnGet("Area" & (i + 1))
            _aiArea(i) = If(sArea.Length > 0, sArea.Split(","c).Select(Function(s) CInt(s.Trim())).ToArray(), {0, 0, 0})
        Next
        Dim asBoot As String() = fnGet("Boot").Split(","c)
        For i As Integer = 0 To 2
            _aiBoot(i) = If(i < asBoot.Length AndAlso asBoot(i).Trim().Length > 0, CInt(asBoot(i).Trim()), 0)
        Next
        _ucPower = CByte(Math.Max(1UI, fnNum("Power")))
        _ucStation = CByte(fnNum("Station"))
        _ucFailSubCommand = If(fnGet("Fail").StartsWith("0x"), CInt(fnNum("Fail")), -1)
        _sFailCommand = fnGet("Fail")
        _InBootMode = fnGet("Mode") = "Boot"
    End Sub

    ''' <summary>The machine code boot frames carry, from the top nibble of the drive's code.</summary>
    Public ReadOnly Property MachineCode As UShort
        Get
            Select Case VfdCode >> 28
                Case 1UI : Return &H10A8US
                Case 2UI : Return &H10F8US
                Case 3UI : Return &H10E8US
                Case Else : Return &H10D8US
            End Select
        End Get
    End Property

    Public ReadOnly Property Restarting As Boolean
        Get
            Return Now < _dtRestartEnd
        End Get
    End Property

    Public Sub Unplug()
        _Plugged = False
        Log("unplugged")
        RaiseEvent Detached(Me)
    End Sub

    Public Sub Plug()
        _Plugged = True
        Log("plugged in")
        RaiseEvent Attached(Me)
    End Sub

    ''' <summary>Ends a restart whose time is over; called regularly by the stand-in.</summary>
    Public Sub Tick()
        If _dtDetachAt <> Date.MinValue AndAlso Now >= _dtDetachAt Then
            _dtDetachAt = Date.MinValue
            RaiseEvent Detached(Me)
        End If
        If _dtRestartEnd <> Date.MinValue AndAlso _dtDetachAt = Date.MinValue AndAlso Now >= _dtRestartEnd Then
            _dtRestartEnd = Date.MinValue
            _InBootMode = _bRestartIntoBoot
            Log("restarted in " & If(_InBootMode, "boot", "VFD") & " mode")
            If _Plugged AndAlso _bRestartDetaches Then RaiseEvent Attached(Me)
        End If
    End Sub

    ''' <summary>
    ''' A restart goes off the bus and comes back (bDetach), or, for a short one after a clear, only
    ''' stops answering for a moment.
    ''' </summary>
    Private Sub Restart(ByVal bIntoBoot As Boolean, ByVal iMilliseconds As Integer, Optional ByVal bDetach As Boolean = True)
        _bRestartIntoBoot = bIntoBoot
        _bRestartDetaches = bDetach
        _bBootCodeLoaded = False
        _dtRestartEnd = Now.AddMilliseconds(iMilliseconds)
        Log("restarting into " & If(bIntoBoot, "boot", "VFD") & " mode")
        ' Goes away just after its reply has gone out.
        If bDetach Then _dtDetachAt = Now.AddMilliseconds(50)
    End Sub

    Private Sub Log(ByVal sText As String)
        Console.WriteLine("[" & Name & "] " & sText)
    End Sub

    ''' <summary>
    ''' Handles one request frame (with its 4-byte ND header) and returns the reply frame, or
    ''' Nothing when the drive does not answer.
    ''' </summary>
    Public Function Handle(ByVal aucFrame As Byte()) As Byte()
        SyncLock Me
            If Not _Plugged OrElse Restarting OrElse aucFrame.Length < 7 Then Return Nothing
            If aucFrame(4) = ENQ Then Return HandleVfd(aucFrame)
            If aucFrame(4) = SOH Then Return HandleBoot(aucFrame)
            Return Nothing
        End SyncLock
    End Function

#Region "VFD mode"
    Private Function HandleVfd(ByVal f As Byte()) As Byte()
        Dim sBody As String = Encoding.ASCII.GetString(f, 5, f.Length - 5)
        Dim sStation As String = sBody.Substring(0, 2)
        If sBody.Length < 9 OrElse CreateCheckSum(f, 5, f.Length - 3) <> Convert.ToInt32(sBody.Substring(sBody.Length - 2), 16) Then
            Log("VFD frame with a wrong checksum -> NAK")
            Return VfdNak(sStation, &H2)
        End If
        If _InBootMode Then
            Log("VFD frame in boot mode -> NAK")
            Return VfdNak(sStation, &H3)
        End If
        If sStation <> "FF" AndAlso Convert.ToInt32(sStation, 16) <> _ucStation + 100 Then
            Return VfdNak(sStation, &H0)
        End If
        Dim sCmd As String = sBody.Substring(2, 4)
        Dim sData As String = sBody.Substring(7, sBody.Length - 9)
        Dim abReply As Byte() = VfdCommand(sStation, sCmd, sData)
        Log("VFD " & sCmd & " " & sData & " -> " & If(abReply Is Nothing, "(restart)", ChrW(abReply(4)).ToString().Replace(ChrW(STX), "STX").Replace(ChrW(ACK), "ACK").Replace(ChrW(NAK), "NAK")))
        Return abReply
    End Function

    Private Function VfdCommand(ByVal st As String, ByVal sCmd As String, ByVal sData As String) As Byte()
        If sCmd = _sFailCommand Then Return VfdNak(st, &HA)
        Select Case sCmd
            Case "0500"
                Return VfdStx(st, VfdCode.ToString("X8"))
            Case "0501"
                Select Case sData
                    Case "00"
                        Return VfdStx(st, VfdCode.ToString("X8") & _usCodeExt.ToString("X4") & _ucCodeSub.ToString("X2") & _usClass.ToString("X4") & _ucVoltage.ToString("X2") & _ucAddCode1.ToString("X2") & _ucAddCode2.ToString("X2"))
                    Case "01", "02"
                        Dim a1 As Integer() = _aiArea(If(sData = "01", 0, 2)), a2 As Integer() = _aiArea(If(sData = "01", 1, 3))
                        Return VfdStx(st, a1(0).ToString("X4") & a1(1).ToString("X2") & a2(0).ToString("X4") & a2(1).ToString("X2") & a1(2).ToString("X4") & "0000" & a2(2).ToString("X4"))
                    Case "03"
                        Return VfdStx(st, String.Concat(_aiBoot.Select(Function(v) v.ToString("D3") & "00000")))
                End Select
            Case "0511"
                Return VfdStx(st, "000000000000" & (_ucPower - 1).ToString("X1") & "000")
            Case "0F50"
                Dim sSerial As String = If(sData = "00", SerialExpected, Serial)
                ' No serial: the field starts with FF.
                Return VfdStx(st, If(sSerial.Length = 0, ChrW(&HFF) & New String("0"c, 15), sSerial.PadRight(16).Substring(0, 16)))
            Case "0F52"
                Return VfdStx(st, "00000000" & "01" & "00" & New String("0"c, 28))
            Case "04FE"
                Return VfdStx(st, If(HostName.Length > 0, HostName, Name).PadRight(20).Substring(0, 20))
            Case "0FD0"
                Return VfdStx(st, "00000000")
            Case "8F5A", "8FA5", "8511", "8514", "9800"
                Return VfdAck(st)
            Case "8F04"
                Dim ulValue As UInteger = Convert.ToUInt32(sData, 16)
                Eeprom(CUShort(ulValue >> 16)) = CUShort(ulValue And &HFFFFUI)
                Log(String.Format("EEPROM {0:X4} = {1:X4}", ulValue >> 16, ulValue And &HFFFFUI))
                Return VfdAck(st)
            Case "8F0D"
                If sData = "A5A5" OrElse sData = "AA55" Then Return VfdAck(st)
                Restart(True, RESTART_MS)
                Return Nothing
            Case "8F11"
                Restart(True, RESTART_MS)
                Return VfdStx(st, New String("0"c, 18))
            Case "84E1"
                Restart(False, RESTART_MS)
                Return VfdAck(st)
            Case "84F1", "84F9", "8628"
                Restart(False, RESTART_MS, False)
                Return VfdAck(st)
        End Select

        Dim usCode As UShort
        If Not UShort.TryParse(sCmd, Globalization.NumberStyles.HexNumber, Nothing, usCode) Then Return VfdNak(st, &HB)
        If sData.Length = 8 AndAlso ((usCode And &HE000US) = &HA000US OrElse (usCode And &HE000US) = &H8000US) Then
            Parameters(CUShort(usCode And &HFFFUS)) = Convert.ToUInt32(sData, 16) >> 8
            Return VfdAck(st)
        ElseIf sData.Length = 0 AndAlso ((usCode And &HE000US) = &H2000US OrElse (usCode And &HE000US) = &H0US) Then
            Dim ulValue As UInteger = 0
            Parameters.TryGetValue(CUShort(usCode And &HFFFUS), ulValue)
            Return VfdStx(st, "0000" & ulValue.ToString("X6"))
        End If
        Return VfdNak(st, &HB)
    End Function

    Private Function VfdStx(ByVal st As String, ByVal sData As String) As Byte()
        Dim aucBody As Byte() = Encoding.GetEncoding(28591).GetBytes(" " & st & sData & " ")
        aucBody(0) = STX
        aucBody(aucBody.Length - 1) = ETX
        Dim iSum As Integer = CreateCheckSum(aucBody, 1, aucBody.Length - 2)
        Return WithHeader(0, aucBody.Concat(Encoding.ASCII.GetBytes(iSum.ToString("X2"))).ToArray())
    End Function

    Private Function VfdAck(ByVal st As String) As Byte()
        Return WithHeader(0, {ACK}.Concat(Encoding.ASCII.GetBytes(st)).ToArray())
    End Function

    Private Function VfdNak(ByVal st As String, ByVal iError As Integer) As Byte()
        Return WithHeader(0, {NAK}.Concat(Encoding.ASCII.GetBytes(st & iError.ToString("X2"))).ToArray())
    End Function
#End Region

#Region "Boot mode"
    Private Function HandleBoot(ByVal f As Byte()) As Byte()
        If f.Length < 12 Then Return Nothing
        Dim ucSub As Byte = f(7)
        Dim iLength As Integer = f(8) * 256 + f(9)
        If f.Length <> 12 + iLength OrElse CreateCheckSum(f, 4, f.Length - 3) <> Convert.ToInt32(Encoding.ASCII.GetString(f, f.Length - 2, 2), 16) Then
            Log("boot frame with a wrong checksum -> NAK")
            Return BootReply(ucSub, BOOT_NAK, {&H0, &H2})
        End If
        If Not _InBootMode Then
            Log(String.Format("boot {0:X2} in VFD mode -> NAK", ucSub))
            Return BootReply(ucSub, BOOT_NAK, {&H0, &H3})
        End If
        Dim d(iLength - 1) As Byte
        Array.Copy(f, 10, d, 0, iLength)
        Dim aucReply As Byte() = BootCommand(ucSub, d)
        Return aucReply
    End Function

    Private Function BootCommand(ByVal ucSub As Byte, ByVal d As Byte()) As Byte()
        If ucSub = _ucFailSubCommand Then
            Log(String.Format("boot {0:X2} -> refused (set up to fail)", ucSub))
            Return BootError(ucSub, &H4006)
        End If
        Select Case ucSub
            Case &H0
                Dim r(515) As Byte
                SetData16(r, 4, MachineCode) : SetData16(r, 6, CUShort(_aiBoot(0)))
                For i As Integer = 0 To 3
                    SetData16(r, 8 + 8 * i, CUShort(_aiArea(i)(0))) : SetData16(r, 10 + 8 * i, CUShort(_aiArea(i)(1))) : SetData16(r, 12 + 8 * i, CUShort(_aiArea(i)(2)))
                Next
                SetData16(r, 14, CUShort(_aiBoot(1))) : SetData16(r, 22, CUShort(_aiBoot(2)))
                Log("boot 00 read model info")
                Return BootReply(ucSub, BOOT_ACK, r)
            Case &H1
                Dim r(12) As Byte
                SetData16(r, 0, CUShort(VfdCode >> 16)) : SetData16(r, 2, CUShort(VfdCode And &HFFFFUI))
                SetData16(r, 4, _usCodeExt) : SetData16(r, 6, _usClass)
                r(8) = _ucCodeSub : r(9) = _ucVoltage : r(10) = _ucAddCode1 : r(11) = _ucAddCode2 : r(12) = _ucPower
                Log("boot 01 read basic info")
                Return BootReply(ucSub, BOOT_ACK, r)
            Case &H2
                Dim r As Byte() = Encoding.ASCII.GetBytes(Serial.PadRight(16).Substring(0, 16))
                If Serial.Length = 0 Then r(0) = &HFF
                Log("boot 02 read serial")
                Return BootReply(ucSub, BOOT_ACK, r)
            Case &H3
                Dim r(9) As Byte
                SetData16(r, 2, _usCommand) : SetData16(r, 4, _usCmdArea) : SetData16(r, 6, _usCommand) : SetData16(r, 8, _usRunState)
                Log("boot 03 status: run state " & _usRunState)
                _usRunState = CUShort(Math.Max(0, _usRunState - 6))
                Return BootReply(ucSub, BOOT_ACK, r)
            Case &H7F
                Dim ulAddr As UInteger = GetData32(d, 2)
                Dim r(d(6) * 256 + d(7) - 1) As Byte
                Dim oArea As SortedDictionary(Of UInteger, Byte) = AreaOf(_usCmdArea)
                For i As Integer = 0 To r.Length - 1
                    If Not oArea.TryGetValue(ulAddr + CUInt(i), r(i)) Then r(i) = &HFF
                Next
                Log(String.Format("boot 7F read memory {0:X8} {1} bytes", ulAddr, r.Length))
                Return BootReply(ucSub, BOOT_ACK, r)
            Case &H82
                _usCommand = CUShort(d(0) * 256 + d(1))
                _usCmdArea = CUShort(d(2) * 256 + d(3))
                Log(String.Format("boot 82 command {0} on area {1}", _usCommand, _usCmdArea))
                Return BootOk(ucSub)
            Case &H89
                Log("boot 89 init")
                Return BootOk(ucSub)
            Case &H8F
                _bBootCodeLoaded = True
                Log(String.Format("boot 8F boot code {0} bytes at {1:X8}", d.Length - 6, GetData32(d, 2)))
                Return BootOk(ucSub)
            Case &HFD
                Dim iDelay As Integer = If(d(0) = &HD0, d(1) * 1000, RESTART_MS)
                Log("boot FD reset")
                Dim aucReply As Byte() = BootOk(ucSub)
                Restart(False, iDelay)
                Return aucReply
        End Select

        ' The guarded commands: install ID (four digits) and machine code first.
        If d.Length < 6 Then Return BootError(ucSub, &H3)
        Dim iInstallId As Integer = CInt(Val(Encoding.ASCII.GetString(d, 0, 4)))
        Dim usMachine As UShort = CUShort(d(4) * 256 + d(5))
        If (iInstallId <> 3509 AndAlso iInstallId <> 1965) OrElse usMachine <> MachineCode Then
            Log(String.Format("boot {0:X2} refused: install ID {1}, machine code {2:X4}", ucSub, iInstallId, usMachine))
            Return BootError(ucSub, &H400A)
        End If
        Select Case ucSub
            Case &H80
                Log("boot 80 judge model info: ok")
                Return BootOk(ucSub)
            Case &H83
                Log(String.Format("boot 83 start command {0} on area {1}", _usCommand, _usCmdArea))
                Return BootOk(ucSub)
            Case &H84
                Log("boot 84 end of area " & _usCmdArea)
                Return BootOk(ucSub)
            Case &H90
                AreaOf(_usCmdArea).Clear()
                _usRunState = 17
                Log("boot 90 erase area " & _usCmdArea)
                Return BootOk(ucSub)
            Case &H91, &H94
                Dim ulAddr As UInteger = GetData32(d, 6)
                Dim aucData(d.Length - 13) As Byte
                Array.Copy(d, 10, aucData, 0, aucData.Length)
                If ucSub = &H91 Then
                    WriteFlash(ulAddr, aucData)
                    Log(String.Format("boot 91 write area {0} {1:X8} {2} bytes", _usCmdArea, ulAddr, aucData.Length))
                    Return BootOk(ucSub)
                End If
                Dim bSame As Boolean = VerifyFlash(ulAddr, aucData)
                Log(String.Format("boot 94 verify area {0} {1:X8} {2} bytes: {3}", _usCmdArea, ulAddr, aucData.Length, If(bSame, "ok", "differs")))
                Return If(bSame, BootOk(ucSub), BootError(ucSub, &H4007))
            Case &H93
                _usRunState = 17
                Log("boot 93 CRC check of area " & _usCmdArea)
                Return BootOk(ucSub)
            Case &H95
                Return WriteVerifyCrypt(ucSub, d)
        End Select
        Log(String.Format("boot {0:X2} unknown -> NAK", ucSub))
        Return BootReply(ucSub, BOOT_NAK, {&H0, &HB})
    End Function

    ''' <summary>
    ''' Encrypted blocks: the first (index 0) starts with the IV; the last (index FFFFFFFF) ends the
    ''' area, which the drive then decrypts with the stand-in key and writes from the first address.
    ''' </summary>
    Private Function WriteVerifyCrypt(ByVal ucSub As Byte, ByVal d As Byte()) As Byte()
        If Not _bBootCodeLoaded Then
            Log("boot 95 without boot code -> refused")
            Return BootError(ucSub, &H4005)
        End If
        Dim ulAddr As UInteger = GetData32(d, 6), ulIndex As UInteger = GetData32(d, 10)
        Dim iLength As Integer = d(d.Length - 2) * 256 + d(d.Length - 1)
        Dim iStart As Integer = 14
        If ulIndex = 0 Then
            _aucCryptIv = d.Skip(14).Take(16).ToArray()
            _oCrypt = New IO.MemoryStream
            _ulCryptAddr = ulAddr
            iStart += 16
            iLength -= 16
        End If
        If _oCrypt Is Nothing Then Return BootError(ucSub, &H4005)
        _oCrypt.Write(d, iStart, iLength)
        Log(String.Format("boot 95 write/verify area {0} {1:X8} block {2:X}", _usCmdArea, ulAddr, ulIndex))
        If ulIndex = UInteger.MaxValue Then
            Dim aucPlain As Byte()
            Try
                aucPlain = Decrypt(_oCrypt.ToArray(), _aucCryptIv)
            Catch ex As CryptographicException
                Log("decryption failed")
                Return BootError(ucSub, &H4005)
            End Try
            WriteFlash(_ulCryptAddr, aucPlain)
            Log(String.Format("decrypted {0} bytes into area {1} at {2:X8}", aucPlain.Length, _usCmdArea, _ulCryptAddr))
            _oCrypt = Nothing
        End If
        Return BootOk(ucSub)
    End Function

    Private Function Decrypt(ByVal aucCrypt As Byte(), ByVal aucIv As Byte()) As Byte()
        Using oAes As New AesManaged With {.Mode = CipherMode.CBC, .Padding = PaddingMode.PKCS7}
            Using oTransform As ICryptoTransform = oAes.CreateDecryptor(VfdPacker.VfdPacker.StandInKey(aucIv, AddressOf VFD_Update_Tool2.Class_Decrypt.CreateKey2), aucIv)
                Return oTransform.TransformFinalBlock(aucCrypt, 0, aucCrypt.Length)
            End Using
        End Using
    End Function

    Private Function AreaOf(ByVal usArea As UShort) As SortedDictionary(Of UInteger, Byte)
        If Not Flash.ContainsKey(usArea) Then Flash(usArea) = New SortedDictionary(Of UInteger, Byte)
        Return Flash(usArea)
    End Function

    ''' <summary>
    ''' Writes into the set area. A firmware image that starts with "VFDV", RomNo, minor and
    ''' version x 100 (16-bit words) becomes the version the area reports.
    ''' </summary>
    Private Sub WriteFlash(ByVal ulAddr As UInteger, ByVal aucData As Byte())
        Dim oArea As SortedDictionary(Of UInteger, Byte) = AreaOf(_usCmdArea)
        For i As Integer = 0 To aucData.Length - 1
            oArea(ulAddr + CUInt(i)) = aucData(i)
        Next
        If aucData.Length >= 10 AndAlso Encoding.ASCII.GetString(aucData, 0, 4) = "VFDV" AndAlso _usCmdArea >= 1 AndAlso _usCmdArea <= 4 Then
            _aiArea(_usCmdArea - 1) = {aucData(4) * 256 + aucData(5), aucData(6) * 256 + aucData(7), aucData(8) * 256 + aucData(9)}
        End If
    End Sub

    Private Function VerifyFlash(ByVal ulAddr As UInteger, ByVal aucData As Byte()) As Boolean
        Dim oArea As SortedDictionary(Of UInteger, Byte) = AreaOf(_usCmdArea)
        Dim ucValue As Byte
        For i As Integer = 0 To aucData.Length - 1
            If Not oArea.TryGetValue(ulAddr + CUInt(i), ucValue) OrElse ucValue <> aucData(i) Then Return False
        Next
        Return True
    End Function

    Private Function BootOk(ByVal ucSub As Byte) As Byte()
        Return BootReply(ucSub, BOOT_ACK, {&H0, &H0})
    End Function

    Private Function BootError(ByVal ucSub As Byte, ByVal usError As UShort) As Byte()
        Return BootReply(ucSub, BOOT_ACK, {CByte(usError >> 8), CByte(usError And &HFFUS)})
    End Function

    Private Function BootReply(ByVal ucSub As Byte, ByVal ucCode As Byte, ByVal aucData As Byte()) As Byte()
        Dim aucBody(5 + aucData.Length) As Byte
        aucBody(0) = ucCode : aucBody(1) = &H46 : aucBody(2) = &H46 : aucBody(3) = ucSub
        aucBody(4) = CByte(aucData.Length >> 8) : aucBody(5) = CByte(aucData.Length And &HFF)
        Array.Copy(aucData, 0, aucBody, 6, aucData.Length)
        Dim iSum As Integer = CreateCheckSum(aucBody, 0, aucBody.Length - 1)
        Return WithHeader(&H10, aucBody.Concat(Encoding.ASCII.GetBytes(iSum.ToString("X2"))).ToArray())
    End Function
#End Region

    Private Shared Function WithHeader(ByVal ucType As Byte, ByVal aucBody As Byte()) As Byte()
        Return {ucType, CByte(0), CByte(aucBody.Length And &HFF), CByte(aucBody.Length >> 8)}.Concat(aucBody).ToArray()
    End Function

End Class
