''' <summary>
''' Holds the state of one connected drive during an update, and defines the structures, enums and
''' constants used to describe a firmware package and its results. The constructor creates the
''' Class_Communication instance that every device-facing property reads from (model name, serial
''' number, USB location, IP address and the four version strings), and Dispose releases it. The
''' remaining properties are plain get/set wrappers over private fields that record status, timing
''' and which actions are currently allowed. The nested structures form a tree: VfdFile_t holds one
''' VfdInfo_t, an array of Firmware_t and one Signature_t, each keeping its raw byte blocks
''' alongside decoded fields.
''' </summary>
Public Class Class_VfdInfo
    Implements IDisposable

#Region "Type definition"
    ''' <summary>
    ''' Top of the package tree. Array fields in these structures are Nothing until ReDim'd, and
    ''' assigning a structure copies only the array references, so two copies share and modify the
    ''' same byte data.
    ''' </summary>
    <Serializable()>
    Public Structure VfdFile_t
        Dim stVfdInfoData As Class_VfdInfo.VfdInfo_t
        ''' <summary>
        ''' One entry per firmware image; Nothing until sized.
        ''' </summary>
        Dim aucFirmwareData() As Class_VfdInfo.Firmware_t
        Dim stSignatureData As Class_VfdInfo.Signature_t
    End Structure

    <Serializable()>
    Public Structure VfdInfo_t
        Dim stData As Class_VfdInfo.VfdInfoData_t
        Dim sModelName As String
        Dim stModelMask As Class_VfdInfo.ModelInfo_t
        Dim astModelCode() As Class_VfdInfo.ModelInfo_t
        Dim astEepromData() As Class_VfdInfo.EepromInfo_t
        Dim ucFileCount As Byte
    End Structure

    ''' <summary>
    ''' Raw byte blocks of the drive-information section, kept separately so each block can be
    ''' handled on its own.
    ''' </summary>
    <Serializable()>
    Public Structure VfdInfoData_t
        Dim aucHeader() As Byte
        Dim aucCBCIV() As Byte
        Dim aucVfdInfo() As Byte
        Dim aucModelData() As Byte
        Dim aucEepromData() As Byte
    End Structure

    <Serializable()>
    Public Structure ModelInfo_t
        Dim usIndex As UInt16
        Dim ulModelCode1 As UInt32
        Dim ulModelCode2 As UInt32
        Dim ulModelCode3 As UInt32
    End Structure

    <Serializable()>
    Public Structure EepromInfo_t
        Dim usAddr As UInt16
        Dim usData As UInt16
    End Structure

    <Serializable()>
    Public Structure Firmware_t
        Dim stData As FirmwareData_t
        Dim sFilename As String
        Dim stMotorola As MotorolaFormat_t
        Dim eArea As InstallArea_e
        Dim ucDisplayArea As Byte
        Dim ucVersionCheck As Byte
        Dim stVersion As SwVersion_t
        Dim ulTopAddr As UInt32
        Dim ulEndAddr As UInt32
        Dim ulMinAddr As UInt32
        Dim ulMaxAddr As UInt32
        Dim bCrcCheck As Boolean
        Dim usFlashMinSize As UInt16
        Dim usInstallID As UInt16
        Dim usSendBlockSize As UInt16
    End Structure

    <Serializable()>
    Public Structure FirmwareData_t
        Dim aucHeader() As Byte
        Dim aucCBCIV() As Byte
        Dim aucFWInfo() As Byte
        Dim aucPlainFirmware() As Byte
        Dim aucCryptFirmware() As Byte
    End Structure

    <Serializable()>
    Public Structure Signature_t
        Dim aucHeader() As Byte
        Dim aucSignature() As Byte
    End Structure

    <Serializable()>
    Public Structure MotorolaFormat_t
        Dim ucDataFormat As Byte 'S1/S2/S3
        Dim usRecordLength As UShort
        Dim usS0RecordLength As UShort
        Dim aucS0Data() As Byte
    End Structure

    <Serializable()>
    Public Structure SwVersion_t
        Dim ulRomNoAddr As UInt32
        Dim ulRomNoSubAddr As UInt32
        Dim ulLocalVersionAddr As UInt32
        Dim ulBootVersionAddr As UInt32
        Dim sRomNo As String
        Dim sRomNoSub As String
        Dim sLocalVersion As String
    End Structure

    <Serializable()>
    Public Structure IniData_t
        Dim sKey As String
        Dim sValue As String
    End Structure

    ''' <summary>
    ''' The values group by their high bits, with a sub-step in the low byte for related stages. For
    ''' example, Error_Flash_Clr0..Clr3 are &amp;H8600..&amp;H8603 and the decrypt errors step by
    ''' &amp;H100 from &amp;H2100 upward.
    ''' </summary>
    Public Enum AppErrorCode_e As UInt16
        Success = 0
        Error_OS_Version = 4096
        Error_NetFrameWork_Version = 4097
        Error_FRC2_Version = 4098
        Error_Dll_Not_Found = 4099
        Error_File_Not_Found = 4100
        Error_OS_Bit = 4101

        Error_Read_Firmware = 8192
        Error_Decrypt_VfdInfo_FileVersion = 8448
        Error_Decrypt_VfdInfo_ID = 8704
        Error_Decrypt_VfdInfo_DataType = 8960
        Error_Decrypt_Firmware_ID = 9216
        Error_Decrypt_Firmware_DataType = 9472
        Error_Decrypt_Signature_ID = 9728
        Error_Decrypt_Signature_DataType = 9984
        Error_Decrypt_Signature_Not_Match = 10240

        Error_No_Ethernet_Adapter = 12288
        Error_VFD_Not_Found = 16384
        Error_VFD_Not_Selected = 20480
        Error_No_VFD_On_List = 24576
        Error_Not_Found_Excel = 24577

        Error_Not_Supported_VFD = 28672

        Error_Pr_Chk0 = 32768
        Error_Boot_Program0 = 33024
        Error_Boot_Program1 = 33025
        Error_Boot_Program2 = 33026

        Error_VFD_Info_Rd = 33280

        Error_Judge_VFD_Info0 = 33536
        Error_Judge_VFD_Info1 = 33537
        Error_Judge_VFD_Info2 = 33538

        Error_Boot_Com_Set = 33792
        Error_Boot_Com_Start = 34048
        Error_Flash_Clr0 = 34304
        Error_Flash_Clr1 = 34305
        Error_Flash_Clr2 = 34306
        Error_Flash_Clr3 = 34307
        Error_Update0 = 34560
        Error_Update1 = 34561
        Error_Update2 = 34562
        Error_CRC_Chk0 = 34816
        Error_CRC_Chk1 = 34817
        Error_CRC_Chk2 = 34818
        Error_CRC_Chk3 = 34819
        Error_Com_End = 35072
        Error_Inv_Rst0 = 35328
        Error_Inv_Rst1 = 35329

        Error_Alm_Clr = 36864
        Error_Pr_All_Clr = 36865

        Error_Pb_Erom_Ini_Pr = 37121
        Error_Pb_Erom_Ini_Rst = 37122
    End Enum

    ''' <summary>
    ''' The states are spaced by &amp;H10 in the order of an update run, and Detached sits apart at
    ''' &amp;HF0.
    ''' </summary>
    Public Enum DeviceStatus_e
        Init = &H0
        VfdMode = &H10
        BootMode = &H20
        StartBootPRG = &H30
        StartInstall = &H40
        UpdateSuccessful = &H50
        UpdateFailed = &H60

        Detached = &HF0
    End Enum
    Public Enum InstallArea_e
        Area1 = 1
        Area2 = 2
        Area3 = 3
        Area4 = 4

        Area17 = 17
        Area18 = 18
        Area19 = 19

        Area255 = 255
    End Enum
    Public Enum MotorolaFormat_e
        TypeS1 = 4
        TypeS2 = 6
        TypeS3 = 8
    End Enum
    ''' <summary>
    ''' The Mask members of FileDataType_e, FileFormat_e, SignatureFlag_e and CryptFlag_e cover
    ''' separate bits (&amp;HF000, &amp;HF00, &amp;H2, &amp;H1), so each field can be isolated from
    ''' one value with And. For example, &amp;HC301 gives FirmwareWithCrc (&amp;HC000), Version3
    ''' (&amp;H300), NoSignature (0) and CryptData (1). Mask and VfdInfo share the value &amp;HF000.
    ''' </summary>
    Public Enum FileDataType_e
        Mask = 61440 '&HF000
        FirmwareWithCrc = &HC000
        FirmwareNoCrc = &HD000
        Signature = &HE000
        VfdInfo = &HF000
    End Enum
    Public Enum FileFormat_e
        Mask = 3840     '0xF00
        Version1 = 256  '   0x100
        Version2 = 512  '   0x200
        Version3 = 768  '   0x300
        Version4 = 1024 '   0x400
    End Enum
    Public Enum SignatureFlag_e
        Mask = &H2
        NoSignature = &H0
        WithSignature = &H2
    End Enum
    Public Enum CryptFlag_e
        Mask = &H1
        PlainData = &H0
        CryptData = &H1
    End Enum
    Public Enum InterfaceType_e
        USB = &H0
        Ether = &H1
    End Enum
    Public Enum DisplayArea_e
        Area1 = &H1
        Area2 = &H2
        Area3 = &H3
        Area4 = &H4
    End Enum
    Public Enum ApplicationMode_e
        NormalMode = &H0
        SuperMode = &H1
        AdminMode = &H2
    End Enum

    ''' <summary>
    ''' Each member is a single bit (bits 0 to 12), so members combine with Or and are tested with
    ''' And. For example, ModelName Or FileCount = &amp;H9.
    ''' </summary>
    <Flags()>
    Public Enum IniCheckFlag
        ModelName = &H1
        ModelCode = &H2
        ModelMask = &H4
        FileCount = &H8

        FileName = &H10
        InstallArea = &H20
        DisplayArea = &H40
        VersionCheck = &H80

        TopAddr = &H100
        EndAddr = &H200
        CrcCheck = &H400
        FlashMinSize = &H800

        InstallID = &H1000
    End Enum
#End Region

#Region "Constant definition"

    ''' <summary>
    ''' The UI suffix is required because &amp;HF0000000 without it is a negative Integer literal,
    ''' which cannot convert to UInt32. And-ing a model code with this mask keeps the top nibble
    ''' only: &amp;H20001234 And MODEL_MASK = &amp;H20000000, which equals MODEL_F800.
    ''' </summary>
    Public Const MODEL_MASK As UInt32 = &HF0000000UI

    ''' <summary>
    ''' Each model value occupies only the top nibble. These four fit in a positive Integer, so they
    ''' need no UI suffix.
    ''' </summary>
    Public Const MODEL_A800 As UInt32 = &H10000000
    Public Const MODEL_F800 As UInt32 = &H20000000
    Public Const MODEL_E800 As UInt32 = &H30000000
    Public Const MODEL_D800 As UInt32 = &H40000000


    ''' <summary>
    ''' Top-nibble values &amp;HE and &amp;HF exceed the Integer range and therefore carry UI.
    ''' MODEL_AF800_BOOT has the same value as MODEL_MASK.
    ''' </summary>
    Public Const MODEL_E800_BOOT As UInt32 = &HE0000000UI
    Public Const MODEL_AF800_BOOT As UInt32 = &HF0000000UI


    ''' <summary>
    ''' Candidate block sizes, in bytes, for Firmware_t.usSendBlockSize-style values.
    ''' </summary>
    Public Const BLOCK_SIZE_256 As UInt16 = 256
    Public Const BLOCK_SIZE_512 As UInt16 = 512
    Public Const BLOCK_SIZE_1024 As UInt16 = 1024
#End Region

#Region "Variable definition"
    ''' <summary>
    ''' Starts as NormalMode and only changes through the AppMode setter.
    ''' </summary>
    Private _eAppMode As ApplicationMode_e
    ''' <summary>
    ''' Owned by this object and released in Dispose. Every device-facing property dereferences it.
    ''' </summary>
    Private _cVfdComm As Class_Communication

    Private _bCheckBox As Boolean
    Private _sStatusMsg As String
    Private _eDeviceStatus As DeviceStatus_e
    Private _bInstallAvailable As Boolean
    Private _bOlderVersion As Boolean
    Private _bResetAvailable As Boolean
    Private _bResetWaitAvailable As Boolean
    Private _bDecryptAvailable As Boolean
    Private _bPrCleared As Boolean
    Private _bErrCleared As Boolean
    Private _sInstallDate As String
    Private _sInstallTime As String
    ''' <summary>
    ''' Left at Date's default (midnight, January 1 of year 1) until StartTime is assigned.
    ''' </summary>
    Private _stStartTime As Date
#End Region

    ''' <summary>
    ''' Creates the communication object first, so the delegating properties have an instance to
    ''' read from as soon as construction ends.
    ''' </summary>
    Sub New()
        _cVfdComm = New Class_Communication

        _eAppMode = ApplicationMode_e.NormalMode
        _bCheckBox = False
        _sStatusMsg = ""
        _eDeviceStatus = DeviceStatus_e.Init
        _bInstallAvailable = False
        _bResetAvailable = False
        _bResetWaitAvailable = False
        _bDecryptAvailable = False
        _bPrCleared = False
        _bErrCleared = False
        _sInstallDate = ""
        _sInstallTime = ""
        ' The only flag that starts True; every other status flag starts False.
        _bOlderVersion = True
    End Sub

    ''' <summary>
    ''' Releases only the current _cVfdComm. An instance replaced through the VfdComm setter is not
    ''' disposed here. The Nothing check covers the case where the setter assigned Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _cVfdComm IsNot Nothing Then
            _cVfdComm.Dispose()
        End If
    End Sub

#Region "Property"
    Public Property AppMode As ApplicationMode_e
        Get
            Return _eAppMode
        End Get
        Set(value As ApplicationMode_e)
            _eAppMode = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning replaces the instance that this object reads from and disposes; the previous
    ''' instance is left as it was.
    ''' </summary>
    Public Property VfdComm As Class_Communication
        Get
            Return _cVfdComm
        End Get
        Set(value As Class_Communication)
            _cVfdComm = value
        End Set
    End Property

    Public Property CheckBox As Boolean
        Get
            Return _bCheckBox
        End Get
        Set(value As Boolean)
            _bCheckBox = value
        End Set
    End Property

    Public ReadOnly Property ModelName As String
        Get
            Return _cVfdComm.ModelName
        End Get
    End Property
    Public ReadOnly Property SerialNumber As String
        Get
            ' Reads the serial number through Class_Communication's default indexed property,
            ' keyed by the serial command index.
            Return _cVfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL)
        End Get
    End Property

    Public ReadOnly Property UsbLocation As String
        Get
            ' An empty string means no USB object is set on the communication instance; IpAddress
            ' follows the same rule for Ethernet.
            If _cVfdComm.VfdUSB IsNot Nothing Then
                Return _cVfdComm.VfdUSB.Location
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property IpAddress As String
        Get
            If _cVfdComm.VfdEthernet IsNot Nothing Then
                Return _cVfdComm.VfdEthernet.IpAddr
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Version As String
        Get
            ' Looks for the current culture's decimal separator rather than a fixed '.', so the
            ' match depends on the machine's regional settings. When the separator is absent, the
            ' property returns an empty string.
            Dim iDotPosition As Integer = _cVfdComm.VfdVersion(0).sLocalVersion.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            If iDotPosition >= 0 Then
                ' Takes the digits before the separator as the major number and pads it to two
                ' places. For example, "3.10" becomes Substring "3", then UInt16 3, then "03". A
                ' non-numeric prefix makes Convert.ToUInt16 throw FormatException.
                Return Format(Convert.ToUInt16(_cVfdComm.VfdVersion(0).sLocalVersion.Substring(0, iDotPosition)), "00")
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Builds the display string for version slot 0 from RomNo and RomNoSub, adding the local
    ''' version in parentheses only when it is non-empty. For example, "AB" + "C" + "1.02" gives
    ''' "ABC(1.02)", and without a local version it gives "ABC".
    ''' </summary>
    Public ReadOnly Property Version1 As String
        Get
            If _cVfdComm.VfdVersion(0).sLocalVersion.Length > 0 Then
                Return _cVfdComm.VfdVersion(0).sRomNo & _cVfdComm.VfdVersion(0).sRomNoSub & "(" & _cVfdComm.VfdVersion(0).sLocalVersion & ")"
            Else
                Return _cVfdComm.VfdVersion(0).sRomNo & _cVfdComm.VfdVersion(0).sRomNoSub
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same format as Version1 for version slot 1.
    ''' </summary>
    Public ReadOnly Property Version2 As String
        Get
            If _cVfdComm.VfdVersion(1).sLocalVersion.Length > 0 Then
                Return _cVfdComm.VfdVersion(1).sRomNo & _cVfdComm.VfdVersion(1).sRomNoSub & "(" & _cVfdComm.VfdVersion(1).sLocalVersion & ")"
            Else
                Return _cVfdComm.VfdVersion(1).sRomNo & _cVfdComm.VfdVersion(1).sRomNoSub
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same format as Version1 for version slot 2.
    ''' </summary>
    Public ReadOnly Property Version3 As String
        Get
            If _cVfdComm.VfdVersion(2).sLocalVersion.Length > 0 Then
                Return _cVfdComm.VfdVersion(2).sRomNo & _cVfdComm.VfdVersion(2).sRomNoSub & "(" & _cVfdComm.VfdVersion(2).sLocalVersion & ")"
            Else
                Return _cVfdComm.VfdVersion(2).sRomNo & _cVfdComm.VfdVersion(2).sRomNoSub
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same format as Version1 for version slot 3. All four slots must exist in VfdVersion, or
    ''' indexing throws.
    ''' </summary>
    Public ReadOnly Property Version4 As String
        Get
            If _cVfdComm.VfdVersion(3).sLocalVersion.Length > 0 Then
                Return _cVfdComm.VfdVersion(3).sRomNo & _cVfdComm.VfdVersion(3).sRomNoSub & "(" & _cVfdComm.VfdVersion(3).sLocalVersion & ")"
            Else
                Return _cVfdComm.VfdVersion(3).sRomNo & _cVfdComm.VfdVersion(3).sRomNoSub
            End If
        End Get
    End Property
    Public Property StatusMsg As String
        Get
            Return _sStatusMsg
        End Get
        Set(value As String)
            _sStatusMsg = value
        End Set
    End Property
    Public Property DeviceStatus As DeviceStatus_e
        Get
            Return _eDeviceStatus
        End Get
        Set(value As DeviceStatus_e)
            _eDeviceStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Plain flag storage with no check against DeviceStatus; callers set each flag themselves.
    ''' </summary>
    Public Property InstallAvailable As Boolean
        Get
            Return _bInstallAvailable
        End Get
        Set(value As Boolean)
            _bInstallAvailable = value
        End Set
    End Property
    Public Property OlderVersion As Boolean
        Get
            Return _bOlderVersion
        End Get
        Set(value As Boolean)
            _bOlderVersion = value
        End Set
    End Property
    Public Property ResetAvailable As Boolean
        Get
            Return _bResetAvailable
        End Get
        Set(value As Boolean)
            _bResetAvailable = value
        End Set
    End Property
    Public Property ResetWaitAvailable As Boolean
        Get
            Return _bResetWaitAvailable
        End Get
        Set(value As Boolean)
            _bResetWaitAvailable = value
        End Set
    End Property
    Public Property DecryptAvailable As Boolean
        Get
            Return _bDecryptAvailable
        End Get
        Set(value As Boolean)
            _bDecryptAvailable = value
        End Set
    End Property
    Public Property PrCleared As Boolean
        Get
            Return _bPrCleared
        End Get
        Set(value As Boolean)
            _bPrCleared = value
        End Set
    End Property
    Public Property ErrCleared As Boolean
        Get
            Return _bErrCleared
        End Get
        Set(value As Boolean)
            _bErrCleared = value
        End Set
    End Property
    Public Property InstallDate As String
        Get
            Return _sInstallDate
        End Get
        Set(value As String)
            _sInstallDate = value
        End Set
    End Property
    Public Property InstallTime As String
        Get
            Return _sInstallTime
        End Get
        Set(value As String)
            _sInstallTime = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; nothing in this class computes elapsed time from it.
    ''' </summary>
    Public Property StartTime As Date
        Get
            Return _stStartTime
        End Get
        Set(value As Date)
            _stStartTime = value
        End Set
    End Property
#End Region


End Class
