' STAND-IN for the drives (VFDs), which are devices that can't be had here: the program that plays
' them. Each drive comes from a settings file (see drive_*.ini and Drive.vb).
'   USB drives:      offered to the USB toolkit stand-in (stubs/WinDriver) over TCP on loopback, at
'                    VFD_USB_STANDIN ("host:port", default 127.0.0.1:15100); a drive that restarts
'                    is detached and attached again in its new mode.
'   Ethernet drives: UDP port 5001 on each drive's own address (a request carries the 39-byte
'                    header of Class_Ethernet, a reply the 41-byte one with the sequence number);
'                    a search sent to a network's broadcast address reaches every Ethernet drive.
' It prints one line per frame it handled. Typed commands: "unplug <name>", "plug <name>", "quit".
'   usage: DriveStandIn <drive.ini> [<drive.ini> ...]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class StandIn
    Implements IDisposable

    Public Const ETHERNET_PORT As Integer = 5001
    Private Const USB_TYPE As Byte = &H2, SEQ_FINAL As Byte = &HFF, USB_PAYLOAD As Integer = 61

    Public ReadOnly Property Drives As New List(Of Drive)
    Private ReadOnly _lstControl As New List(Of NetworkStream)
    Private ReadOnly _dictPipes As New Dictionary(Of Drive, List(Of TcpClient))
    Private ReadOnly _dictAttachId As New Dictionary(Of Drive, String)
    Private ReadOnly _lstUdp As New List(Of UdpClient)
    Private ReadOnly _dictUdp As New Dictionary(Of Drive, UdpClient)
    Private _oListener As TcpListener
    Private _iAttachCount As Integer
    Private _bStopped As Boolean

    Public Shared Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: DriveStandIn <drive.ini> [<drive.ini> ...]")
            Return 2
        End If
        Using oStandIn As New StandIn(args)
            oStandIn.Start()
            Do
                Dim sLine As String = Console.ReadLine()
                If sLine Is Nothing Then
                    Thread.Sleep(Timeout.Infinite)
                End If
                Dim asWord As String() = sLine.Trim().Split({" "c}, 2)
                Dim oDrive As Drive = oStandIn.Drives.FirstOrDefault(Function(d) asWord.Length = 2 AndAlso d.Name = asWord(1))
                Select Case asWord(0)
                    Case "quit" : Exit Do
                    Case "unplug" : If oDrive IsNot Nothing Then oDrive.Unplug()
                    Case "plug" : If oDrive IsNot Nothing Then oDrive.Plug()
                    Case "" :
                    Case Else : Console.WriteLine("commands: unplug <name>, plug <name>, quit")
                End Select
            Loop
        End Using
        Return 0
    End Function

    Public Sub New(ByVal asFiles As IEnumerable(Of String))
        For Each sFile As String In asFiles
            Dim oDrive As New Drive(sFile)
            AddHandler oDrive.Detached, AddressOf OnDetached
            AddHandler oDrive.Attached, AddressOf OnAttached
            Drives.Add(oDrive)
            _dictPipes(oDrive) = New List(Of TcpClient)
        Next
    End Sub

    Public Sub Start()
        Dim asEndPoint As String() = If(Environment.GetEnvironmentVariable("VFD_USB_STANDIN"), "127.0.0.1:15100").Split(":"c)
        _oListener = New TcpListener(IPAddress.Parse(asEndPoint(0)), Integer.Parse(asEndPoint(1)))
        _oListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        _oListener.Start()
        For Each oDrive As Drive In Drives.Where(Function(d) d.IsUsb)
            _dictAttachId(oDrive) = NewAttachId(oDrive)
        Next
        RunThread(AddressOf AcceptUsb)

        For Each oDrive As Drive In Drives.Where(Function(d) Not d.IsUsb)
            Dim oUdp As New UdpClient()
            oUdp.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            oUdp.Client.Bind(New IPEndPoint(IPAddress.Parse(oDrive.IpAddr), ETHERNET_PORT))
            _lstUdp.Add(oUdp)
            _dictUdp(oDrive) = oUdp
            Dim oTarget As Drive = oDrive
            RunThread(Sub() ServeEthernet(oUdp, oTarget))
        Next
        If _dictUdp.Count > 0 Then
            ' broadcasts only: a listener on the directed broadcast address (address Or Not mask) of each of the machine's IPv4 networks
            For Each oBroadcastAddr As IPAddress In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().SelectMany(Function(n) n.GetIPProperties().UnicastAddresses) _
                    .Where(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork) _
                    .Select(Function(a) New IPAddress(a.Address.GetAddressBytes().Select(Function(b, i) CByte(b Or (a.IPv4Mask.GetAddressBytes()(i) Xor &HFF))).ToArray())).Distinct()
                Dim oBroadcast As New UdpClient()
                oBroadcast.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
                oBroadcast.Client.Bind(New IPEndPoint(oBroadcastAddr, ETHERNET_PORT))
                _lstUdp.Add(oBroadcast)
                RunThread(Sub() ServeBroadcast(oBroadcast))
            Next
        End If

        RunThread(Sub()
                      Do Until _bStopped
                          For Each oDrive As Drive In Drives
                              oDrive.Tick()
                          Next
                          Thread.Sleep(100)
                      Loop
                  End Sub)
        Console.WriteLine("drive stand-in: " & String.Join(", ", Drives.Select(Function(d) d.Name & If(d.IsUsb, " (USB " & d.Location & ")", " (Ethernet " & d.IpAddr & ")"))))
    End Sub

    Private Sub RunThread(ByVal fnWork As ThreadStart)
        Dim oThread As New Thread(Sub()
                                      Try
                                          fnWork()
                                      Catch ex As Exception When _bStopped OrElse TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
                                      End Try
                                  End Sub) With {.IsBackground = True}
        oThread.Start()
    End Sub

#Region "USB"
    Private Function NewAttachId(ByVal oDrive As Drive) As String
        Return oDrive.Name & "#" & Interlocked.Increment(_iAttachCount)
    End Function

    Private Sub AcceptUsb()
        Do Until _bStopped
            Dim oClient As TcpClient = _oListener.AcceptTcpClient()
            oClient.NoDelay = True
            RunThread(Sub() ServeUsb(oClient))
        Loop
    End Sub

    Private Sub ServeUsb(ByVal oClient As TcpClient)
        Dim oStream As NetworkStream = oClient.GetStream()
        Dim sLine As String = ReadLine(oStream)
        If sLine = "LIST" Then
            SyncLock _lstControl
                _lstControl.Add(oStream)
                For Each oDrive As Drive In Drives.Where(Function(d) d.IsUsb AndAlso d.Plugged AndAlso Not d.Restarting)
                    Notify(oStream, "ATTACH " & _dictAttachId(oDrive) & " " & oDrive.Location)
                Next
            End SyncLock
            Return
        End If

        Dim oDriveOpened As Drive
        SyncLock _lstControl
            oDriveOpened = _dictAttachId.Where(Function(k) "OPEN " & k.Value = sLine).Select(Function(k) k.Key).FirstOrDefault()
            If oDriveOpened Is Nothing Then
                oClient.Close()
                Return
            End If
            _dictPipes(oDriveOpened).Add(oClient)
        End SyncLock
        Do
            Dim oFrame As New MemoryStream
            Dim aucPacket As Byte()
            Do
                aucPacket = ReadPacket(oStream)
                If aucPacket Is Nothing Then
                    oClient.Close()
                    Return
                End If
                oFrame.Write(aucPacket, 3, aucPacket(2))
            Loop Until aucPacket(1) = SEQ_FINAL
            Dim aucReply As Byte() = oDriveOpened.Handle(oFrame.ToArray())
            If aucReply IsNot Nothing Then WriteUsbReply(oStream, aucReply)
        Loop
    End Sub

    Private Shared Function ReadLine(ByVal oStream As NetworkStream) As String
        Dim oLine As New Text.StringBuilder
        Do
            Dim iByte As Integer = oStream.ReadByte()
            If iByte < 0 OrElse iByte = 10 Then Return oLine.ToString()
            oLine.Append(ChrW(iByte))
        Loop
    End Function

    Private Shared Function ReadPacket(ByVal oStream As NetworkStream) As Byte()
        Dim iLength As Integer = oStream.ReadByte()
        If iLength < 3 Then Return Nothing
        Dim aucPacket(iLength - 1) As Byte
        Dim iRead As Integer = 0
        Do While iRead < iLength
            Dim iCount As Integer = oStream.Read(aucPacket, iRead, iLength - iRead)
            If iCount <= 0 Then Return Nothing
            iRead += iCount
        Loop
        Return aucPacket
    End Function

    ''' <summary>Sends the reply in 64-byte packets: type, sequence (FF on the last), length, payload.</summary>
    Private Shared Sub WriteUsbReply(ByVal oStream As NetworkStream, ByVal aucReply As Byte())
        Dim iOffset As Integer = 0
        Do
            Dim iCount As Integer = Math.Min(USB_PAYLOAD, aucReply.Length - iOffset)
            Dim bLast As Boolean = iOffset + iCount >= aucReply.Length
            Dim aucPacket(iCount + 3) As Byte
            aucPacket(0) = CByte(iCount + 3)
            aucPacket(1) = USB_TYPE
            aucPacket(2) = If(bLast, SEQ_FINAL, CByte(iOffset \ USB_PAYLOAD))
            aucPacket(3) = CByte(iCount)
            Array.Copy(aucReply, iOffset, aucPacket, 4, iCount)
            oStream.Write(aucPacket, 0, aucPacket.Length)
            iOffset += iCount
            If bLast Then Exit Do
        Loop
    End Sub

    Private Sub Notify(ByVal oStream As NetworkStream, ByVal sLine As String)
        Dim aucLine As Byte() = Text.Encoding.ASCII.GetBytes(sLine & vbLf)
        Try
            oStream.Write(aucLine, 0, aucLine.Length)
        Catch ex As IOException
            _lstControl.Remove(oStream)
        End Try
    End Sub

    Private Sub OnDetached(ByVal oDrive As Drive)
        If Not oDrive.IsUsb Then Return
        SyncLock _lstControl
            For Each oStream As NetworkStream In _lstControl.ToList()
                Notify(oStream, "DETACH " & _dictAttachId(oDrive))
            Next
            For Each oClient As TcpClient In _dictPipes(oDrive)
                oClient.Close()
            Next
            _dictPipes(oDrive).Clear()
            _dictAttachId(oDrive) = NewAttachId(oDrive)
        End SyncLock
    End Sub

    Private Sub OnAttached(ByVal oDrive As Drive)
        If Not oDrive.IsUsb Then Return
        SyncLock _lstControl
            For Each oStream As NetworkStream In _lstControl.ToList()
                Notify(oStream, "ATTACH " & _dictAttachId(oDrive) & " " & oDrive.Location)
            Next
        End SyncLock
    End Sub
#End Region

#Region "Ethernet"
    Private Sub ServeEthernet(ByVal oUdp As UdpClient, ByVal oDrive As Drive)
        Do Until _bStopped
            Dim oRemote As New IPEndPoint(IPAddress.Any, 0)
            Dim aucRequest As Byte() = ReceiveUdp(oUdp, oRemote)
            If aucRequest Is Nothing Then Continue Do
            If aucRequest.Length = 39 AndAlso aucRequest(0) = Form_SearchProgress.SEARCH_REQUEST Then
                AnswerSearch(oDrive, aucRequest, oRemote)
                Continue Do
            End If
            If aucRequest.Length <= 39 Then Continue Do
            Dim aucFrame(aucRequest.Length - 39 + 3) As Byte
            Array.Copy(aucRequest, 39, aucFrame, 4, aucRequest.Length - 39)
            Dim aucReply As Byte() = oDrive.Handle(aucFrame)
            If aucReply Is Nothing Then Continue Do
            Dim aucPacket(41 + aucReply.Length - 4 - 1) As Byte
            aucPacket(0) = &HD7
            aucPacket(37) = aucRequest(35)
            aucPacket(38) = aucRequest(36)
            Array.Copy(aucReply, 4, aucPacket, 41, aucReply.Length - 4)
            oUdp.Send(aucPacket, aucPacket.Length, oRemote)
        Loop
    End Sub

    ''' <summary>
    ''' The next datagram, or Nothing after an error that a peer's ICMP answer leaves on the socket
    ''' (a program that already closed its port), which is not the drive's concern.
    ''' </summary>
    Private Function ReceiveUdp(ByVal oUdp As UdpClient, ByRef oRemote As IPEndPoint) As Byte()
        Try
            Return oUdp.Receive(oRemote)
        Catch ex As SocketException When Not _bStopped
            Return Nothing
        End Try
    End Function

    ''' <summary>A broadcast search reaches every Ethernet drive; each answers from its own address.</summary>
    Private Sub ServeBroadcast(ByVal oUdp As UdpClient)
        Do Until _bStopped
            Dim oRemote As New IPEndPoint(IPAddress.Any, 0)
            Dim aucRequest As Byte() = ReceiveUdp(oUdp, oRemote)
            If aucRequest Is Nothing OrElse aucRequest.Length <> 39 OrElse aucRequest(0) <> Form_SearchProgress.SEARCH_REQUEST Then Continue Do
            For Each oDrive As Drive In Drives.Where(Function(d) Not d.IsUsb)
                AnswerSearch(oDrive, aucRequest, oRemote)
            Next
        Loop
    End Sub

    ''' <summary>The search answer of Form_SearchProgress: host, MAC, IP, mask, gateway, model code.</summary>
    Private Sub AnswerSearch(ByVal oDrive As Drive, ByVal aucRequest As Byte(), ByVal oRemote As IPEndPoint)
        If Not oDrive.Plugged OrElse oDrive.Restarting Then Return
        Dim aucInfo As Byte() = Text.Encoding.ASCII.GetBytes(String.Join(",", oDrive.HostName, oDrive.MacAddr, oDrive.IpAddr, oDrive.SubnetMask, oDrive.DefaultGateway, oDrive.MachineCode.ToString("X4")))
        Dim aucPacket(41 + aucInfo.Length - 1) As Byte
        aucPacket(0) = Form_SearchProgress.SEARCH_ANSWER
        aucPacket(37) = aucRequest(35)
        aucPacket(38) = aucRequest(36)
        Array.Copy(aucInfo, 0, aucPacket, 41, aucInfo.Length)
        Console.WriteLine("[" & oDrive.Name & "] search -> answered")
        _dictUdp(oDrive).Send(aucPacket, aucPacket.Length, oRemote)
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        _bStopped = True
        If _oListener IsNot Nothing Then _oListener.Stop()
        SyncLock _lstControl
            For Each oStream As NetworkStream In _lstControl
                oStream.Close()
            Next
            For Each lstPipes As List(Of TcpClient) In _dictPipes.Values
                lstPipes.ForEach(Sub(c) c.Close())
            Next
        End SyncLock
        _lstUdp.ForEach(Sub(u) u.Close())
    End Sub

End Class
