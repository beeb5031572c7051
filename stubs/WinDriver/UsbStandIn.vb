' STAND-IN for the WinDriver USB toolkit (a driver and its .NET wrapper), which can't be had here.
' It offers only the members the program calls. Instead of a USB bus it talks to the drive
' stand-in (stubs/DriveStandIn) over TCP on loopback; the address comes from the environment
' variable VFD_USB_STANDIN ("host:port", default 127.0.0.1:15100).
'   control connection:  "LIST\n", then lines "ATTACH <id> <location>" / "DETACH <id>"
'   pipe connection:     "OPEN <id>\n", then packets each sent as one length byte and the bytes
' The licence string is handed over as the program has it; it is neither checked nor replaced.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Namespace WD_API

    Public Delegate Sub D_USER_ATTACH_CALLBACK(ByVal pDev As Class_UsbDevice)
    Public Delegate Sub D_USER_DETACH_CALLBACK(ByVal pDev As Class_UsbDevice)
    Public Delegate Sub D_USER_POWER_CHANGE_CALLBCAK(ByVal pDev As Class_UsbDevice, ByVal dwPowerState As UInteger)

    ''' <summary>Status values as the program's ErrorCode_e names them.</summary>
    Friend Module UsbStatus
        Public Const WD_STATUS_SUCCESS As UInteger = 0UI
        Public Const WD_USBD_STATUS_TIMEOUT As UInteger = &HC0006000UI
        Public Const WD_USBD_STATUS_DEVICE_GONE As UInteger = &HC0007000UI

        Public Function StandInEndPoint() As String()
            Dim sSetting As String = Environment.GetEnvironmentVariable("VFD_USB_STANDIN")
            If String.IsNullOrEmpty(sSetting) Then
                sSetting = "127.0.0.1:15100"
            End If
            Return sSetting.Split(":"c)
        End Function

        Public Function Connect() As TcpClient
            Dim asEndPoint As String() = StandInEndPoint()
            Dim oClient As New TcpClient()
            oClient.NoDelay = True
            oClient.Connect(asEndPoint(0), Integer.Parse(asEndPoint(1)))
            Return oClient
        End Function
    End Module

    ''' <summary>
    ''' Watches the drive stand-in's list of USB drives and calls attach and detach on its own
    ''' thread, as the driver does for plugged and unplugged devices.
    ''' </summary>
    Public Class Class_UsbDeviceManager
        Implements IDisposable

        Private ReadOnly _fnAttach As D_USER_ATTACH_CALLBACK
        Private ReadOnly _fnDetach As D_USER_DETACH_CALLBACK
        Private ReadOnly _dictDevices As New Dictionary(Of String, Class_UsbDevice)
        Private ReadOnly _oThread As Thread
        Private _oClient As TcpClient
        Private _bDisposed As Boolean

        Public Sub New(ByVal fnAttach As D_USER_ATTACH_CALLBACK, ByVal fnDetach As D_USER_DETACH_CALLBACK,
                       ByVal fnPower As D_USER_POWER_CHANGE_CALLBCAK, ByVal usVendorID As UShort, ByVal usProductID As UShort,
                       ByVal sDriverName As String, ByVal sLicense As String)
            _fnAttach = fnAttach
            _fnDetach = fnDetach
            _oThread = New Thread(Sub() Watch(usVendorID, usProductID)) With {.IsBackground = True}
            _oThread.Start()
        End Sub

        Private Sub Watch(ByVal usVendorID As UShort, ByVal usProductID As UShort)
            Do While Not _bDisposed
                Try
                    _oClient = Connect()
                    Dim oReader As New StreamReader(_oClient.GetStream())
                    Dim oWriter As New StreamWriter(_oClient.GetStream()) With {.AutoFlush = True}
                    oWriter.Write("LIST" & vbLf)
                    Do
                        Dim sLine As String = oReader.ReadLine()
                        If sLine Is Nothing OrElse _bDisposed Then Exit Do
                        Dim asWord As String() = sLine.Split({" "c}, 3)
                        If asWord(0) = "ATTACH" Then
                            Dim pDev As New Class_UsbDevice(asWord(1), asWord(2), usVendorID, usProductID)
                            _dictDevices(asWord(1)) = pDev
                            If _fnAttach IsNot Nothing Then _fnAttach(pDev)
                        ElseIf asWord(0) = "DETACH" AndAlso _dictDevices.ContainsKey(asWord(1)) Then
                            Dim pDev As Class_UsbDevice = _dictDevices(asWord(1))
                            _dictDevices.Remove(asWord(1))
                            pDev.Close()
                            If _fnDetach IsNot Nothing Then _fnDetach(pDev)
                        End If
                    Loop
                Catch ex As Exception
                    ' The stand-in is not up yet: try again shortly.
                End Try
                ' Dispose ends the read above and closes the devices itself.
                If _bDisposed Then Exit Do
                ' The bus is gone with the connection: so are its devices.
                For Each pDev As Class_UsbDevice In _dictDevices.Values.ToList()
                    pDev.Close()
                    If Not _bDisposed AndAlso _fnDetach IsNot Nothing Then _fnDetach(pDev)
                Next
                _dictDevices.Clear()
                If Not _bDisposed Then Thread.Sleep(500)
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _bDisposed = True
            If _oClient IsNot Nothing Then _oClient.Close()
            For Each pDev As Class_UsbDevice In _dictDevices.Values
                pDev.Close()
            Next
            _dictDevices.Clear()
        End Sub
    End Class

    Public Class Class_UsbDevice
        Private ReadOnly _sId As String
        Private ReadOnly _sLocation As String
        Private ReadOnly _oPipes As New Class_UsbPipeList
        Private _oClient As TcpClient

        Public ReadOnly Property VendorID As UShort
        Public ReadOnly Property ProductID As UShort

        Friend Sub New(ByVal sId As String, ByVal sLocation As String, ByVal usVendorID As UShort, ByVal usProductID As UShort)
            _sId = sId
            _sLocation = sLocation
            Me.VendorID = usVendorID
            Me.ProductID = usProductID
            _oPipes.Add(New Class_UsbPipe(Me, True))
            _oPipes.Add(New Class_UsbPipe(Me, False))
        End Sub

        Public Function DeviceLocationInfo() As String
            Return _sLocation
        End Function

        Public Function GetPipesList() As Class_UsbPipeList
            Return _oPipes
        End Function

        ''' <summary>The pipe connection, opened at the first transfer.</summary>
        Friend Function Stream() As NetworkStream
            SyncLock Me
                If _oClient Is Nothing Then
                    _oClient = Connect()
                    Dim aucOpen As Byte() = Text.Encoding.ASCII.GetBytes("OPEN " & _sId & vbLf)
                    _oClient.GetStream().Write(aucOpen, 0, aucOpen.Length)
                End If
                Return _oClient.GetStream()
            End SyncLock
        End Function

        Friend Sub Close()
            SyncLock Me
                If _oClient IsNot Nothing Then _oClient.Close()
                _oClient = Nothing
            End SyncLock
        End Sub
    End Class

    Public Class Class_UsbPipeList
        Inherits List(Of Class_UsbPipe)
    End Class

    Public Class Class_UsbPipe
        Private ReadOnly _pDev As Class_UsbDevice
        Private ReadOnly _bIn As Boolean

        Friend Sub New(ByVal pDev As Class_UsbDevice, ByVal bIn As Boolean)
            _pDev = pDev
            _bIn = bIn
        End Sub

        Public Function IsPipeDirectionIn() As Boolean
            Return _bIn
        End Function

        Public Function IsPipeDirectionOut() As Boolean
            Return Not _bIn
        End Function

        ''' <summary>Transfers are synchronous here, so a pipe is never left in use.</summary>
        Public Function IsInUse() As Boolean
            Return False
        End Function

        Public Function HaltTransferOnPipe() As UInteger
            Return WD_STATUS_SUCCESS
        End Function

        ''' <summary>
        ''' OUT: sends dwBufferSize bytes as one packet. IN: waits up to dwTimeout ms for one packet.
        ''' </summary>
        Public Function UsbPipeTransfer(ByVal bRead As Boolean, ByVal dwOptions As UInteger, ByVal aucBuffer As Byte(),
                                        ByVal dwBufferSize As UInteger, ByRef dwBytesTransferred As UInteger,
                                        ByVal aucSetupPacket As Byte(), ByVal dwTimeout As UInteger) As UInteger
            dwBytesTransferred = 0
            Try
                Dim oStream As NetworkStream = _pDev.Stream()
                If Not bRead Then
                    Dim aucPacket(CInt(dwBufferSize)) As Byte
                    aucPacket(0) = CByte(dwBufferSize)
                    Array.Copy(aucBuffer, 0, aucPacket, 1, CInt(dwBufferSize))
                    oStream.Write(aucPacket, 0, aucPacket.Length)
                    dwBytesTransferred = dwBufferSize
                    Return WD_STATUS_SUCCESS
                End If

                oStream.ReadTimeout = CInt(If(dwTimeout = 0, 1000UI, dwTimeout))
                Dim iLength As Integer = oStream.ReadByte()
                If iLength < 0 Then Return WD_USBD_STATUS_DEVICE_GONE
                Dim iRead As Integer = 0
                Do While iRead < iLength
                    Dim iCount As Integer = oStream.Read(aucBuffer, iRead, iLength - iRead)
                    If iCount <= 0 Then Return WD_USBD_STATUS_DEVICE_GONE
                    iRead += iCount
                Loop
                dwBytesTransferred = CUInt(iLength)
                Return WD_STATUS_SUCCESS
            Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso
                    CType(ex.InnerException, SocketException).SocketErrorCode = SocketError.TimedOut
                Return WD_USBD_STATUS_TIMEOUT
            Catch ex As Exception
                _pDev.Close()
                Return WD_USBD_STATUS_DEVICE_GONE
            End Try
        End Function
    End Class

End Namespace
