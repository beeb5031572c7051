' Talks to a VFD through a caller-supplied USB or Ethernet transport, using two framings: ASCII
' command frames for the running application, and binary sub-command frames for its boot loader,
' which reads model data and writes flash. Each command method builds its request with
' CreateSendData and exchanges it through SendReceiveInv or SendReceiveUpdate. Those two pick the
' transport from CommType and turn the reply into an ErrorCode_e value; most callers then parse
' fixed reply offsets into shared fields. CommType and the matching transport must be set first.
' CheckVfdMode then finds the mode and station, and the machine code read by GetVfdInfo or
' BootReadModelInfo decides which later commands run.
Option Compare Text
Option Explicit On

Imports System.Text
''' <summary>
''' Keeps the state of one connected drive (transport, station, mode, machine code, basic info,
''' versions, serials) together with the command methods that fill it, so results parsed by one call
''' steer the frames that later calls build and send.
''' </summary>
Public Class Class_Communication
    Implements IDisposable

    ''' --------------------------------------------------------------------
    ''' Constant Field(Public)
    ''' --------------------------------------------------------------------
    '---Constant of Initial Parameter---
    Public Const INSTALL_ID_STD As UInt16 = 3509UI
    Public Const INSTALL_ID_BOOT As UInt16 = 1965UI

    '---Constant of Time Out---
    Public Const TIME_OUT_100ms As UInt16 = 100UI
    ''' <summary>
    ''' These are millisecond timeouts handed to the transport. 100 ms is used only by the station
    ''' scan and the two boot-mode probes (BootInitMode, BootReadModelInfo), so a silent station or
    ''' a missing boot loader costs little. Most other commands use 2000 ms.
    ''' </summary>
    Public Const TIME_OUT_500ms As UInt16 = 500UI
    Public Const TIME_OUT_1000ms As UInt16 = 1000UI
    Public Const TIME_OUT_2000ms As UInt16 = 2000UI

    '--- Version ---
    Public Const BOOT_VERSION_1 As Byte = 0
    ''' <summary>
    ''' Indexes into _BootVersion; BOOT_VERSION_3 is also the array's upper bound, so it has three
    ''' entries.
    ''' </summary>
    Public Const BOOT_VERSION_2 As Byte = 1
    Public Const BOOT_VERSION_3 As Byte = 2

    '--- ND Header data count ---
    Public Const ND_HEADER_SIZE As Byte = 4

    '--- Header Define ---
    Public Const SOH_DATA As Byte = 1
    ''' <summary>
    ''' Every frame from CreateSendData, and every Ethernet reply rebuilt by the send/receive
    ''' helpers, starts with a 4-byte header: byte 0 the application type, byte 1 this reserved
    ''' value, bytes 2-3 the count of bytes after the header, low byte first. SOH_DATA is instead
    ''' the first payload byte of boot-loader frames, at index ND_HEADER_SIZE.
    ''' </summary>
    Public Const RSV_DATA As Byte = 0

    ''' --------------------------------------------------------------------
    ''' Constant Field(Private)
    ''' --------------------------------------------------------------------
    Private Const MAX_STATION_NUMBER As UInt32 = 32UI

    '--- VFD Command ---
    Private Const VFD_RELEASE_LVL2_CMD As String = "8F5A"
    ''' <summary>
    ''' The command and data strings are sent as their UTF-8 bytes: four command characters, then
    ''' any number of data characters. An empty data string gives a frame with no data characters at
    ''' all.
    ''' </summary>
    Private Const VFD_RELEASE_LVL2_DAT As String = "1322"
    Private Const VFD_RELEASE_LVL3_CMD As String = "8FA5"
    Private Const VFD_RELEASE_LVL3_DAT As String = "1323"
    Private Const VFD_START_BOOT_CMD As String = "8F0D"
    Private Const VFD_START_BOOT_DAT1 As String = "A5A5"
    Private Const VFD_START_BOOT_DAT2 As String = "AA55"
    Private Const VFD_START_BOOT_DAT3 As String = "ABCD"
    Private Const VFD_START_BOOT_E800_CMD As String = "8F11"
    ''' <summary>
    ''' StartBootProgramE800 sends the _SA string as the data of its one-frame boot switch.
    ''' </summary>
    Private Const VFD_START_BOOT_E800_DAT_SA As String = "001002705F516FD2"
    Private Const VFD_START_BOOT_E800_DAT_CA As String = "00100170747C3C11"
    Private Const VFD_RD_VFD_NAME_CMD As String = "04FE"
    Private Const VFD_RD_BASIC_INFO_CMD As String = "0501"
    Private Const VFD_RD_BASIC_INFO_DAT1 As String = "00"
    Private Const VFD_RD_BASIC_INFO_DAT2 As String = "01"
    Private Const VFD_RD_BASIC_INFO_DAT3 As String = "02"
    Private Const VFD_RD_BASIC_INFO_DAT4 As String = "03"
    Private Const VFD_RD_DRIVE_STATUS_CMD As String = "0511"
    Private Const VFD_RD_SERIAL_CMD As String = "0F50"
    Private Const VFD_RD_ETHER_STATUS_CMD As String = "0F52"
    Private Const VFD_CLEAR_PR_ALL_CMD As String = "84F1"
    Private Const VFD_CLEAR_PR_ALL_DAT As String = "99AA"
    Private Const VFD_CLEAR_PR_ALL_NET_CMD As String = "84F9"
    Private Const VFD_CLEAR_PR_ALL_NET_DAT As String = "AA99"
    Private Const ERR_CLEAR_ERR_HISTORY_CMD As String = "8628"
    ''' <summary>
    ''' An empty data string becomes a zero-length array, so the frame carries the command and its
    ''' '0' byte followed directly by the checksum.
    ''' </summary>
    Private Const ERR_CLEAR_ERR_HISTORY_DAT As String = ""
    Private Const VFD_MODE_PU_CMD As String = "8511"
    Private Const VFD_MODE_NET_CMD As String = "8514"
    Private Const VFD_MODE_DAT As String = ""
    Private Const VFD_EROM_WRITE As String = "8F04"

    '--- Receive Option ---
    Private Const RCV_DISABLE As UInt16 = 0
    Private Const RCV_ENABLE As UInt16 = 1

    ''' --------------------------------------------------------------------
    ''' Enumeration Field
    ''' --------------------------------------------------------------------
    '--- ND StationNumber ---
    Public Enum AppType_e As Integer
        ''' <summary>
        ''' Written to byte 0 of each frame. CreateSendData builds ASCII frames for APP_TYPE_VFD and
        ''' binary boot frames for APP_TYPE_UPDATE, and builds nothing for APP_TYPE_USB.
        ''' </summary>
        APP_TYPE_VFD = &H0
        APP_TYPE_USB = &H1
        APP_TYPE_UPDATE = &H10
    End Enum


    '--- ASCII ---
    Public Enum ControlCode_e As Integer
        ''' <summary>
        ''' ENQ opens every ASCII request. STX at reply byte ND_HEADER_SIZE marks a data reply in
        ''' the station scan, the name read and the parameter read, and StartBootProgram resends its
        ''' first step on NAK.
        ''' </summary>
        STX = &H2
        ETX = &H3
        ENQ = &H5
        ACK = &H6
        LF = &HA
        CR = &HD
        NAK = &H15
    End Enum

    '--- ND Protocol Header Data ---
    Public Enum UpdateControlCode_e As Integer
        ''' <summary>
        ''' Boot-loader replies carry one of these at byte ND_HEADER_SIZE. On NAK, SendReceiveUpdate
        ''' turns the 16-bit word at bytes 10-11 into the returned error.
        ''' </summary>
        ACK = &H1                 'ND Protocol ACK code
        NAK = &H81               'ND Protocol NAK code
    End Enum

    '--- VfdMode ---
    Public Enum VfdMode_e As Integer
        ''' <summary>
        ''' Set by CheckVfdMode: MODE_BOOT when the boot-loader model query succeeds, MODE_VFD
        ''' otherwise. MODE_NOT_CONNECTED is the constructor default.
        ''' </summary>
        MODE_NOT_CONNECTED = &H0
        MODE_VFD = &H10
        MODE_BOOT = &H20
    End Enum

    '--- CommunicationType ---
    Public Enum VfdCommType_e As Integer
        COMM_TYPE_USB = &H0
        COMM_TYPE_ETHER = &H1
        ''' <summary>
        ''' With COMM_TYPE_NONE neither transport is called, so every command ends in the
        ''' receive-size checks without any I/O.
        ''' </summary>
        COMM_TYPE_NONE = &HFF
    End Enum

    ''' <summary>
    ''' Values 1-4 match GetDriveStatus, which maps the two low bits of a reply field onto 1-4.
    ''' BootReadBasicInfo casts a raw reply byte straight to this type, so any other byte value is
    ''' stored unchanged.
    ''' </summary>
    Public Enum VfdPower_e As Integer
        POWER_RST = 1                   'Power ON by RST
        POWER_24VDC = 2                 'Power ON by 24V Supply
        POWER_PUBB = 3                  'Power ON by PU remove
        POWER_R1S1 = 4                  'Power ON by R1S1
    End Enum

    '--- Version---
    Public Enum SwVersion_e As Integer
        VERSION1 = 0           'Inverter Version1
        VERSION2 = 1           'Inverter Version2
        VERSION3 = 2           'Inverter Version3
        VERSION4 = 3           'Inverter Version4
    End Enum

    '--- Machine Code---
    Public Enum VfdMachineCode As Integer
        ''' <summary>
        ''' Sixteen-bit codes that BootReadModelInfo reads big-endian from the boot reply and that
        ''' the boot write commands send back big-endian in data bytes 4-5; e.g. ID_E800
        ''' (&amp;H10E8) goes out as &amp;H10, &amp;HE8. GetVfdInfo maps model codes onto all of
        ''' them except ID_B2B.
        ''' </summary>
        ID_A800 = &H10A8
        ID_B2B = &H10D4
        ID_F800 = &H10F8
        ID_E800 = &H10E8
        ID_D800 = &H10D8
    End Enum

    '--- Index of SerialNo ---
    Public Enum CommandIndex_e As Byte
        ''' <summary>
        ''' Indexes the two _sSerialNo slots; these are the only values SerialNo and GetSerialNumber
        ''' accept.
        ''' </summary>
        MODEL_COMM_NO_DIFFERENT = 0     'Expected serial (GetSerialNumber(0))
        MODEL_COMM_SERIAL = 1           'Present serial (GetSerialNumber(1), BootReadSerialInfo)
    End Enum


    ''' --------------------------------------------------------------------
    ''' Enumeration Field
    ''' --------------------------------------------------------------------
    Public Enum ErrorCode_e As Integer
        ''' <summary>
        ''' Hex literals from &amp;H80000000 upward are negative Integer values here. Several
        ''' members share a value: WD_USBD_STATUS_SUCCESS, WD_STATUS_SUCCESS and VFD_STATUS_SUCCESS
        ''' are all 0. ToString or a Select Case on a status may therefore name any of the equal
        ''' members, and methods compare against 0 and WD_USBD_STATUS_SUCCESS interchangeably.
        ''' </summary>
        WD_USBD_STATUS_ERROR = &H80000000
        WD_USBD_STATUS_NO_MEMORY = &H80000100
        WD_USBD_STATUS_INVALID_URB_FUNCTION = &H80000200
        WD_USBD_STATUS_INVALID_PARAMETER = &H80000300
        WD_USBD_STATUS_ERROR_BUSY = &H80000400
        WD_USBD_STATUS_REQUEST_FAILED = &H80000500
        WD_USBD_STATUS_INVALID_PIPE_HANDLE = &H80000600
        WD_USBD_STATUS_NO_BANDWIDTH = &H80000700
        WD_USBD_STATUS_INTERNAL_HC_ERROR = &H80000800
        WD_USBD_STATUS_ERROR_SHORT_TRANSFER = &H80000900
        '
        ' usbd status codes for individual endpoints
        '
        WD_USBD_STATUS_HALTED = &HC0000000
        WD_USBD_STATUS_CRC = &HC0000001
        WD_USBD_STATUS_BTSTUFF = &HC0000002
        WD_USBD_STATUS_DATA_TOGGLE_MISMATCH = &HC0000003
        WD_USBD_STATUS_STALL_PID = &HC0000004
        WD_USBD_STATUS_DEV_NOT_RESPONDING = &HC0000005
        WD_USBD_STATUS_PID_CHECK_FAILURE = &HC0000006
        WD_USBD_STATUS_UNEXPECTED_PID = &HC0000007
        WD_USBD_STATUS_DATA_OVERRUN = &HC0000008
        WD_USBD_STATUS_DATA_UNDERRUN = &HC0000009
        WD_USBD_STATUS_RESERVED1 = &HC000000A
        WD_USBD_STATUS_RESERVED2 = &HC000000B
        WD_USBD_STATUS_BUFFER_OVERRUN = &HC000000C
        WD_USBD_STATUS_BUFFER_UNDERRUN = &HC000000D
        WD_USBD_STATUS_NOT_ACCESSED = &HC000000F
        WD_USBD_STATUS_FIFO = &HC0000010
        WD_USBD_STATUS_XACT_ERROR = &HC0000011
        WD_USBD_STATUS_BABBLE_DETECTED = &HC0000012
        WD_USBD_STATUS_DATA_BUFFER_ERROR = &HC0000013
        WD_USBD_STATUS_ENDPOINT_HALTED = &HC0000030
        '
        ' isochronous error code
        '
        WD_USBD_STATUS_BAD_START_FRAME = &HC0000A00
        WD_USBD_STATUS_ISOCH_REQUEST_FAILED = &HC0000B00
        WD_USBD_STATUS_FRAME_CONTROL_OWNED = &HC0000C00
        WD_USBD_STATUS_FRAME_CONTROL_NOT_OWNED = &HC0000D00
        '
        ' Layered Driver Support
        '
        WD_USBD_STATUS_NOT_SUPPORTED = &HC0000E00
        WD_USBD_STATUS_INAVLID_CONFIGURATION_DESCRIPTOR = &HC0000F00
        WD_USBD_STATUS_INSUFFICIENT_RESOURCES = &HC0001000
        WD_USBD_STATUS_SET_CONFIG_FAILED = &HC0002000
        WD_USBD_STATUS_BUFFER_TOO_SMALL = &HC0003000
        WD_USBD_STATUS_INTERFACE_NOT_FOUND = &HC0004000
        WD_USBD_STATUS_INAVLID_PIPE_FLAGS = &HC0005000
        WD_USBD_STATUS_TIMEOUT = &HC0006000
        WD_USBD_STATUS_DEVICE_GONE = &HC0007000
        WD_USBD_STATUS_STATUS_NOT_MAPPED = &HC0008000
        '
        ' Additional Error code
        '
        WD_USBD_STATUS_CANCELED = &HC0010000
        WD_USBD_STATUS_ISO_NOT_ACCESSED_BY_HW = &HC0020000
        WD_USBD_STATUS_ISO_TD_ERROR = &HC0030000
        WD_USBD_STATUS_ISO_NA_LATE_USBPORT = &HC0040000
        WD_USBD_STATUS_ISO_NOT_ACCESSED_LATE = &HC0050000

        ''' <summary>
        ''' As an Integer literal, &amp;HFFFFFFFF is -1.
        ''' </summary>
        WD_STATUS_INVALID_WD_HANDLE = &HFFFFFFFF
        WD_USBD_STATUS_SUCCESS = &H0

        '--- Return Code common with Windriver ---
        WD_STATUS_SUCCESS = &H0

        '--- Return Code common with VFD_Driver_x86/x64 ---
        VFD_STATUS_SUCCESS = &H0
        ''' <summary>
        ''' VFD errors are VFD_BASE_ERR plus a code. SendReceiveInv returns VFD_BASE_ERR itself for
        ''' an ASCII NAK, the same value as VFD_NAK_ERR. SendReceiveUpdate returns VFD_BASE_ERR plus
        ''' the boot reply's 16-bit error word, so the boot-section members line up with device
        ''' words; e.g. word &amp;H4006 gives VFD_BOOT_PROGRAM_ERR.
        ''' </summary>
        VFD_BASE_ERR = &H10000000
        VFD_NAK_ERR = VFD_BASE_ERR + &H0
        VFD_PARITY_ERR = VFD_BASE_ERR + &H1
        VFD_SUMCHECK_ERR = VFD_BASE_ERR + &H2
        VFD_PROTOCOL_ERR = VFD_BASE_ERR + &H3
        VFD_FREAMING_ERR = VFD_BASE_ERR + &H4
        VFD_OVERRUN_ERR = VFD_BASE_ERR + &H5
        VFD_CHAR_ERR = VFD_BASE_ERR + &H7
        VFD_MODE_ERR = VFD_BASE_ERR + &HA
        VFD_ORDER_ERR = VFD_BASE_ERR + &HB
        VFD_RANGE_ERR = VFD_BASE_ERR + &HC
        VFD_RANGE2_ERR = VFD_BASE_ERR + &H11
        VFD_EXT_ERR = VFD_BASE_ERR + &H12
        VFD_RUN_ERR = VFD_BASE_ERR + &H13
        VFD_WRITE_ERR = VFD_BASE_ERR + &H14
        VFD_NOPARAM_ERR = VFD_BASE_ERR + &H16
        VFD_NOOPTION_ERR = VFD_BASE_ERR + &H17
        VFD_ANALOG_ERR = VFD_BASE_ERR + &H18
        VFD_COMMAND_ERR = VFD_BASE_ERR + &H1A
        VFD_CHANGE_ERR = VFD_BASE_ERR + &H21
        VFD_STF_ERR = VFD_BASE_ERR + &H22
        VFD_STR_ERR = VFD_BASE_ERR + &H23
        VFD_CHANGE2_ERR = VFD_BASE_ERR + &H24
        VFD_RESET_ERR = VFD_BASE_ERR + &H25
        ''' <summary>
        ''' SendReceiveInv returns VFD_DATA_NONE for an empty reply and VFD_COMMUNICATION_ERR for a
        ''' reply no longer than the header or shorter than the caller's expected size.
        ''' </summary>
        VFD_DATA_NONE = VFD_BASE_ERR + &H100
        VFD_TIMEOUT_ERR = VFD_BASE_ERR + &H101
        VFD_COMMUNICATION_ERR = VFD_BASE_ERR + &H102
        VFD_PROTOCOL_NG_ERR = VFD_BASE_ERR + &H200

        '--- Boot Section ---
        VFD_NOT_BOOT_STARTED = VFD_BASE_ERR + &H1000
        VFD_NOT_RECONNECT = VFD_BASE_ERR + &H2000
        VFD_BOOT_READ_STATUS_ERR = VFD_BASE_ERR + &H4001
        VFD_BOOT_CMD_SET_ERR = VFD_BASE_ERR + &H4002
        VFD_BOOT_CMD_START_ERR = VFD_BASE_ERR + &H4003
        VFD_BOOT_FLASH_CLEAR_ERR = VFD_BASE_ERR + &H4004
        VFD_BOOT_PRG_VERIFY_ERR = VFD_BASE_ERR + &H4005
        VFD_BOOT_PROGRAM_ERR = VFD_BASE_ERR + &H4006
        VFD_BOOT_VERIFY_ERR = VFD_BASE_ERR + &H4007
        VFD_BOOT_CRC_CHECK_ERR = VFD_BASE_ERR + &H4008 'ID code
        VFD_BOOT_CMD_END_ERR = VFD_BASE_ERR + &H4009
        VFD_BOOT_NOT_SUPPORT_VFD = VFD_BASE_ERR + &H400A
        VFD_BOOT_PR551_ERR = VFD_BASE_ERR + &H400B
        VFD_BOOT_PR550_ERR = VFD_BASE_ERR + &H400C

        '--- Return Code common with Windriver ---
        WD_WINDRIVER_STATUS_ERROR = &H20000000
        WD_INVALID_HANDLE = &H20000001
        WD_INVALID_PIPE_NUMBER = &H20000002
        WD_READ_WRITE_CONFLICT = &H20000003
        WD_ZERO_PACKET_SIZE = &H20000004
        WD_INSUFFICIENT_RESOURCES = &H20000005
        WD_UNKNOWN_PIPE_TYPE = &H20000006
        WD_SYSTEM_INTERNAL_ERROR = &H20000007
        WD_DATA_MISMATCH = &H20000008
        WD_NO_LICENSE = &H20000009
        WD_NOT_IMPLEMENTED = &H2000000A
        WD_KERPLUG_FAILURE = &H2000000B
        WD_FAILED_ENABLING_INTERRUPT = &H2000000C
        WD_INTERRUPT_NOT_ENABLED = &H2000000D
        WD_RESOURCE_OVERLAP = &H2000000E
        WD_DEVICE_NOT_FOUND = &H2000000F
        WD_WRONG_UNIQUE_ID = &H20000010
        WD_OPERATION_ALREADY_DONE = &H20000011
        WD_INTERFACE_DESCRIPTOR_ERROR = &H20000012
        WD_SET_CONFIGURATION_FAILED = &H20000013
        WD_CANT_OBTAIN_PDO = &H20000014
        WD_TIME_OUT_EXPIRED = &H20000015
        WD_IRP_CANCELED = &H20000016
        WD_FAILED_USER_MAPPING = &H20000017
        WD_FAILED_KERNEL_MAPPING = &H20000018
        WD_NO_RESOURCES_ON_DEVICE = &H20000019
        WD_NO_EVENTS = &H2000001A
        WD_INVALID_PARAMETER = &H2000001B
        WD_INCORRECT_VERSION = &H2000001C
        WD_TRY_AGAIN = &H2000001D
        WD_WINDRIVER_NOT_FOUND = &H2000001E
        WD_INVALID_IOCTL = &H2000001F
        WD_OPERATION_FAILED = &H20000020
        WD_INVALID_32BIT_APP = &H20000021
        WD_TOO_MANY_HANDLES = &H20000022
        WD_NO_DEVICE_OBJECT = &H20000023
        WD_USBD_STATUS_PENDING = &H40000000
    End Enum

    ''' --------------------------------------------------------------------
    ''' Structure Field
    ''' --------------------------------------------------------------------
    Public Structure CmdStatus_t
        ''' <summary>
        ''' Filled by BootCommandStatus from five big-endian words at reply bytes 10-19, in field
        ''' order.
        ''' </summary>
        Dim CmdResult As UInt16
        Dim CmdType As UInt16
        Dim TargetArea As UInt16
        Dim Command As UInt16
        Dim RunState As UInt16
    End Structure

    ''' <summary>
    ''' Filled either by GetVfdInfo from ASCII reply fields or by BootReadBasicInfo from binary
    ''' reply bytes. BootSetBasicInfo is a fallback that sets only ulVfdCode and sModelName.
    ''' ModelCode1-3 and the model-name builders read it.
    ''' </summary>
    Public Structure VfdBasicInfo_t
        Dim ulVfdCode As UInt32
        Dim usVfdCodeExt As UInt16
        Dim ucVfdCodeSub As Byte
        Dim usVfdClass As UInt16
        Dim ucVfdVoltage As Byte
        Dim ucVfdAddCode1 As Byte
        Dim ucVfdAddCode2 As Byte
        Dim sModelName As String
    End Structure

    ''' <summary>
    ''' One entry of the caller-supplied lookup list. GetVfdModelName2 matches ulCode and ulCode2
    ''' against codes it derives from the basic info, then searches astCurrentList for an sKey equal
    ''' to the capacity text.
    ''' </summary>
    <Serializable()> Public Structure VfdModelNameData_t
        Dim sName As String
        Dim ulCode As UInt32
        Dim ulCode2 As UInt32
        Dim astCurrentList() As Class_VfdInfo.IniData_t
    End Structure

    ''' --------------------------------------------------------------------
    ''' Property Field(Public)
    ''' --------------------------------------------------------------------
    '--- Boot Mode and Comminucations ---
    Private _eCommType As VfdCommType_e                                     'Communication type
    ''' <summary>
    ''' Sent by the boot write commands as four ASCII decimal digits via ToString("D4"); e.g. 42
    ''' goes out as "0042", bytes &amp;H30 &amp;H30 &amp;H34 &amp;H32. Only the first four
    ''' characters are used, so a value above 9999 loses its last digit.
    ''' </summary>
    Private _usInstallID As UInt16                                          'Installation ID
    ''' <summary>
    ''' Set by GetVfdInfo or BootReadModelInfo. GetSwVersion, GetSerialNumber, GetEthernetStatus and
    ''' the boot methods read it to decide which commands to send, and it stays 0 until one of the
    ''' two setters assigns it.
    ''' </summary>
    Private _eMachineCode As VfdMachineCode                                'Machine code
    ''' <summary>
    ''' Shared by the basic-info readers, the fallback and the ModelCode properties; the model name
    ''' lives in it as well.
    ''' </summary>
    Private _VfdBasicInfo As VfdBasicInfo_t
    ''' <summary>
    ''' Two slots, 0 and 1; an index outside that range throws IndexOutOfRangeException in SerialNo
    ''' and GetSerialNumber.
    ''' </summary>
    Private _sSerialNo(1) As String
    ''' <summary>
    ''' Station number written into every request. CreateSendData adds 100 to it before writing it
    ''' as two hex characters, except for &amp;HFF.
    ''' </summary>
    Private _ucStationNo As Byte                                            'VFD station No.
    Private _eVfdMode As VfdMode_e                                          'Vfd mode(VFDmode,Bootmode...)
    Private _eVfdPower As VfdPower_e                                        'Power ON way
    ''' <summary>
    ''' Filled by BootReadModelInfo from binary words or by GetSwVersion from decimal text.
    ''' BootReadBasicInfo, BootSetBasicInfo and BootReadSerialInfo compare it with per-model
    ''' thresholds.
    ''' </summary>
    Private _BootVersion(BOOT_VERSION_3) As UInt16                          'Boot version1-3

    '--- Firmware Version ---
    Private _VfdVersion(SwVersion_e.VERSION4) As Class_VfdInfo.SwVersion_t  'VFD version  
    ''' <summary>
    ''' Only initialised here and exposed through VfdVersionOld; no method in this class writes it.
    ''' </summary>
    Private _VfdVersionOld(SwVersion_e.VERSION4) As Class_VfdInfo.SwVersion_t  'VFD version  
    '--- Vfd Model Name and Version List ---
    Private _pVfdUSB As Class_Usb
    Private _pVfdEthernet As Class_Ethernet
    '--- Vfd Model Name Data List ---
    Private _VfdModelNameData() As VfdModelNameData_t
    ''' <summary>
    ''' Only stored and returned; nothing in this class reads it.
    ''' </summary>
    Private _ucTgtAndFileInfo As Byte
    ''' --------------------------------------------------------------------
    ''' Property Field(Private)
    ''' --------------------------------------------------------------------

    ''' --------------------------------------------------------------------
    ''' Method Field(Public)
    ''' --------------------------------------------------------------------
    '--- Boot Mode and Comminucation Setting---
    Public Property CommType() As VfdCommType_e
        Get
            Return _eCommType
        End Get
        Set(ByVal value As VfdCommType_e)
            _eCommType = value
        End Set
    End Property
    Public Property InstallID() As UInt16
        Get
            Return _usInstallID
        End Get
        Set(ByVal value As UInt16)
            _usInstallID = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside; only GetVfdInfo and BootReadModelInfo change it.
    ''' </summary>
    Public ReadOnly Property MachineCode() As VfdMachineCode
        Get
            Return _eMachineCode
        End Get
    End Property
    ''' <summary>
    ''' The raw 32-bit model code, as last read or as set by the fallback.
    ''' </summary>
    Public ReadOnly Property ModelCode1 As UInt32
        Get
            Return _VfdBasicInfo.ulVfdCode
        End Get
    End Property
    Public ReadOnly Property ModelCode2 As UInt32
        Get
            ' Packs the extension code into bits 16-31 and the two add codes into bits 8-15 and
            ' 0-7; e.g. usVfdCodeExt 3, ucVfdAddCode1 1 and ucVfdAddCode2 2 give &H00030102.
            Return CUInt(_VfdBasicInfo.usVfdCodeExt * &H10000) +
                   CUInt(_VfdBasicInfo.ucVfdAddCode1 * &H100) +
                   _VfdBasicInfo.ucVfdAddCode2
        End Get
    End Property
    Public ReadOnly Property ModelCode3 As UInt32
        Get
            ' Packs the sub code into bits 24-31, the voltage into bits 16-23 and the class into
            ' bits 0-15; e.g. sub 1, voltage &H12 and class 750 (&H2EE) give &H011202EE.
            Return CUInt(_VfdBasicInfo.ucVfdCodeSub * &H1000000) +
                   CUInt(_VfdBasicInfo.ucVfdVoltage * &H10000) +
                   _VfdBasicInfo.usVfdClass
        End Get
    End Property

    ''' <summary>
    ''' A value set here is overwritten by the next GetVfdInfo or BootReadBasicInfo, and by
    ''' BootSetBasicInfo while the model code is still 0.
    ''' </summary>
    Public Property ModelName As String
        Get
            Return _VfdBasicInfo.sModelName
        End Get
        Set(value As String)
            _VfdBasicInfo.sModelName = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer, so instance(1) reads slot 1; only 0 and 1 are valid.
    ''' </summary>
    Default Public ReadOnly Property SerialNo(ByVal ucIdx As Byte) As String
        Get
            Return _sSerialNo(ucIdx)
        End Get
    End Property
    ''' <summary>
    ''' CheckVfdMode resets this to 0 and, for USB, replaces it with the scanned station. Setting it
    ''' afterwards addresses another station in every later frame.
    ''' </summary>
    Public Property StationNo() As Byte
        Get
            Return _ucStationNo
        End Get
        Set(ByVal value As Byte)
            _ucStationNo = value
        End Set
    End Property
    Public Property VfdMode() As VfdMode_e
        Get
            Return _eVfdMode
        End Get
        Set(ByVal value As VfdMode_e)
            _eVfdMode = value
        End Set
    End Property
    Public Property VfdPower() As VfdPower_e
        Get
            Return _eVfdPower
        End Get
        Set(ByVal value As VfdPower_e)
            _eVfdPower = value
        End Set
    End Property
    ''' <summary>
    ''' An index of 3 or more returns 0 instead of throwing, the same value a version that was never
    ''' read holds.
    ''' </summary>
    Public ReadOnly Property BootVersion(ByVal ucNo As Byte) As UInt16
        Get
            'safety check
            If ucNo < _BootVersion.Length Then
                Return _BootVersion(ucNo)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get returns the stored array itself, so a caller that edits its elements changes this
    ''' object's versions. GetSwVersion and BootReadModelInfo index up to VERSION4, so an array set
    ''' here needs at least four elements.
    ''' </summary>
    Public Property VfdVersion() As Class_VfdInfo.SwVersion_t()
        Get
            Return _VfdVersion
        End Get
        Set(ByVal value As Class_VfdInfo.SwVersion_t())
            _VfdVersion = value
        End Set
    End Property
    Public Property VfdVersionOld() As Class_VfdInfo.SwVersion_t()
        Get
            Return _VfdVersionOld
        End Get
        Set(ByVal value As Class_VfdInfo.SwVersion_t())
            _VfdVersionOld = value
        End Set
    End Property

    '--- Vfd Model Name and Version List ---
    Public Property VfdUSB() As Class_Usb
        Get
            Return _pVfdUSB
        End Get
        Set(ByVal value As Class_Usb)
            _pVfdUSB = value
        End Set
    End Property
    Public Property VfdEthernet() As Class_Ethernet
        Get
            Return _pVfdEthernet
        End Get
        Set(ByVal value As Class_Ethernet)
            _pVfdEthernet = value
        End Set
    End Property

    '--- VFD_DRIVER & APP ---
    Public Property VfdModelNameData() As VfdModelNameData_t()
        Get
            Return _VfdModelNameData
        End Get
        Set(ByVal value As VfdModelNameData_t())
            _VfdModelNameData = value
        End Set
    End Property

    Public Property TgtAndFileInfo As Byte
        Get
            Return _ucTgtAndFileInfo
        End Get
        Set(value As Byte)
            _ucTgtAndFileInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Starts disconnected: COMM_TYPE_NONE, station 0, the standard install ID, machine code 0, and
    ''' empty strings for every name, serial and version. Reading any property before a command
    ''' therefore returns these defaults.
    ''' </summary>
    Public Sub New()
        '--- Boot Mode and Comminucations ---
        _eCommType = VfdCommType_e.COMM_TYPE_NONE
        _usInstallID = INSTALL_ID_STD
        _eMachineCode = CType(0, VfdMachineCode)
        With _VfdBasicInfo
            .ulVfdCode = 0
            .usVfdCodeExt = 0
            .ucVfdCodeSub = 0
            .usVfdClass = 0
            .ucVfdVoltage = 0
            .ucVfdAddCode1 = 0
            .ucVfdAddCode2 = 0
            .sModelName = ""
        End With
        For ucIdx As Byte = 0 To 1
            _sSerialNo(ucIdx) = ""
        Next
        _ucStationNo = 0
        _eVfdMode = VfdMode_e.MODE_NOT_CONNECTED
        ' POWER_RST holds until GetDriveStatus or BootReadBasicInfo reads the real source.
        _eVfdPower = VfdPower_e.POWER_RST
        For ucIdx As Byte = BOOT_VERSION_1 To BOOT_VERSION_3
            _BootVersion(ucIdx) = 0
        Next

        '--- Firmware Version ---
        For ucIdx As Byte = SwVersion_e.VERSION1 To SwVersion_e.VERSION4
            _VfdVersion(ucIdx).sRomNo = ""
            _VfdVersion(ucIdx).sRomNoSub = ""
            _VfdVersion(ucIdx).sLocalVersion = ""
            _VfdVersionOld(ucIdx).sRomNo = ""
            _VfdVersionOld(ucIdx).sRomNoSub = ""
            _VfdVersionOld(ucIdx).sLocalVersion = ""
        Next

        '--- Vfd Model Name and Version List ---
        _pVfdUSB = Nothing
        _pVfdEthernet = Nothing

    End Sub

    ''' <summary>
    ''' Only drops the two transport references. Nothing is called on them, so closing the USB or
    ''' Ethernet connection is left to whoever created those objects.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _pVfdUSB Is Nothing Then
            _pVfdUSB = Nothing
        End If
        If Not _pVfdEthernet Is Nothing Then
            _pVfdEthernet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Decides the mode by probing the boot loader first. BootReadModelInfo goes to station 0 with
    ''' a 100 ms timeout, and any success means the boot loader answered. Otherwise the application
    ''' is assumed: for USB the station is then found by scanning, and for Ethernet it stays 0. The
    ''' scan's status is discarded, so a failed scan simply leaves station 0.
    ''' </summary>
    Public Sub CheckVfdMode(ByVal eCommType As VfdCommType_e)
        _eCommType = eCommType
        _ucStationNo = 0

        'Boot Mode
        If (BootReadModelInfo() = ErrorCode_e.WD_USBD_STATUS_SUCCESS) Then
            ' A successful probe has already filled the machine code, boot versions and firmware
            ' versions, so the boot-mode device is known without further reads.
            _eVfdMode = VfdMode_e.MODE_BOOT
            Return
        End If

        'VFD Mode
        _eVfdMode = VfdMode_e.MODE_VFD

        'For USB Reconnect does not know station No so Get StationNo use only too communication.
        If (_eCommType = VfdCommType_e.COMM_TYPE_USB) Then
            GetUsbStationNo(_ucStationNo)
        End If
    End Sub

    ''' <summary>
    ''' Scans stations 0-31 with command 0500 and no data, 100 ms each, stopping at the first
    ''' station that answers with STX at reply byte 4. E.g. a drive at station 5 is found on the
    ''' sixth frame, whose station field is "69" (5 + 100 = &amp;H69). If none answers, the station
    ''' is reported as 0 and the status of the last frame sent is returned.
    ''' </summary>
    Public Function GetUsbStationNo(ByRef ucStationNo As Byte) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes("0500")
        Dim eStatus As ErrorCode_e
        Dim ucRetry As Byte

        For ucRetry = 0 To MAX_STATION_NUMBER - 1
            Call CreateSendData(AppType_e.APP_TYPE_VFD, ucRetry, aucCmd, Nothing, aucSndData, ulSndDataSize)
            ulRcvDataSize = 1
            eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 18, TIME_OUT_100ms)
            SleepDoEvents(10)
            If eStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                ' SendReceiveInv returns success only for a reply longer than the header, so byte
                ' 4 exists here. A success without STX does not count, and the scan moves on to
                ' the next station.
                If aucRcvData(ND_HEADER_SIZE) = ControlCode_e.STX Then
                    Exit For
                End If
            End If
        Next

        ' After a full loop ucRetry is 32, which separates a failed scan from a hit on station 31.
        If MAX_STATION_NUMBER <= ucRetry Then
            ucStationNo = 0
        Else
            ucStationNo = ucRetry
        End If

        Return eStatus
    End Function

    ''' <summary>
    ''' Sends the level-2 release and then the level-3 release to the current station, 2000 ms each.
    ''' A failed first step returns its status without trying the second; otherwise the second
    ''' step's status is returned. GetSwVersion calls this before its fallback version query and
    ''' ignores the result.
    ''' </summary>
    Public Function ReleaseLevel3() As ErrorCode_e
        'DriverLevel2
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_RELEASE_LVL2_CMD)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(VFD_RELEASE_LVL2_DAT)
        Dim eStatus As ErrorCode_e

        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            ReleaseLevel3 = eStatus
            Return ReleaseLevel3
        End If

        'DriberLevel3
        aucCmd = Encoding.UTF8.GetBytes(VFD_RELEASE_LVL3_CMD)
        aucDat = Encoding.UTF8.GetBytes(VFD_RELEASE_LVL3_DAT)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        ReleaseLevel3 = eStatus

    End Function

    ''' <summary>
    ''' Reads basic info with command 0501 and data "00", filling _VfdBasicInfo from fixed character
    ''' fields counted from reply index 7: code 7-14, extension 15-18, sub 19-20, class 21-24,
    ''' voltage 25-26, add codes 27-28 and 29-30. It also sets the machine code and model name, so
    ''' it must precede GetSwVersion, GetSerialNumber and GetEthernetStatus. A non-zero lStatus is
    ''' returned untouched without I/O, which lets reads be chained on one status variable.
    ''' </summary>
    Public Function GetVfdInfo(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd(1) As Byte
        Dim aucDat(1) As Byte

        ''---Check Status and Argument---
        If lStatus <> 0 Then
            GetVfdInfo = lStatus
            Exit Function
        End If

        aucCmd = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_CMD)
        aucDat = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_DAT1)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 34, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            GetVfdInfo = lStatus
            Exit Function
        End If

        With _VfdBasicInfo
            .ulVfdCode = GetUintData(aucRcvData, 7, 8)
            .usVfdCodeExt = GetUintData(aucRcvData, 15, 4)
            .ucVfdCodeSub = GetUintData(aucRcvData, 19, 2)
            .usVfdClass = GetUintData(aucRcvData, 21, 4)
            .ucVfdVoltage = GetUintData(aucRcvData, 25, 2)
            .ucVfdAddCode1 = GetUintData(aucRcvData, 27, 2)
            .ucVfdAddCode2 = GetUintData(aucRcvData, 29, 2)
            ' A masked code matching none of the four models leaves _eMachineCode as it was, 0
            ' after construction, which in turn skips the machine-code-specific reads in the other
            ' Get methods.
            Select Case (_VfdBasicInfo.ulVfdCode And Class_VfdInfo.MODEL_MASK)
                Case Class_VfdInfo.MODEL_A800
                    _eMachineCode = VfdMachineCode.ID_A800
                Case Class_VfdInfo.MODEL_F800
                    _eMachineCode = VfdMachineCode.ID_F800
                Case Class_VfdInfo.MODEL_E800
                    _eMachineCode = VfdMachineCode.ID_E800
                Case Class_VfdInfo.MODEL_D800
                    _eMachineCode = VfdMachineCode.ID_D800
            End Select
            ' With no lookup list the name comes from fixed decoding. With a list,
            ' GetVfdModelName2 tries it first and falls back to the same decoding when nothing
            ' matches.
            If (_VfdModelNameData Is Nothing) Then
                .sModelName = GetVfdModelName1(_VfdBasicInfo)
            Else
                .sModelName = GetVfdModelName2(_VfdModelNameData, _VfdBasicInfo)
            End If
        End With

        GetVfdInfo = lStatus
    End Function

    ''' <summary>
    ''' Clears all four version slots, then reads the base versions (0501 / "01") into VERSION1 and
    ''' VERSION2. Each version is a ROM number, a minor number turned into a letter, and a local
    ''' version printed as value / 100 with two decimals; e.g. minor 3 gives "C" (&amp;H41 + 3 - 1),
    ''' minor 0 gives "*", and 123 gives 1.23 in the current culture's format. ID_E800 adds a read
    ''' with data "02" for VERSION3 and VERSION4. ID_E800 and ID_D800 add a read with data "03" for
    ''' the boot versions. GetVfdInfo must therefore run first.
    ''' </summary>
    Public Function GetSwVersion(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd(1) As Byte
        Dim aucDat(1) As Byte
        Dim usMinorNo As UInt16
        Dim eStatus As ErrorCode_e

        ''---Check Status and Argument---
        If lStatus <> 0 Then
            GetSwVersion = lStatus
            Exit Function
        End If

        '--- Initialize Drvier & User version val ---
        For ucIdx As Byte = SwVersion_e.VERSION1 To SwVersion_e.VERSION4
            With _VfdVersion(ucIdx)
                .sRomNo = ""
                .sRomNoSub = ""
                .sLocalVersion = ""
            End With
        Next

        '--- Send Read BaseSoftwareVersion Command ---
        aucCmd = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_CMD)
        aucDat = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_DAT2)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 34, TIME_OUT_2000ms)
        SleepDoEvents(10)

        '--- Set BaseSoftwareVersion ---
        If lStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            With _VfdVersion(SwVersion_e.VERSION1)
                .sRomNo = GetUintData(aucRcvData, 7, 4).ToString '4bytes
                usMinorNo = GetUintData(aucRcvData, 11, 2)      '2bytes
                If usMinorNo = 0 Then
                    .sRomNoSub = "*"
                Else
                    .sRomNoSub = Chr(&H41 + usMinorNo - 1)
                End If
                .sLocalVersion = (GetUintData(aucRcvData, 19, 4) / 100).ToString("F2")     '4bytes / 100
            End With

            With _VfdVersion(SwVersion_e.VERSION2)
                .sRomNo = GetUintData(aucRcvData, 13, 4).ToString '4bytes
                usMinorNo = GetUintData(aucRcvData, 17, 2)      '2bytes
                If usMinorNo = 0 Then
                    .sRomNoSub = "*"
                Else
                    .sRomNoSub = Chr(&H41 + usMinorNo - 1)
                End If
                .sLocalVersion = (GetUintData(aucRcvData, 27, 4) / 100).ToString("F2")     '4bytes / 100

                '--- wrong value return call SW Version 0.00 change to no ver ---
                '--- If SW Version 9999 * pass falsh area check no init flash data stone ----
                If ((.sRomNo = "0") And (.sRomNoSub = "*") And (.sLocalVersion = "0.00")) Or
                   ((.sRomNo = "9999") And (.sRomNoSub = "*")) Then
                    '--- Wrong Version ---
                    Call ReleaseLevel3()

                    '--- send temporary command version kasityougenn ---
                    aucCmd = Encoding.UTF8.GetBytes("0FD0")
                    ' Reached when VERSION2 came back as ROM 0 with no minor and 0.00, or as ROM
                    ' 9999 with no minor. The fallback query 0FD0 is sent with no data and expects
                    ' 18 bytes. If it fails, the method returns at once: VERSION3 and VERSION4
                    ' stay empty and the boot versions keep their earlier values.
                    Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, Nothing, aucSndData, ulSndDataSize)
                    ulRcvDataSize = 1
                    lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 18, TIME_OUT_2000ms)
                    SleepDoEvents(10)
                    If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                        GetSwVersion = lStatus
                        Return GetSwVersion
                    End If

                    ' In this reply the ROM number is the four characters at 11-14 and the minor
                    ' is one character at 7. "0000" means no version and empties VERSION2, and a
                    ' minor of "0" becomes "*" as on the numeric path. No local version is taken
                    ' from this reply, so it is fixed at 0.00.
                    If (GetStringData(aucRcvData, 11, 4) <> "0000") Then
                        .sRomNo = GetStringData(aucRcvData, &HB, &H4)
                        .sRomNoSub = GetStringData(aucRcvData, 7, 1)
                        If (.sRomNoSub = "0") Then
                            .sRomNoSub = "*"
                        End If
                        .sLocalVersion = "0.00"

                    Else
                        .sRomNo = ""
                        .sRomNoSub = ""
                        .sLocalVersion = ""
                    End If
                Else
                    '--- wrong value return call SW Version 0.00 change to real  version.
                    If (.sLocalVersion = "0.00") Then
                        ' This runs only when the ROM number passed the placeholder test; VERSION1
                        ' was filled from the same reply just above.
                        .sLocalVersion = _VfdVersion(SwVersion_e.VERSION1).sLocalVersion
                    End If
                End If
            End With
        End If

        ' Only ID_E800 gets this block. VERSION3 uses the same reply offsets as VERSION1 and
        ' VERSION4 the same as VERSION2, and an all-zero version (0, *, 0.00) is blanked rather
        ' than shown.
        If (_eMachineCode = VfdMachineCode.ID_E800) Then
            'Send Read UserSoftwareVersion Command
            aucCmd = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_DAT3)
            Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
            ulRcvDataSize = 1
            ' This read overwrites lStatus, so for ID_E800 the method returns this read's status,
            ' not the first read's.
            lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 34, TIME_OUT_2000ms)
            SleepDoEvents(10)

            'Set UserSoftwareVersion
            If lStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                With _VfdVersion(SwVersion_e.VERSION3)
                    .sRomNo = GetUintData(aucRcvData, 7, 4).ToString '4bytes
                    usMinorNo = GetUintData(aucRcvData, 11, 2)      '2bytes
                    If usMinorNo = 0 Then
                        .sRomNoSub = "*"
                    Else
                        .sRomNoSub = Chr(&H41 + usMinorNo - 1)
                    End If
                    .sLocalVersion = (GetUintData(aucRcvData, &H13, 4) / 100).ToString("F2")     '4bytes / 100
                    If ((.sRomNo = "0") And (.sRomNoSub = "*") And (.sLocalVersion = "0.00")) Then
                        .sRomNo = ""
                        .sRomNoSub = ""
                        .sLocalVersion = ""
                    End If
                End With

                'Send Read AirConditionSoftwareVersion
                With _VfdVersion(SwVersion_e.VERSION4)
                    .sRomNo = GetUintData(aucRcvData, 13, 4).ToString '4bytes
                    usMinorNo = GetUintData(aucRcvData, 17, 2)      '2bytes
                    If usMinorNo = 0 Then
                        .sRomNoSub = "*"
                    Else
                        .sRomNoSub = Chr(&H41 + usMinorNo - 1)
                    End If
                    .sLocalVersion = (GetUintData(aucRcvData, 27, 4) / 100).ToString("F2")     '4bytes / 100
                    If ((.sRomNo = "0") And (.sRomNoSub = "*") And (.sLocalVersion = "0.00")) Then
                        .sRomNo = ""
                        .sRomNoSub = ""
                        .sLocalVersion = ""
                    End If

                End With

            End If
        End If


        '--- FR-A800/F800/E800/D800 Sereis Check --- 
        If (_eMachineCode = VfdMachineCode.ID_E800) Or (_eMachineCode = VfdMachineCode.ID_D800) Then

            '--- Check & Get Special Version ---
            aucCmd = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_DAT4)
            Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
            ulRcvDataSize = 1
            ' This read reports through eStatus, so its outcome never reaches the return value.
            ' The boot versions are zeroed first, so a failed read leaves 0. Each 3-character
            ' field at 7, 15 and 23 is stored only when IsNumeric accepts it; e.g. "105" becomes
            ' 105.
            eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, &H22, TIME_OUT_2000ms)
            SleepDoEvents(10)
            For ucIdx As Byte = BOOT_VERSION_1 To BOOT_VERSION_3
                _BootVersion(ucIdx) = 0
            Next
            If eStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                Dim sVerString As String = GetStringData(aucRcvData, 7, 3)
                If IsNumeric(sVerString) Then
                    _BootVersion(BOOT_VERSION_1) = Convert.ToUInt16(sVerString)
                End If
                sVerString = GetStringData(aucRcvData, &HF, 3)
                If IsNumeric(sVerString) Then
                    _BootVersion(BOOT_VERSION_2) = Convert.ToUInt16(sVerString)
                End If
                sVerString = GetStringData(aucRcvData, &H17, 3)
                If IsNumeric(sVerString) Then
                    _BootVersion(BOOT_VERSION_3) = Convert.ToUInt16(sVerString)
                End If
            End If
        End If

        GetSwVersion = lStatus
    End Function

    ''' <summary>
    ''' Reads drive status (0511 / "00", 26 bytes expected) but keeps only the power-on source. The
    ''' one-character field at 19 is masked to its two low bits and 1 is added, mapping 0-3 onto
    ''' VfdPower_e 1-4; e.g. a field value of 6 gives (6 And 3) + 1 = 3, POWER_PUBB.
    ''' </summary>
    Public Function GetDriveStatus(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd(1) As Byte
        Dim aucDat(1) As Byte

        ''---Check Status and Argument---
        If lStatus <> 0 Then
            GetDriveStatus = lStatus
            Exit Function
        End If

        aucCmd = Encoding.UTF8.GetBytes(VFD_RD_DRIVE_STATUS_CMD)
        aucDat = Encoding.UTF8.GetBytes(VFD_RD_BASIC_INFO_DAT1)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 26, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            GetDriveStatus = lStatus
            Exit Function
        End If

        _eVfdPower = (GetUintData(aucRcvData, &H13, 1) And &H3) + 1

        GetDriveStatus = lStatus
    End Function

    ''' <summary>
    ''' Reads serial slot usIdx with command 0F50, the index written as two hex characters ("00" or
    ''' "01"). For ID_E800 and ID_D800, slot 0 is skipped: success is returned and the slot is left
    ''' unchanged. On a reply, &amp;HFF at index 7 stores an empty string; otherwise 16 characters
    ''' from index 7 are stored. usIdx must be 0 or 1.
    ''' </summary>
    Public Function GetSerialNumber(ByVal usIdx As UInt16, Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        ''---Check Status and Argument---
        If lStatus <> 0 Then
            GetSerialNumber = lStatus
            Exit Function
        End If
        If usIdx = 0 AndAlso ((_eMachineCode = VfdMachineCode.ID_E800) Or (_eMachineCode = VfdMachineCode.ID_D800)) Then
            GetSerialNumber = ErrorCode_e.WD_USBD_STATUS_SUCCESS
            Exit Function
        End If

        '--- Set Command ---
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_RD_SERIAL_CMD)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(usIdx.ToString("X2"))

        '--- Get Serial No ---

        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 26, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            GetSerialNumber = lStatus
            Exit Function
        End If

        'Return value = 0xFF#16 Serial doesn't register.
        If aucRcvData(7) = &HFF Then
            _sSerialNo(usIdx) = ""
        Else
            _sSerialNo(usIdx) = GetStringData(aucRcvData, 7, 16)
        End If

        GetSerialNumber = lStatus
    End Function

    ''' <summary>
    ''' Only ID_E800 and ID_D800 are queried; other machine codes return the incoming, successful
    ''' status with no I/O. Command 0F52 takes the index as two hex characters and expects 50 bytes.
    ''' Only index 0 is stored: the network number from characters 15-16 and the station from 17-18
    ''' go into _pVfdEthernet, which must be set. Other indexes send the query and discard the
    ''' reply.
    ''' </summary>
    Public Function GetEthernetStatus(ByVal usIdx As UInt16, Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim aucCmd() As Byte
        Dim aucDat() As Byte

        ''---Check Status and Argument---
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            GetEthernetStatus = lStatus
            Exit Function
        End If
        If (_eMachineCode <> VfdMachineCode.ID_E800) And (_eMachineCode <> VfdMachineCode.ID_D800) Then
            GetEthernetStatus = lStatus
            Exit Function
        End If

        '--- Set Command ---
        aucCmd = Encoding.UTF8.GetBytes(VFD_RD_ETHER_STATUS_CMD)
        aucDat = Encoding.UTF8.GetBytes(usIdx.ToString("X2"))

        '--- Send CHeck Ethernet Status ---
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 50, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            GetEthernetStatus = lStatus
            Exit Function
        End If

        '--- Get Ethernet Status ---
        Select Case usIdx
            Case 0
                _pVfdEthernet.NetworkNo = CByte(GetUintData(aucRcvData, 15, 2))
                _pVfdEthernet.StationNo = CByte(GetUintData(aucRcvData, 17, 2))
            Case 1
            Case 2
            Case 3

            Case 4

        End Select
        GetEthernetStatus = lStatus
    End Function

    'Update Interface DLL to Boot( Send A5A5 -> AA55 -> D8ABCD)
    Public Function StartBootProgram(Optional ByVal usWaittime As UInt16 = 65535) As ErrorCode_e
        ' Switches the running application to its boot loader with three 8F0D frames whose data is
        ' A5A5, then AA55, then a final word. Replies are not checked beyond the one resend of the
        ' first step, and the method always returns success, which says only that the frames were
        ' sent. The final word is ABCD for usWaittime 0 or 65535 (the default); any other value is
        ' sent as "D0" plus its hex digits, e.g. 30 gives D01E.
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 8F0D Data A5A5
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_START_BOOT_CMD)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(VFD_START_BOOT_DAT1)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Call SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)

        '--- Bug Fix Ver08 NAK ---
        If (aucRcvData Is Nothing) OrElse (aucRcvData(ND_HEADER_SIZE) = ControlCode_e.NAK) Then   '&H15 = NAK code (7)
            '--- Retry ---
            ulRcvDataSize = 1
            ' A NAK or no answer to the first step resends the same frame once. The second step
            ' follows whatever the answer was.
            Call SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
            SleepDoEvents(10)
        End If

        'Command 8F0D Data AA55
        aucCmd = Encoding.UTF8.GetBytes(VFD_START_BOOT_CMD)
        aucDat = Encoding.UTF8.GetBytes(VFD_START_BOOT_DAT2)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Call SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)

        'Command 8F0D Data D8ABCD
        aucCmd = Encoding.UTF8.GetBytes(VFD_START_BOOT_CMD)
        If (usWaittime = &HFFFF) Or (usWaittime = 0) Then
            aucDat = Encoding.UTF8.GetBytes(VFD_START_BOOT_DAT3)
        Else
            aucDat = Encoding.UTF8.GetBytes("D0" & usWaittime.ToString("X2"))
        End If
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 0
        Call SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 4, TIME_OUT_2000ms)
        SleepDoEvents(10)

        StartBootProgram = ErrorCode_e.WD_USBD_STATUS_SUCCESS
    End Function

    ''' <summary>
    ''' A one-frame alternative to StartBootProgram: command 8F11 with the _SA data string, 28 reply
    ''' bytes expected. Unlike StartBootProgram, the status is returned.
    ''' </summary>
    Public Function StartBootProgramE800() As ErrorCode_e

        'Create command
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim eStatus As ErrorCode_e
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_START_BOOT_E800_CMD)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(VFD_START_BOOT_E800_DAT_SA)

        'CreateSendData
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)

        'Send 
        ulRcvDataSize = 1
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 28, TIME_OUT_2000ms)
        SleepDoEvents(10)

        StartBootProgramE800 = eStatus

    End Function

    ''' <summary>
    ''' Reads the drive name with 04FE and no data. When the reply starts with STX, 20 bytes from
    ''' index 7 are decoded as UTF-8 into sData without trimming, so any padding stays in the
    ''' string. sData is emptied first, so a failed or non-STX reply yields an empty string.
    ''' </summary>
    Public Function ReadInvName(ByRef sData As String) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim eStatus As ErrorCode_e
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_RD_VFD_NAME_CMD)
        Dim aucDat() As Byte = Nothing

        sData = ""     'Initial

        '04FEh serial数値が,未登録の場合は,すべて00h．
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 30, TIME_OUT_2000ms)
        SleepDoEvents(10)
        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            ReadInvName = eStatus
            Exit Function
        End If

        '04FEh serial数値が,未登録の場合は,すべて00h．
        If aucRcvData(ND_HEADER_SIZE) = ControlCode_e.STX Then
            Dim aucData(19) As Byte

            System.Array.Copy(aucRcvData, 7, aucData, 0, 20)
            sData = Encoding.UTF8.GetString(aucData)
        End If
        ReadInvName = eStatus

    End Function


    ''' <summary>
    ''' Sends 8F04 with the address and value packed as eight hex characters, the address in the
    ''' upper four; e.g. usAddr &amp;H12 and usData &amp;H34 give "00120034". Only the status is
    ''' returned.
    ''' </summary>
    Public Function EromWrite(ByVal usAddr As UInt16, ByVal usData As UInt16) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 8F04 Data nnnn nPnn
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(VFD_EROM_WRITE)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes((usAddr * &H10000 + usData).ToString("X8"))
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        EromWrite = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)

    End Function

    ''' <summary>
    ''' Sends 84E1 with an empty data string, which becomes a zero-length array and so adds no data
    ''' characters. Expects 7 reply bytes and returns the status.
    ''' </summary>
    Public Function InvResetHS() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 84E1
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes("84E1")
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes("")
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, &H7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Builds the command as a base plus the parameter number, written as four hex characters, and
    ''' sends the value shifted left 8 bits as eight hex characters. E.g. parameter 77 with value 2
    ''' gives command A04D (804D with bEepromWrite) and data 00000200.
    ''' </summary>
    Public Function PrWrite(ByVal usParameter As UInt16, ByVal usData As UInt16, Optional ByVal bEepromWrite As Boolean = False) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 80nn Data nnnn.nx Normal parameter: n=A,xx=00
        'Command 00nn Data nnnn.nx EEPROM Write:     n=0,x=0
        Dim ulCmdBaseCode As UInt32
        If (bEepromWrite) Then
            ulCmdBaseCode = &H8000        'EepromWrite
        Else
            ulCmdBaseCode = &HA000        'Normal Write
        End If

        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes((ulCmdBaseCode + usParameter).ToString("X4"))
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes((usData * &H100).ToString("X8"))
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, &H7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus

    End Function

    ''' <summary>
    ''' Sends 9800 with an 18-character data string: the parameter as 4 hex characters, the value as
    ''' 8, then 00, 00 and 3A (58). E.g. parameter 77 and value 2 give 004D0000000200003A.
    ''' </summary>
    Public Function NewPrWrite(ByVal usParameter As UInt16, ByVal usData As UInt16, Optional ByVal bEepromWrite As Boolean = False) As ErrorCode_e

        'Command F007 Data nnnn.nnnn hl nn 3A Normal:     nnnn = ParameterNo
        '                                                nnnn.nnnn = ParameterValue
        '                                                hl = 00(After will be reflected)
        '                                                nn = 00(Fixed)
        '                                                3A = Gyakuji(Fixed)
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 9800 Data nnnn.nnnn hl nn 3A
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes("9800")
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(usParameter.ToString("X4") & usData.ToString("X8") & 0.ToString("X2") & 0.ToString("X2") & 58.ToString("X2"))
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, &H7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus

    End Function

    ''' <summary>
    ''' Reads a parameter using a command built as base plus number in four hex characters, with no
    ''' data: 77 gives 204D, or 004D with bEepromWrite. On an STX reply, six characters from index
    ''' 11 are parsed as hex into ulData, e.g. "0001F4" gives 500. Any other first byte leaves
    ''' ulData unchanged while the status is still returned.
    ''' </summary>
    Public Function PrRead(ByVal usParameter As UInt16, ByRef ulData As UInt32, Optional ByVal bEepromWrite As Boolean = False) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        'Command 80nn nnnn.nn Normal parameter:        n=A,xx=00
        'Command 00nx nnnn.nn EEPROM parameter:        n=0,x=0
        Dim ulCmdBaseCode As UInt32
        If (bEepromWrite) Then
            ulCmdBaseCode = &H0       'Eeprom Read
        Else
            ulCmdBaseCode = &H2000    '通常時
        End If
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes((ulCmdBaseCode + usParameter).ToString("X4"))
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, Nothing, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, &H7, TIME_OUT_2000ms)
        SleepDoEvents(10)

        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            PrRead = eStatus
            Exit Function
        End If
        If aucRcvData(ND_HEADER_SIZE) = ControlCode_e.STX Then
            Dim aucData(5) As Byte
            System.Array.Copy(aucRcvData, &HB, aucData, 0, 6)
            ulData = System.Convert.ToUInt32(Encoding.UTF8.GetString(aucData), 16)
        End If
        PrRead = eStatus

    End Function

    ''' <summary>
    ''' Writes parameters 160, 77 and 79 in that order with values 0, 2 and 0, stopping at the first
    ''' failure. It then sends the operation-mode command matching the transport (the network
    ''' command over Ethernet, the PU command otherwise), and finally the matching all-clear
    ''' command, whose status is returned.
    ''' </summary>
    Public Function PrAllClear() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim eStatus As ErrorCode_e

        'Communication
        eStatus = PrWrite(160, 0)
        If (eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS) Then
            PrAllClear = eStatus
            Exit Function
        End If
        eStatus = PrWrite(77, 2)
        If (eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS) Then
            PrAllClear = eStatus
            Exit Function
        End If
        eStatus = PrWrite(79, 0)
        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            PrAllClear = eStatus
            Exit Function
        End If

        'CAN not use parameter clear if Ether communication mode Change Operation area PU mode.
        Dim aucCmd() As Byte
        Dim aucDat() As Byte
        If (_eCommType = VfdCommType_e.COMM_TYPE_ETHER) Then
            aucCmd = Encoding.UTF8.GetBytes(VFD_MODE_NET_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_MODE_DAT)
        Else
            aucCmd = Encoding.UTF8.GetBytes(VFD_MODE_PU_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_MODE_DAT)
        End If
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        ' This status is overwritten by the clear below, so a failed mode change shows up only if
        ' the clear also fails.
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        'Parameter All Clear
        If (_eCommType = VfdCommType_e.COMM_TYPE_ETHER) Then
            aucCmd = Encoding.UTF8.GetBytes(VFD_CLEAR_PR_ALL_NET_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_CLEAR_PR_ALL_NET_DAT)
        Else
            aucCmd = Encoding.UTF8.GetBytes(VFD_CLEAR_PR_ALL_CMD)
            aucDat = Encoding.UTF8.GetBytes(VFD_CLEAR_PR_ALL_DAT)
        End If
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        ' The all-clear gets 5000 ms, the longest timeout any command here uses.
        eStatus = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, 5000)
        SleepDoEvents(10)
        PrAllClear = eStatus
    End Function

    ''' <summary>
    ''' Sends 8628 with no data characters and returns the status.
    ''' </summary>
    Public Function ErrHisClear() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer


        'Command 8628
        Dim aucCmd() As Byte = Encoding.UTF8.GetBytes(ERR_CLEAR_ERR_HISTORY_CMD)
        Dim aucDat() As Byte = Encoding.UTF8.GetBytes(ERR_CLEAR_ERR_HISTORY_DAT)
        Call CreateSendData(AppType_e.APP_TYPE_VFD, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveInv(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 7, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Boot-loader sub-command &amp;H89 with data 96 96, sent with the 100 ms timeout. It is
    ''' skipped, returning success, for ID_A800, ID_F800 and ID_B2B. A non-zero lStatus is returned
    ''' untouched.
    ''' </summary>
    Public Function BootInitMode(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        ''---Check Argument---
        If lStatus <> 0 Then
            Return lStatus
        End If
        If (_eMachineCode = VfdMachineCode.ID_A800) Or
           (_eMachineCode = VfdMachineCode.ID_F800) Or
           (_eMachineCode = VfdMachineCode.ID_B2B) Then
            Return lStatus
        End If

        Dim aucCmd(0) As Byte
        Dim aucDat(1) As Byte

        aucCmd(0) = &H89UI    'Sub-command code
        aucDat(0) = &H96UI
        aucDat(1) = &H96UI

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_100ms)
        SleepDoEvents(10)
        Return lStatus


    End Function

    ''' <summary>
    ''' Boot-loader query (sub-command 0, data A7 A7, 528 reply bytes expected, 100 ms) that
    ''' CheckVfdMode also uses as its boot-mode probe. The reply has two layouts, told apart by the
    ''' word at bytes 14-15. &amp;HFFFF or 0 means the older layout, with the machine code at 10-11
    ''' and only boot version 1 at 12-13. Anything else is the machine code, followed by four 8-byte
    ''' records from byte 16: a word that is a boot version in the first three records, then a
    ''' target number, an ini number and a major number, all big-endian.
    ''' </summary>
    Public Function BootReadModelInfo() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim eStatus As ErrorCode_e

        Dim aucCmd(0) As Byte
        Dim aucDat(1) As Byte

        aucCmd(0) = &H0UI    'Sub-command code
        aucDat(0) = &HA7UI
        aucDat(1) = &HA7UI

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        eStatus = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 528, TIME_OUT_100ms)
        SleepDoEvents(10)
        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            BootReadModelInfo = eStatus
            Exit Function
        End If

        '--- Get Acknowlege Data for Ver.0 ---
        _eMachineCode = ((CInt(aucRcvData(14)) << 8) Or aucRcvData(15))
        If (_eMachineCode = &HFFFF) Or (_eMachineCode = 0) Then
            ' The older layout leaves _VfdVersion and boot versions 2 and 3 as they were.
            _eMachineCode = ((CInt(aucRcvData(10)) << 8) Or aucRcvData(11))
            _BootVersion(BOOT_VERSION_1) = ((CInt(aucRcvData(12)) << 8) Or aucRcvData(13))

        Else
            '--- Get Acknowlege Data for Ver.1&2 ---
            'Get HexValue
            _BootVersion(BOOT_VERSION_1) = ((CInt(aucRcvData(16)) << 8) Or aucRcvData(17))
            _BootVersion(BOOT_VERSION_2) = ((CInt(aucRcvData(24)) << 8) Or aucRcvData(25))
            _BootVersion(BOOT_VERSION_3) = ((CInt(aucRcvData(32)) << 8) Or aucRcvData(33))

            Dim usTargetNum As UInt16
            Dim usIniNo As UInt16
            Dim usMajorNo As UInt16
            For ucIdx As Byte = SwVersion_e.VERSION1 To SwVersion_e.VERSION4
                With _VfdVersion(ucIdx)
                    usTargetNum = CInt(aucRcvData(18 + (8 * ucIdx))) << 8 Or aucRcvData(19 + (8 * ucIdx)) 'Target No
                    usIniNo = (CInt(aucRcvData(20 + (8 * ucIdx))) << 8) Or aucRcvData(21 + (8 * ucIdx))      'ini File No
                    usMajorNo = CInt(aucRcvData(22 + (8 * ucIdx))) << 8 Or (aucRcvData(23 + (8 * ucIdx)))  'Major No
                    ' A record counts only when its target number is 7000-8999 and its ini number
                    ' is at most 26. E.g. target 7500, ini 2 and major 105 give "7500", "B" and
                    ' 1.05; ini 0 gives "*", and a major of 0 or &HFFFF gives an empty local
                    ' version. Records failing the test are blanked.
                    If (7000 <= usTargetNum And usTargetNum < 9000 And usIniNo <= 26) Then
                        .sRomNo = usTargetNum.ToString
                        If (usIniNo = 0) Then
                            .sRomNoSub = "*"
                        Else
                            .sRomNoSub = Chr(usIniNo + &H41 - 1)
                        End If
                        If (usMajorNo = 0) Or (usMajorNo = &HFFFF) Then
                            .sLocalVersion = ""
                        Else
                            .sLocalVersion = (usMajorNo / 100.0).ToString("F2")
                        End If
                    Else
                        .sRomNo = ""
                        .sRomNoSub = ""
                        .sLocalVersion = ""
                    End If
                End With
            Next
            ' For ID_E800, a missing third version also blanks the fourth, even if the fourth
            ' record passed the test.
            If (_eMachineCode = VfdMachineCode.ID_E800 AndAlso _VfdVersion(SwVersion_e.VERSION3).sRomNo = "") Then
                _VfdVersion(SwVersion_e.VERSION4).sRomNo = ""
                _VfdVersion(SwVersion_e.VERSION4).sRomNoSub = ""
                _VfdVersion(SwVersion_e.VERSION4).sLocalVersion = ""
            End If
        End If


        BootReadModelInfo = eStatus


    End Function

    ''' <summary>
    ''' Reads binary basic info with sub-command 1 only when the boot loader is new enough: ID_A800
    ''' and ID_F800 need boot version 1 of &amp;H15 or more, ID_E800 needs &amp;H69 or more, and
    ''' every other machine code is always asked. Older loaders, and any failed read, fall back to
    ''' BootSetBasicInfo, which sets a code and name from the machine code alone. BootReadModelInfo
    ''' must therefore run first.
    ''' </summary>
    Public Function BootReadBasicInfo(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        ''---Check Argument---
        If lStatus <> 0 Then
            Return lStatus
        End If

        Select Case _eMachineCode


            Case VfdMachineCode.ID_A800
                ' GoTo JudgeSendA5 jumps to the query below. A machine code whose test fails drops
                ' out of the Select into the fallback instead.
                If _BootVersion(BOOT_VERSION_1) >= &H15 Then GoTo JudgeSendA5

            Case VfdMachineCode.ID_F800
                If _BootVersion(BOOT_VERSION_1) >= &H15 Then GoTo JudgeSendA5

            Case VfdMachineCode.ID_E800
                If (_BootVersion(BOOT_VERSION_1) >= &H69) Then GoTo JudgeSendA5

            Case Else
                GoTo JudgeSendA5
        End Select

        BootSetBasicInfo()
        Return lStatus


JudgeSendA5:
        Dim aucCmd(0) As Byte

        aucCmd(0) = &H1UI    'Sub-command code

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, Nothing, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)

        ''--- Command not supported ---
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            BootSetBasicInfo()
            Return lStatus
        End If

        With _VfdBasicInfo
            ' All fields here are big-endian binary, unlike the ASCII fields GetVfdInfo parses.
            ' Bytes 10-13 form the code (12 34 56 78 give &H12345678), 14-15 the extension and
            ' 16-17 the class, then one byte each for the sub code, voltage, both add codes and,
            ' at 22, the power-on source.
            .ulVfdCode = aucRcvData(10) * &H1000000UL + aucRcvData(11) * &H10000UL +
                         aucRcvData(12) * &H100UL + aucRcvData(13)
            .usVfdCodeExt = (CInt(aucRcvData(14)) << 8) Or aucRcvData(15)
            .usVfdClass = (CInt(aucRcvData(16)) << 8) Or aucRcvData(17)
            .ucVfdCodeSub = aucRcvData(18)
            .ucVfdVoltage = aucRcvData(19)
            .ucVfdAddCode1 = aucRcvData(20)
            .ucVfdAddCode2 = aucRcvData(21)
            _eVfdPower = CType(aucRcvData(22), VfdPower_e)

            ' An all-&HFF code means nothing was stored. The code is replaced by the model
            ' constant for the machine code, while ID_B2B and unknown codes keep &HFFFFFFFF. Sub,
            ' extension, add and voltage are zeroed but the class from the reply is kept, and the
            ' name is decoded without the lookup list.
            If (.ulVfdCode = &HFFFFFFFFUL) Then
                'case of not write in eeprom

                Select Case _eMachineCode

                    Case VfdMachineCode.ID_A800
                        .ulVfdCode = Class_VfdInfo.MODEL_A800
                    Case VfdMachineCode.ID_F800
                        .ulVfdCode = Class_VfdInfo.MODEL_F800
                    Case VfdMachineCode.ID_E800
                        .ulVfdCode = Class_VfdInfo.MODEL_E800
                    Case VfdMachineCode.ID_D800
                        .ulVfdCode = Class_VfdInfo.MODEL_D800
                End Select

                '----- ModelNoに設定する --------
                .ucVfdCodeSub = 0
                .usVfdCodeExt = 0
                .ucVfdAddCode1 = 0
                .ucVfdAddCode2 = 0
                .ucVfdVoltage = 0
                .sModelName = GetVfdModelName1(_VfdBasicInfo)
            ElseIf (_VfdModelNameData Is Nothing) Then
                .sModelName = GetVfdModelName1(_VfdBasicInfo)
            Else
                .sModelName = GetVfdModelName2(_VfdModelNameData, _VfdBasicInfo)
            End If
        End With
        Return lStatus
    End Function

    ''' <summary>
    ''' Fallback that sets only ulVfdCode and sModelName from the machine code and boot version 1,
    ''' and only while ulVfdCode is still 0, so values already read are never overwritten. The
    ''' thresholds match BootReadBasicInfo: below them a boot-only code is used, at or above them
    ''' the series code. ID_E800 gets the same name either way, and ID_B2B or an unknown machine
    ''' code leaves the code at 0.
    ''' </summary>
    Public Sub BootSetBasicInfo()
        If (_VfdBasicInfo.ulVfdCode <> 0) Then
            'Code has value 
            Return
        End If

        Select Case _eMachineCode
            Case VfdMachineCode.ID_A800
                If (_BootVersion(BOOT_VERSION_1) < &H15) Then
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_AF800_BOOT
                    _VfdBasicInfo.sModelName = "FR-A800/F800 series"
                Else
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_A800
                    _VfdBasicInfo.sModelName = "FR-A800 series"
                End If
            Case VfdMachineCode.ID_F800
                If (_BootVersion(BOOT_VERSION_1) < &H15) Then
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_AF800_BOOT
                    _VfdBasicInfo.sModelName = "FR-A800/F800 series"
                Else
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_F800
                    _VfdBasicInfo.sModelName = "FR-F800 series"
                End If
            Case VfdMachineCode.ID_E800
                If _BootVersion(BOOT_VERSION_1) < &H69 Then
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_E800_BOOT
                    _VfdBasicInfo.sModelName = "FR-E800 series"
                Else
                    _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_E800
                    _VfdBasicInfo.sModelName = "FR-E800 series"
                End If
            Case VfdMachineCode.ID_D800
                _VfdBasicInfo.ulVfdCode = Class_VfdInfo.MODEL_D800
                _VfdBasicInfo.sModelName = "FR-D800 series"
        End Select
    End Sub

    ''' <summary>
    ''' Reads the present serial into slot 1 with sub-command 2 and data 00 01, gated by the same
    ''' boot-version thresholds as BootReadBasicInfo. An older loader returns the incoming status
    ''' without sending anything and without touching the slot. &amp;HFF at byte 10 stores an empty
    ''' string; otherwise 16 characters from byte 10 are stored.
    ''' </summary>
    Public Function BootReadSerialInfo(Optional ByRef lStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        ''---Check Argument---
        If lStatus <> 0 Then
            Return lStatus
        End If

        Select Case _eMachineCode
            Case VfdMachineCode.ID_A800
                If _BootVersion(BOOT_VERSION_1) >= &H15 Then GoTo JudgeSendA5

            Case VfdMachineCode.ID_F800
                If _BootVersion(BOOT_VERSION_1) >= &H15 Then GoTo JudgeSendA5

            Case VfdMachineCode.ID_E800
                If _BootVersion(BOOT_VERSION_1) >= &H69 Then GoTo JudgeSendA5

            Case Else
                GoTo JudgeSendA5

        End Select

        Return lStatus


JudgeSendA5:
        Dim aucCmd(0) As Byte
        Dim aucDat(1) As Byte

        aucCmd(0) = &H2UI    'Sub-command code
        aucDat(0) = &H0UI
        aucDat(1) = &H1UI

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        lStatus = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 20, TIME_OUT_2000ms)
        SleepDoEvents(10)

        ''--- Command not supported ---
        If lStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            Return lStatus
        End If

        If (aucRcvData(10) = &HFFUI) Then   '0xFF
            _sSerialNo(CommandIndex_e.MODEL_COMM_SERIAL) = ""
        Else
            _sSerialNo(CommandIndex_e.MODEL_COMM_SERIAL) = GetStringData(aucRcvData, 10, 16)
        End If

        Return lStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;H80 with a 518-byte data block of which only the first six bytes are set.
    ''' The rest stay 0, so the frame's data-size field is 02 06.
    ''' </summary>
    Public Function BootJudgeModelInfo() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(517) As Byte

        aucCmd(0) = &H80UI  'Sub-command code
        ' The install ID digits and the machine code high byte then low byte form a six-byte
        ' prefix that the start, end, flash-clear, CRC, write and verify commands repeat. E.g.
        ' install ID 42 with ID_E800 gives 30 30 34 32 10 E8.
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;H82 carrying the command code and target area as two big-endian words; e.g.
    ''' usCmd &amp;H0102 and usArea 3 give data 01 02 00 03.
    ''' </summary>
    Public Function BootCommandSetting(ByVal usCmd As UInt16, ByVal usArea As UInt16) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(3) As Byte

        aucCmd(0) = &H82UI  'Sub-command code
        aucDat(0) = (usCmd And &HFF00UI) >> 8    'Command code(High side)
        aucDat(1) = usCmd And &HFFUI             'Command code(Low side)
        aucDat(2) = (usArea And &HFF00UI) >> 8   'Target Area(High side)
        aucDat(3) = usArea And &HFFUI            'Target Area(Low side)

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;H83 carrying only the six-byte prefix; expects 14 reply bytes and returns
    ''' the status.
    ''' </summary>
    Public Function BootCommandStart() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(5) As Byte

        aucCmd(0) = &H83UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;H84 carrying only the six-byte prefix; expects 14 reply bytes and returns
    ''' the status.
    ''' </summary>
    Public Function BootCommandEnd() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(5) As Byte

        aucCmd(0) = &H84UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command 3 with no data. On success, the five words at bytes 10-19 are copied big-endian
    ''' into sStatus; e.g. bytes 00 01 at 10-11 give CmdResult 1. On failure sStatus is left
    ''' unchanged.
    ''' </summary>
    Public Function BootCommandStatus(ByRef sStatus As CmdStatus_t) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        aucCmd(0) = &H3UI  'Sub-command code

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, Nothing, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 22, TIME_OUT_2000ms)
        SleepDoEvents(10)

        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            BootCommandStatus = eStatus
            Exit Function
        End If

        sStatus.CmdResult = (CInt(aucRcvData(10)) << 8) Or aucRcvData(11)
        sStatus.CmdType = (CInt(aucRcvData(12)) << 8) Or aucRcvData(13)
        sStatus.TargetArea = (CInt(aucRcvData(14)) << 8) Or aucRcvData(15)
        sStatus.Command = (CInt(aucRcvData(16)) << 8) Or aucRcvData(17)
        sStatus.RunState = (CInt(aucRcvData(18)) << 8) Or aucRcvData(19)
        BootCommandStatus = eStatus

    End Function

    ''' <summary>
    ''' Sub-command &amp;H90 carrying only the six-byte prefix; expects 14 reply bytes and returns
    ''' the status.
    ''' </summary>
    Public Function BootClearFlash() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(5) As Byte

        aucCmd(0) = &H90UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;H91. The data is the six-byte prefix, the address as four big-endian bytes,
    ''' the payload, and the payload length as a big-endian word, so the block is payload + 12
    ''' bytes. E.g. 256 bytes at &amp;H00012000 give address bytes 00 01 20 00 and length 01 00.
    ''' Only the low 16 bits of the length are sent, and unlike most commands no SleepDoEvents
    ''' follows.
    ''' </summary>
    Public Function BootWriteData(ByVal ulAddr As UInt32, ByVal aWriteData() As Byte) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(10 + aWriteData.Length - 1 + 2) As Byte

        aucCmd(0) = &H91UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位
        aucDat(6) = (ulAddr And &HFF000000UI) >> 24
        aucDat(7) = (ulAddr And &HFF0000UI) >> 16
        aucDat(8) = (ulAddr And &HFF00UI) >> 8
        aucDat(9) = ulAddr And &HFFUI

        System.Array.Copy(aWriteData, 0, aucDat, 10, aWriteData.Length)
        aucDat(aWriteData.Length + 10) = (aWriteData.Length And &HFF00) >> 8    '上位
        aucDat(aWriteData.Length + 11) = aWriteData.Length And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        BootWriteData = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
    End Function

    ''' <summary>
    ''' Same layout as BootWriteData but with sub-command &amp;H94, and also without a pause
    ''' afterwards.
    ''' </summary>
    Public Function BootVerifyData(ByVal ulAddr As UInt32, ByVal aVerifyData() As Byte) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(10 + aVerifyData.Length - 1 + 2) As Byte

        aucCmd(0) = &H94UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位
        aucDat(6) = (ulAddr And &HFF000000UI) >> 24
        aucDat(7) = (ulAddr And &HFF0000UI) >> 16
        aucDat(8) = (ulAddr And &HFF00UI) >> 8
        aucDat(9) = ulAddr And &HFFUI

        System.Array.Copy(aVerifyData, 0, aucDat, 10, aVerifyData.Length)
        aucDat(aVerifyData.Length + 10) = (aVerifyData.Length And &HFF00) >> 8    '上位
        aucDat(aVerifyData.Length + 11) = aVerifyData.Length And &HFFUI            '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        BootVerifyData = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
    End Function

    ''' <summary>
    ''' Sub-command &amp;H95, like BootWriteData plus ulIndex as four big-endian bytes at 10-13. The
    ''' payload therefore starts at 14 and the block is payload + 16 bytes.
    ''' </summary>
    Public Function BootWriteVerifyData(ByVal ulAddr As UInt32, ByVal ulIndex As UInt32, ByVal aWriteData() As Byte) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(14 + aWriteData.Length - 1 + 2) As Byte

        aucCmd(0) = &H95UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位
        aucDat(6) = (ulAddr And &HFF000000UI) >> 24
        aucDat(7) = (ulAddr And &HFF0000UI) >> 16
        aucDat(8) = (ulAddr And &HFF00UI) >> 8
        aucDat(9) = ulAddr And &HFFUI
        aucDat(10) = (ulIndex And &HFF000000UI) >> 24
        aucDat(11) = (ulIndex And &HFF0000UI) >> 16
        aucDat(12) = (ulIndex And &HFF00UI) >> 8
        aucDat(13) = ulIndex And &HFFUI

        System.Array.Copy(aWriteData, 0, aucDat, 14, aWriteData.Length)
        aucDat(aWriteData.Length + 14) = (aWriteData.Length And &HFF00) >> 8    '上位
        aucDat(aWriteData.Length + 15) = aWriteData.Length And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        BootWriteVerifyData = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
    End Function

    ''' <summary>
    ''' Sub-command &amp;H93 carrying only the six-byte prefix; expects 14 reply bytes and returns
    ''' the status.
    ''' </summary>
    Public Function BootJudgeCRC() As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(5) As Byte

        aucCmd(0) = &H93UI  'Sub-command code
        aucDat(0) = Asc(_usInstallID.ToString("D4").Substring(0, 1))
        aucDat(1) = Asc(_usInstallID.ToString("D4").Substring(1, 1))
        aucDat(2) = Asc(_usInstallID.ToString("D4").Substring(2, 1))
        aucDat(3) = Asc(_usInstallID.ToString("D4").Substring(3, 1))
        aucDat(4) = (_eMachineCode And &HFF00) >> 8    '上位
        aucDat(5) = _eMachineCode And &HFFUI           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    ''' <summary>
    ''' Sub-command &amp;HFD. A delay of 0 sends the fixed pair 99 66; any other delay sends D0
    ''' followed by the delay byte, e.g. 5 gives D0 05.
    ''' </summary>
    Public Function BootReset(Optional ByVal ucDelayTime As Byte = 0) As ErrorCode_e
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(1) As Byte

        aucCmd(0) = &HFDUI  'Sub-command code
        If (ucDelayTime = 0) Then               'For assurance Wait time = Spec + Preparing time(Calculate item ?).
            aucDat(0) = &H99UI
            aucDat(1) = &H66UI
        Else
            aucDat(0) = &HD0UI
            aucDat(1) = ucDelayTime
        End If

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        Dim eStatus As ErrorCode_e = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)
        Return eStatus
    End Function

    'Add For Flash R/W
    Public Function BootReadMemory(ByVal ulAddr As UInt32, ByRef aucReadData() As Byte,
                                   ByVal usReadSize As UInt16) As ErrorCode_e
        ' Sub-command &H7F with data 00 01, the address (4 bytes) and the size (2 bytes), all
        ' big-endian. The reply carries its byte count at 8-9 and the data from byte 10. A failed
        ' read calls BootSetBasicInfo before returning its status.
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer
        Dim eStatus As ErrorCode_e

        Dim aucCmd(0) As Byte
        Dim aucDat(7) As Byte

        aucCmd(0) = &H7FUI    'Sub-command code
        aucDat(0) = &H0UI
        aucDat(1) = &H1UI
        aucDat(2) = (ulAddr And &HFF000000UI) >> 24
        aucDat(3) = (ulAddr And &HFF0000UI) >> 16
        aucDat(4) = (ulAddr And &HFF00UI) >> 8
        aucDat(5) = ulAddr And &HFFUI
        aucDat(6) = (usReadSize And &HFF00US) >> 8    '上位
        aucDat(7) = (usReadSize And &HFFUS)           '下位

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        eStatus = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
        SleepDoEvents(10)

        If eStatus <> ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
            BootSetBasicInfo()
            BootReadMemory = eStatus
            Exit Function
        End If

        Dim usReadData As UInt16 = (CInt(aucRcvData(8)) << 8) Or aucRcvData(9)
        ' aucReadData must be an allocated array. It is reallocated, discarding its contents, only
        ' when it is shorter than the returned count; otherwise just the first count bytes are
        ' overwritten. E.g. a 64-byte buffer and a count of 16 keep bytes 16-63 as they were.
        If (aucReadData.Length < usReadData) Then
            ReDim aucReadData(usReadData - 1)
        End If
        For ulIdx As Integer = 0 To usReadData - 1
            aucReadData(ulIdx) = aucRcvData(10 + ulIdx)
        Next
        BootReadMemory = eStatus
    End Function

    'Add For Flash R/W
    Public Function BootWriteMemory(ByVal ulAddr As UInt32, ByVal aWriteData() As Byte, ByVal usWriteSize As UInt32) As ErrorCode_e
        ' Sub-command &H8F with data 00 01, the address as four big-endian bytes, then all of
        ' aWriteData with no length field after it. The status is returned without a pause.
        Dim aucSndData() As Byte = Nothing
        Dim ulSndDataSize As Integer
        Dim aucRcvData() As Byte = Nothing
        Dim ulRcvDataSize As Integer

        Dim aucCmd(0) As Byte
        Dim aucDat(6 + aWriteData.Length - 1) As Byte

        aucCmd(0) = &H8FUI    'Sub-command code

        aucDat(0) = &H0              'Parameter revision
        aucDat(1) = &H1              'Parameter revision

        aucDat(2) = (ulAddr And &HFF000000UI) >> 24
        aucDat(3) = (ulAddr And &HFF0000UI) >> 16
        aucDat(4) = (ulAddr And &HFF00UI) >> 8
        aucDat(5) = ulAddr And &HFFUI

        System.Array.Copy(aWriteData, 0, aucDat, 6, aWriteData.Length)

        Call CreateSendData(AppType_e.APP_TYPE_UPDATE, _ucStationNo, aucCmd, aucDat, aucSndData, ulSndDataSize)
        ulRcvDataSize = 1
        BootWriteMemory = SendReceiveUpdate(aucSndData, ulSndDataSize, aucRcvData, ulRcvDataSize, 14, TIME_OUT_2000ms)
    End Function

    ''' <summary>
    ''' Builds a model name from the codes alone, in order: a prefix; a series fragment from the
    ''' masked code shifted right 28 bits (1-4 known, anything else x8); a digit from the low
    ''' voltage nibble; a digit from code bits 16-23 (only 1, 8 and &amp;H10 give non-zero); an S or
    ''' W from the high voltage nibble; a dash; the capacity; and the suffixes from
    ''' GetVfdModelString.
    ''' </summary>
    Public Function GetVfdModelName1(ByVal stVfdBasicInfo As VfdBasicInfo_t) As String
        Dim sTmp As String
        Dim sModel As New StringBuilder
        Dim ucModel As Byte
        Dim ucJisoku As Byte
        Dim ucVoltage1 As Byte
        Dim ucVoltage2 As Byte

        '==========================================
        ucModel = (stVfdBasicInfo.ulVfdCode And Class_VfdInfo.MODEL_MASK) >> 28    'Machine code
        ucJisoku = (stVfdBasicInfo.ulVfdCode And &HFF0000UI) >> 16     'Additional code
        ucVoltage1 = stVfdBasicInfo.ucVfdVoltage And &HFUS             'Voltage code
        ucVoltage2 = stVfdBasicInfo.ucVfdVoltage And &HF0US            'for SC Voltage

        sModel.Append("FR-")
        Select Case ucModel
            Case 1
                sModel.Append("A8")
            Case 2
                sModel.Append("F8")
            Case 3
                sModel.Append("E8")
            Case 4
                sModel.Append("D8")
            Case Else
                sModel.Append("x8")
        End Select

        Select Case ucVoltage1
            Case 1                          'Voltage 200V CLASS 
                sModel.Append("1")
            Case 2                          'Voltage 400V CLASS
                ' Voltage code 2 with a high nibble of &H20 gives digit 1, so the low nibble alone
                ' does not decide the digit.
                If (ucVoltage2 = &H20) Then
                    sModel.Append("1")
                Else
                    sModel.Append("2")
                End If

            Case 4                          'Voltage 400V CLASS
                sModel.Append("4")
            Case 5                          'Voltage 500V CLASS
                sModel.Append("5")
            Case 6                          'Voltage 690V CLASS
                sModel.Append("6")
            Case Else
                sModel.Append("0")          'No xxV CLASS 
        End Select

        Select Case ucJisoku
            Case &H0     'CRN Form function increase
                sModel.Append("0")
            Case &H1     'CRN Form function increase
                sModel.Append("1")
            Case &H2     'CRN Form function increase
                sModel.Append("0")
            Case &H8     'CRN Form function increase ver4
                sModel.Append("6")
            Case &H10     'ELV Form(FR-A860-ELV) function increase
                sModel.Append("2")
            Case &H20    'SCⅡ-01 to 59 function increase
                sModel.Append("0")
            Case Else
                sModel.Append("0")
        End Select

        Select Case ucVoltage2
            Case &H10               'for SC Voltage
                sModel.Append("S")
            Case &H20               'for SC Voltage
                sModel.Append("W")
            Case Else

        End Select
        sModel.Append("-")


        '--- Original function increase ---
        If stVfdBasicInfo.usVfdClass = &HFFFFUI Then
            ' A class of &HFFFF means no capacity is known, so a fixed placeholder is printed
            ' instead.
            sTmp = "*.*K/*****"

        Else
            ' Bit 0 of the sub code picks the divisor: class 750 gives "75K" with the bit set and
            ' "7.5K" without, the decimal separator following the current culture.
            If (stVfdBasicInfo.ucVfdCodeSub And &H1) = &H1 Then
                sTmp = (stVfdBasicInfo.usVfdClass / 10).ToString & "K"
            Else
                sTmp = (stVfdBasicInfo.usVfdClass / 100).ToString & "K"
            End If

        End If
        sModel.Append(sTmp)

        sModel.Append(GetVfdModelString(stVfdBasicInfo))

        Return sModel.ToString

    End Function

    ''' <summary>
    ''' Looks the basic info up in the caller's list. ulCode1 combines the masked code shifted right
    ''' 12, code bits 16-23 moved to bits 8-15, and the voltage byte. ulCode2 is the code's low byte
    ''' moved to bits 8-15 with add code 1 below it; e.g. low byte &amp;H08 and add code 1 give
    ''' &amp;H0801. A match yields the entry's name and key, with the value in brackets unless bit 9
    ''' of ulCode1 is set. No match falls back to GetVfdModelName1.
    ''' </summary>
    Private Function GetVfdModelName2(ByVal astModel() As VfdModelNameData_t,
                                      ByVal stVfdBasicInfo As VfdBasicInfo_t) As String
        'sAB_cc-mmxx
        'A=FR-A8(0),B=Class(1),c=Sub Class(2-3),d= Option(4-5),
        'mm=KW-based code,xx=Additional code
        'SC Model
        'A=FR-ScA8(0),B=Class(1),c=Sub Class(2-3),d= Option(4-5),e=SC code(6),
        'mm=KW-based code,xx=Additional code
        Dim ulCode1 As UInt32
        Dim ulCode2 As UInt32
        Dim sClass As String = ""
        Dim sModel As New StringBuilder

        ulCode1 = ((stVfdBasicInfo.ulVfdCode And Class_VfdInfo.MODEL_MASK) >> 12) Or
            ((stVfdBasicInfo.ulVfdCode And &HFF0000UI) >> 8) Or
            stVfdBasicInfo.ucVfdVoltage
        'Voltage for SC
        ulCode2 = ((stVfdBasicInfo.ulVfdCode And &HFFUI) << 8) Or
                    stVfdBasicInfo.ucVfdAddCode1

        ' When bit 1 of code bits 16-23 is set: sub-code bit 0 divides the class by 10, a class up
        ' to 370 prints with a 0 appended (150 gives "1500"), and a larger class divides by 100
        ' (750 gives "7.5K"). Otherwise sub-code bit 0 divides by 10, exactly 300 gives "3.0K",
        ' and the rest divide by 100. A class of 0 leaves sClass empty.
        If stVfdBasicInfo.usVfdClass > 0 Then
            If (((stVfdBasicInfo.ulVfdCode And &HFF0000) >> 16) And 2) = 2 Then
                If (stVfdBasicInfo.ucVfdCodeSub And &H1UI) = &H1UI Then
                    sClass = (stVfdBasicInfo.usVfdClass / 10).ToString & "K"
                ElseIf stVfdBasicInfo.usVfdClass <= 370 Then
                    sClass = stVfdBasicInfo.usVfdClass.ToString & "0"
                Else
                    sClass = (stVfdBasicInfo.usVfdClass / 100).ToString & "K"
                End If
            Else
                If (stVfdBasicInfo.ucVfdCodeSub And &H1UI) = &H1UI Then
                    sClass = (stVfdBasicInfo.usVfdClass / 10).ToString & "K"
                ElseIf stVfdBasicInfo.usVfdClass = 300 Then
                    sClass = (stVfdBasicInfo.usVfdClass / 100).ToString & ".0K"
                Else
                    sClass = (stVfdBasicInfo.usVfdClass / 100).ToString & "K"
                End If
            End If
        End If

        For Each stModel As VfdModelNameData_t In astModel
            If (stModel.ulCode = ulCode1) AndAlso
               (stModel.ulCode2 = ulCode2) Then
                If (stModel.astCurrentList Is Nothing) Then
                    Exit For
                End If
                For Each stIniData As Class_VfdInfo.IniData_t In stModel.astCurrentList
                    ' Keys use '.', but sClass was formatted in the current culture, so the dot is
                    ' swapped for the culture's decimal separator before comparing. Under Option
                    ' Compare Text the comparison also ignores case.
                    If (Replace(stIniData.sKey, ".",
                                System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, 1, -1, CompareMethod.Text) = sClass) Then

                        If (((ulCode1 And &HFF00) >> 8) And 2) = 2 Then   'for SC
                            sModel.Append(stModel.sName & "-" & stIniData.sKey)
                        Else
                            sModel.Append(stModel.sName & "-" & stIniData.sKey & "(" &
                                      stIniData.sValue & ")")
                        End If
                        Exit For
                    End If
                Next

                ' Only the first entry with matching codes is used, whether or not its list held
                ' the capacity.
                Exit For
            End If
        Next

        If sModel.Length = 0 Then
            GetVfdModelName2 = GetVfdModelName1(stVfdBasicInfo)
        Else
            sModel.Append(GetVfdModelString(stVfdBasicInfo))
            GetVfdModelName2 = sModel.ToString
        End If

    End Function

    ''' <summary>
    ''' Builds the suffix part of a model name in five independent steps, each adding at most one
    ''' piece: a series suffix for MODEL_E800 or MODEL_D800 codes, one for MODEL_AF800_BOOT,
    ''' MODEL_A800 and MODEL_F800 codes, one from code bits 16-23, a form suffix from bits 3-7, and
    ''' one from usVfdCodeExt.
    ''' </summary>
    Private Function GetVfdModelString(ByVal stVfdBasicInfo As VfdBasicInfo_t) As String
        Dim sVfdCode As New StringBuilder
        Dim ucSeriesNo1 As UInt32
        Dim ucSeriesNo2 As UInt32
        Dim ucMachineCode As UInt32

        ' ucSeriesNo1 keeps code bits 24-27 plus bits 8, 9, 12 and 14, all shifted right 8, so
        ' they land at bits 16-19 and 0, 1, 4, 6; e.g. code bits 26 and 9 set give &H40002.
        ' ucSeriesNo2 keeps bits 24-27 only.
        ucSeriesNo1 = (stVfdBasicInfo.ulVfdCode And &HF005300UI) >> 8
        ucSeriesNo2 = (stVfdBasicInfo.ulVfdCode And &HF000000UI) >> 8
        ucMachineCode = stVfdBasicInfo.ulVfdCode And Class_VfdInfo.MODEL_MASK

        ' A series value not listed under its machine code appends nothing.
        Select Case ucMachineCode
            Case Class_VfdInfo.MODEL_E800                     '30:FR E800
                Select Case ucSeriesNo1
                    Case &H0UI  '00：E800(SA)
                        sVfdCode.Append("-1")
                    Case &H11UI '11：E800(SA-CH)
                        sVfdCode.Append("-4")
                    Case &H1UI  '01：E800(SA-PA)
                        sVfdCode.Append("-5")
                    Case &H40UI,
                          &H50UI  '40：SC(1phase) 50：SC(3phase)
                        sVfdCode.Append("SC-1")
                    Case &H51UI  'SC-4
                        sVfdCode.Append("SC-4")
                    Case &H41UI  'SC-5
                        sVfdCode.Append("SC-5")
                    Case &H40002UI,
                          &H40012UI
                        sVfdCode.Append("EPA")
                    Case &H50002UI,
                          &H50012UI
                        sVfdCode.Append("EPB")
                    Case &H60002UI,
                           &H60012UI
                        sVfdCode.Append("EPC")
                    Case &H40042UI,
                           &H40052UI
                        sVfdCode.Append("SCEPA")
                    Case &H50042UI,
                           &H50052UI
                        sVfdCode.Append("SCEPB")
                    Case &H60042UI,
                           &H60052UI
                        sVfdCode.Append("SCEPC")
                End Select

            Case Class_VfdInfo.MODEL_D800
                Select Case ucSeriesNo2
                    Case &H40000UI
                        sVfdCode.Append("-EPA")
                    Case &H50000UI
                        sVfdCode.Append("-EPB")
                End Select
        End Select

        Select Case ucMachineCode
            Case Class_VfdInfo.MODEL_AF800_BOOT, Class_VfdInfo.MODEL_A800, Class_VfdInfo.MODEL_F800 '10：A800FR
                Select Case ucSeriesNo1
                    Case &H0UI  '00：A800
                        sVfdCode.Append("-1")
                    Case &H1UI  '01：F800
                        sVfdCode.Append("-2")
                    Case &H11UI '11：F800 EPA/EPB
                        sVfdCode.Append("-3")

                    '---A800-E,F800-E---
                    Case &H2UI  '02：A800
                        sVfdCode.Append("-E1")
                    Case &H3UI  '03：F800
                        sVfdCode.Append("-E2")
                    Case &H13UI '13：F800 EPA/EPB
                        sVfdCode.Append("-E3")

                End Select
        End Select

        'LC
        Select Case (stVfdBasicInfo.ulVfdCode And &HFF0000UI) >> 16
            '--- FR-A800,F800--- 
            Case &H20
                sVfdCode.Append("-LC")
            '--- FR-A800,F800 HVC ---
            Case &H80
                If stVfdBasicInfo.ucVfdAddCode1 = &H1 Then
                    sVfdCode.Append("-HVC")
                End If
        End Select

        'Form
        Select Case (stVfdBasicInfo.ulVfdCode And &HFFUI) >> 3
            ' The form number is bits 3-7 of the code's low byte; e.g. low byte &H18 gives 3.
            ' Values &HC and &HD are recognised but append nothing.
            Case &H1        'CRN form
                sVfdCode.Append("-CRN")
            '--- FR-A800,F800 ---
            Case &H2
                sVfdCode.Append("-R2R")            'FR-A860-R2R
            Case &H3
                sVfdCode.Append("-ELV")            'FR-A860-ELV
            Case &HA
                sVfdCode.Append("(Converter)")
            Case &HB
                sVfdCode.Append("-AWH")
            Case &HC
            Case &HD
            Case &HE
                sVfdCode.Append("-SYN")            'FR-A860-SYN
        End Select

        'Original(Additional Code1)
        Select Case stVfdBasicInfo.usVfdCodeExt
            ' Several extension codes share a suffix: &H5, &HC and &H18 all give -01, and &H7 and
            ' &H9 both give -120. The suffix therefore cannot be mapped back to one code. 0
            ' appends nothing, and any code above &H1C gives -XXX.
            Case &H1
                sVfdCode.Append("-10")
            Case &H2
                sVfdCode.Append("-103")
            Case &H3
                sVfdCode.Append("-109")
            Case &H4
                sVfdCode.Append("-93")
            Case &H5
                sVfdCode.Append("-01")
            Case &H6
                sVfdCode.Append("-118")
            Case &H7
                sVfdCode.Append("-120")
            Case &H8
                sVfdCode.Append("-123")
            Case &H9
                sVfdCode.Append("-120")
            Case &HA
                sVfdCode.Append("-19")
            Case &HB
                sVfdCode.Append("-127")
            Case &HC
                sVfdCode.Append("-01")
            Case &HD
                sVfdCode.Append("-82")
            Case &HE
                sVfdCode.Append("-124")
            Case &HF
                sVfdCode.Append("-128")
            Case &H10
                sVfdCode.Append("-91")
            Case &H11
                sVfdCode.Append("-89")
            Case &H12
                sVfdCode.Append("-150")
            Case &H13
                sVfdCode.Append("-20")
            Case &H14
                sVfdCode.Append("-151")
            Case &H15
                sVfdCode.Append("-152")
            Case &H16
                sVfdCode.Append("-23")
            Case &H17
                sVfdCode.Append("-154")
            Case &H18
                sVfdCode.Append("-01")
            Case &H19
                sVfdCode.Append("-12/13")
            Case &H1A
                sVfdCode.Append("-159")
            Case &H1B
                sVfdCode.Append("-68")
            Case &H1C
                sVfdCode.Append("-22")
            Case &H0        'Standard
            Case Else
                sVfdCode.Append("-XXX")
        End Select

        GetVfdModelString = sVfdCode.ToString

    End Function

    ''' <summary>
    ''' Builds a complete frame into aucSendDat and its length into ulSendSize. It returns False
    ''' without building anything when aucCmd is Nothing or the type is APP_TYPE_USB or unknown.
    ''' Both frame kinds start with the 4-byte header and end with a checksum written as two hex
    ''' characters. aucDat may be Nothing or empty for a frame with no data.
    ''' </summary>
    Private Function CreateSendData(ByVal eAppType As AppType_e, ByVal ucStationNo As Byte, ByVal aucCmd() As Byte,
                                    ByVal aucDat() As Byte, ByRef aucSendDat() As Byte, ByRef ulSendSize As Integer) As Boolean
        Dim usIdx As Integer = 0 'Note!!! ***** bug (VB6 code var type = Long) ****
        Dim ucCheckSum As Integer 'Note!!! ***** bug (VB6 code var type = Long) ****
        Dim usCmdSize As UInt16
        Dim usDatSize As UInt16 = 0

        If aucCmd IsNot Nothing Then
            usCmdSize = aucCmd.Length
        Else
            CreateSendData = False
            Exit Function
        End If
        If aucDat IsNot Nothing Then
            usDatSize = aucDat.Length
        End If

        ' &HFF passes through unchanged. Any other station number is offset by 100 before being
        ' written as two hex characters, so station 0 goes out as "64" and station 31 as "83".
        If (ucStationNo = &HFFS) Then   'StationNo Set 00-31 & FF
            ucStationNo = &HFFS
        Else
            ucStationNo += 100
        End If

        Select Case eAppType

            Case AppType_e.APP_TYPE_VFD
                ' An ASCII frame is header, ENQ, two station characters, the command, a literal
                ' '0', the data, and two checksum characters. E.g. command 0500 with no data is 4
                ' + 1 + 2 + 4 + 1 + 0 + 2 = 14 bytes, with the checksum at indexes 12-13.
                ReDim aucSendDat(7 + usCmdSize + 1 + usDatSize + 2 - 1)
                aucSendDat(ND_HEADER_SIZE + usIdx) = ControlCode_e.ENQ    'ENQ
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucStationNo.ToString("X2").Substring(0, 1))
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucStationNo.ToString("X2").Substring(1, 1))
                usIdx += 1
                System.Array.Copy(aucCmd, 0, aucSendDat, ND_HEADER_SIZE + usIdx, usCmdSize)
                usIdx += usCmdSize
                aucSendDat(ND_HEADER_SIZE + usIdx) = &H30    '0
                usIdx += 1
                If aucDat IsNot Nothing Then
                    System.Array.Copy(aucDat, 0, aucSendDat, ND_HEADER_SIZE + usIdx, usDatSize)
                    usIdx += usDatSize
                End If

                ' CreateCheckSum is given bounds 5 and 5 + usIdx - 1, where usIdx counts the bytes
                ' placed after the header so far (8 for command 0500 with no data). The first two
                ' hex characters of the result are stored.
                ucCheckSum = CreateCheckSum(aucSendDat, 5, CUShort(5 + usIdx - 1))
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucCheckSum.ToString("X2").Substring(0, 1))
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucCheckSum.ToString("X2").Substring(1, 1))
                usIdx += 1

                '---ND Protocol Header Data Set---
                aucSendDat(0) = eAppType         'ND Protocol SOH
                aucSendDat(1) = RSV_DATA         'ND Protocol RSV
                ' The header count is usIdx, the number of bytes after the header, low byte first.
                ' For the 14-byte frame above it is 10, giving 0A 00.
                aucSendDat(2) = usIdx And &HFFUS         'ND Protocol Data Count
                aucSendDat(3) = (usIdx And &HFF00US) >> 8

                ulSendSize = aucSendDat.Length
                CreateSendData = True

            Case AppType_e.APP_TYPE_USB
                ulSendSize = 0
                CreateSendData = False
                Return CreateSendData

            Case AppType_e.APP_TYPE_UPDATE
                ' A boot frame is header, SOH_DATA, two &H46 bytes, the one-byte sub-command, the
                ' data length as a big-endian word, the data, and two checksum characters. E.g.
                ' sub-command 0 with two data bytes is 4 + 3 + 1 + 2 + 2 + 2 = 14 bytes, with a
                ' header count of 10.
                ReDim aucSendDat(7 + usCmdSize + 2 + usDatSize + 2 - 1)
                aucSendDat(ND_HEADER_SIZE + usIdx) = SOH_DATA '&H1: InverUpdate
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = &H46    'SID-H
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = &H46    'SID-L
                usIdx += 1
                System.Array.Copy(aucCmd, 0, aucSendDat, ND_HEADER_SIZE + usIdx, usCmdSize)
                usIdx += usCmdSize
                aucSendDat(ND_HEADER_SIZE + usIdx) = (usDatSize And &HFF00US) >> 8    'Data size (upper)
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = usDatSize And &HFFUS    'Data size (lower)
                usIdx += 1
                If aucDat IsNot Nothing Then
                    System.Array.Copy(aucDat, 0, aucSendDat, ND_HEADER_SIZE + usIdx, usDatSize)
                    usIdx += usDatSize
                End If

                ' Here the checksum bounds start at index 4, the SOH_DATA byte, rather than at 5
                ' as for ASCII frames.
                ucCheckSum = CreateCheckSum(aucSendDat, 4, CUShort(4 + usIdx - 1))
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucCheckSum.ToString("X2").Substring(0, 1))
                usIdx += 1
                aucSendDat(ND_HEADER_SIZE + usIdx) = Asc(ucCheckSum.ToString("X2").Substring(1, 1))
                usIdx += 1

                '---ND Protocol Header Data Set---
                aucSendDat(0) = eAppType           ' ND Protocol ID
                aucSendDat(1) = RSV_DATA          ' ND Protocol RSV
                aucSendDat(2) = usIdx And &HFFUS                   ' ND Protocol Data Count
                aucSendDat(3) = (usIdx And &HFF00US) >> 8

                ulSendSize = aucSendDat.Length
                CreateSendData = True

            Case Else
                ulSendSize = 0
                CreateSendData = False
        End Select
    End Function

    ''' <summary>
    ''' Sends an ASCII frame over the transport chosen by _eCommType. USB gets the whole frame.
    ''' Ethernet gets it without the 4-byte header, with up to three tries, and a header is rebuilt
    ''' in front of any reply so callers parse the same offsets on both transports. The reply is
    ''' then judged in order: no bytes gives VFD_DATA_NONE, header only gives VFD_COMMUNICATION_ERR,
    ''' NAK at byte 4 gives VFD_BASE_ERR, and fewer than ulExpectedRcvSize bytes gives
    ''' VFD_COMMUNICATION_ERR. Otherwise the transport's status is returned.
    ''' </summary>
    Private Function SendReceiveInv(ByRef aucSndData() As Byte, ByVal ulSndSize As Integer,
                                    ByRef aucRcvData() As Byte, ByRef ulRcvSize As Integer,
                                    ByVal ulExpectedRcvSize As UInt32, Optional ByVal ulTimeOut As Integer = TIME_OUT_2000ms) As ErrorCode_e
        Dim eStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Select Case _eCommType
            Case VfdCommType_e.COMM_TYPE_USB
                eStatus = _pVfdUSB.DataSendReceive(aucSndData, ulSndSize, aucRcvData, ulRcvSize, ulTimeOut)
            Case VfdCommType_e.COMM_TYPE_ETHER
                Dim i As Byte
                Dim aucEtherSndData(ulSndSize - ND_HEADER_SIZE - 1) As Byte 'Note!!! ***** bug (VB6 code var type = Long) ****
                Dim ucAck(0) As Byte 'Note!!! ***** bug (VB6 code var type = Long) ****
                System.Array.Copy(aucSndData, ND_HEADER_SIZE, aucEtherSndData, 0, aucEtherSndData.Length)
                For i = 1 To 3
                    ' The Ethernet wait is the transport's own Timeout plus this command's
                    ' timeout. The loop stops early on success or on VFD_BASE_ERR, so at most
                    ' three attempts are made.
                    eStatus = _pVfdEthernet.SendReceive(aucEtherSndData, ucAck, ulRcvSize, _pVfdEthernet.Timeout + ulTimeOut)
                    If (eStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS) Or (eStatus = ErrorCode_e.VFD_BASE_ERR) Then
                        Exit For
                    End If

                Next
                ' With no bytes from Ethernet, the transport's status is returned unchanged,
                ' skipping the checks below. Otherwise the rebuilt header copies byte 0 from the
                ' request and stores the payload length low byte first, and ulRcvSize becomes the
                ' full length including the header; e.g. 30 payload bytes give a 34-byte buffer.
                If (ulRcvSize > 0) Then
                    ReDim aucRcvData(ulRcvSize + ND_HEADER_SIZE - 1)
                    System.Array.Copy(ucAck, 0, aucRcvData, ND_HEADER_SIZE, ulRcvSize)
                    aucRcvData(0) = aucSndData(0)
                    aucRcvData(1) = RSV_DATA          ' ND Protocol RSV
                    aucRcvData(2) = ulRcvSize And &HFFUS
                    aucRcvData(3) = (ulRcvSize And &HFF00US) >> 8
                    ulRcvSize = aucRcvData.Length
                Else
                    Return eStatus
                End If

        End Select

        ' With COMM_TYPE_NONE neither branch runs, so ulRcvSize still holds the caller's preset,
        ' normally 1, which fails the header check below as VFD_COMMUNICATION_ERR.
        If ulRcvSize = 0 Then
            Return ErrorCode_e.VFD_DATA_NONE
        End If
        If ulRcvSize <= ND_HEADER_SIZE Then
            Return ErrorCode_e.VFD_COMMUNICATION_ERR
        End If

        ' This NAK test uses Library.ControlCode rather than this class's ControlCode_e, and the
        ' VFD_BASE_ERR it returns has the same value as VFD_NAK_ERR.
        Select Case CType(aucRcvData(ND_HEADER_SIZE), Library.ControlCode)
            Case Library.ControlCode.NAK
                Return ErrorCode_e.VFD_BASE_ERR

        End Select

        ' ulExpectedRcvSize includes the header: GetVfdInfo's 34 means 30 bytes after it.
        If ulRcvSize < ulExpectedRcvSize Then
            Return ErrorCode_e.VFD_COMMUNICATION_ERR
        End If

        Return eStatus
    End Function


    ''' <summary>
    ''' Handles the transport the same way as SendReceiveInv but checks boot replies differently.
    ''' Fewer than ulExpectedRcvSize bytes gives VFD_COMMUNICATION_ERR. A NAK at byte 4 gives
    ''' VFD_BASE_ERR plus the word at bytes 10-11. If byte 7 is neither 0-3 nor &amp;H7F and that
    ''' word is non-zero, the result is also VFD_BASE_ERR plus the word. Only then is the
    ''' transport's status returned.
    ''' </summary>
    Private Function SendReceiveUpdate(ByRef aucSndData() As Byte, ByVal ulSndSize As Integer,
                                       ByRef aucRcvData() As Byte, ByRef ulRcvSize As Integer,
                                       ByVal ulExpectedRcvSize As UInt32, Optional ByVal ulTimeOut As Integer = TIME_OUT_2000ms) As ErrorCode_e
        Dim eStatus As ErrorCode_e = ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Dim usError As UInt16
        Select Case _eCommType

            Case VfdCommType_e.COMM_TYPE_USB
                eStatus = _pVfdUSB.DataSendReceive(aucSndData, ulSndSize, aucRcvData, ulRcvSize, ulTimeOut)
            Case VfdCommType_e.COMM_TYPE_ETHER
                Dim i As Byte
                Dim aucEtherSndData(ulSndSize - ND_HEADER_SIZE - 1) As Byte 'Note!!! ***** bug (VB6 code var type = Long) ****
                Dim ucAck(0) As Byte 'Note!!! ***** bug (VB6 code var type = Long) ****
                System.Array.Copy(aucSndData, ND_HEADER_SIZE, aucEtherSndData, 0, aucEtherSndData.Length)
                For i = 1 To 3
                    eStatus = _pVfdEthernet.SendReceive(aucEtherSndData, ucAck, ulRcvSize, _pVfdEthernet.Timeout + ulTimeOut)
                    If (eStatus = ErrorCode_e.WD_USBD_STATUS_SUCCESS) Or (eStatus = ErrorCode_e.VFD_BASE_ERR) Then
                        Exit For
                    End If
                Next
                If (ulRcvSize > 0) Then
                    ReDim aucRcvData(ulRcvSize + ND_HEADER_SIZE - 1)
                    System.Array.Copy(ucAck, 0, aucRcvData, ND_HEADER_SIZE, ulRcvSize)
                    aucRcvData(0) = aucSndData(0)
                    aucRcvData(1) = RSV_DATA          ' ND Protocol RSV
                    aucRcvData(2) = ulRcvSize And &HFFUS
                    aucRcvData(3) = (ulRcvSize And &HFF00US) >> 8
                    ulRcvSize = aucRcvData.Length
                Else
                    Return eStatus
                End If
        End Select
        ' A zero-length reply is also shorter than any expected size passed here (all are
        ' non-zero), so it ends as VFD_COMMUNICATION_ERR below.
        If ulRcvSize = 0 Then
            eStatus = ErrorCode_e.VFD_DATA_NONE
        End If
        If (ulRcvSize < ulExpectedRcvSize) Then
            Return ErrorCode_e.VFD_COMMUNICATION_ERR
        End If
        If aucRcvData(ND_HEADER_SIZE) = UpdateControlCode_e.NAK Then
            'Get Error Code
            usError = (CInt(aucRcvData(10)) << 8) Or aucRcvData(11)
            Return ErrorCode_e.VFD_BASE_ERR + usError
        End If


        ' Byte 7 And Not 3 is zero exactly for 0-3, the sub-commands of the model, basic-info,
        ' serial and status reads, and &H7F is the memory read. Those replies carry data, not an
        ' error word, at bytes 10-11. For any other sub-command a non-zero word is an error; e.g.
        ' 40 06 gives VFD_BOOT_PROGRAM_ERR.
        If (aucRcvData(ND_HEADER_SIZE + 3) And Not &H3UI) AndAlso
           (aucRcvData(ND_HEADER_SIZE + 3) <> &H7F) Then

            usError = (CInt(aucRcvData(10)) << 8) Or aucRcvData(11)
            If usError Then
                Return ErrorCode_e.VFD_BASE_ERR + usError
            End If
        End If


        Return eStatus
    End Function

End Class
