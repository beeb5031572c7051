Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Searches the drives on the adapter's network, from the adapter's address on UDP port 5001:
''' by broadcast on the adapter's subnet, or by unicast to every address of the search range. It
''' waits the adapter's Timeout, shows its progress, and ends with OK when the search has run (also
''' with no drive found) or Cancel when it is stopped. VfdInformation then holds one Class_Ethernet
''' per answering drive, sorted.
''' </summary>
Public Class Form_SearchProgress

    Private Const REMOTE_UDP_PORT As Integer = 5001
    ''' <summary>Search request: Class_Ethernet's 39-byte header with the search type in byte 0.</summary>
    Public Const SEARCH_REQUEST As Byte = &H53
    ''' <summary>Search answer: a 41-byte header, then "host,MAC,IP,mask,gateway,model code (hex)".</summary>
    Public Const SEARCH_ANSWER As Byte = &HD3

    Public Property EthernetAdapter As New Class_EthernetAdapter
    Public Property VfdInformation As New ArrayList

    Private _oUdp As UdpClient
    Private _dtStart As Date
    Private _usSeqNo As UShort

    Public Sub New(ByVal sCaption As String, ByVal stLangData As LanguageData_t)
        InitializeComponent()
        Text = sCaption
        SetControlLanguage(Controls, stLangData.astSearchNodeDialog)
    End Sub

    Private Sub Form_SearchProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        VfdInformation = New ArrayList
        _oUdp = New UdpClient(New IPEndPoint(IPAddress.Parse(EthernetAdapter.IpAddr), 0)) With {.EnableBroadcast = True}
        _usSeqNo = CUShort(Environment.TickCount And &HFFFF)

        Dim aucRequest(38) As Byte
        aucRequest(0) = SEARCH_REQUEST
        aucRequest(35) = CByte(_usSeqNo And &HFF)
        aucRequest(36) = CByte(_usSeqNo >> 8)
        If EthernetAdapter.SearchType = Class_EthernetAdapter.EthernetSearchType_e.Broadcast Then
            Dim ulBroadcast As UInteger = IpAddrValue(EthernetAdapter.IpAddr) Or Not IpAddrValue(EthernetAdapter.SubnetMask)
            _oUdp.Send(aucRequest, aucRequest.Length, IpAddrString(ulBroadcast), REMOTE_UDP_PORT)
        Else
            For ulAddr As UInteger = IpAddrValue(EthernetAdapter.SearchIpAddr1) To IpAddrValue(EthernetAdapter.SearchIpAddr2)
                _oUdp.Send(aucRequest, aucRequest.Length, IpAddrString(ulAddr), REMOTE_UDP_PORT)
            Next
        End If

        ProgressBar_Search.Maximum = Math.Max(1, CInt(EthernetAdapter.Timeout)) * 10
        _dtStart = Now
        Timer_Search.Start()
    End Sub

    ''' <summary>Takes the answers that arrived and ends the search when the timeout is over.</summary>
    Private Sub Timer_Search_Tick(sender As Object, e As EventArgs) Handles Timer_Search.Tick
        Do While _oUdp.Available > 0
            Dim oFrom As New IPEndPoint(IPAddress.Any, 0)
            AddAnswer(_oUdp.Receive(oFrom))
        Loop

        Dim iElapsed As Integer = CInt((Now - _dtStart).TotalMilliseconds / 100)
        ProgressBar_Search.Value = Math.Min(iElapsed, ProgressBar_Search.Maximum)
        If iElapsed >= ProgressBar_Search.Maximum Then
            Timer_Search.Stop()
            _oUdp.Close()
            For Each oDrive As Class_Ethernet In VfdInformation
                oDrive.IpAddrDuplicate = VfdInformation.Cast(Of Class_Ethernet)().Count(Function(o) o.IpAddr = oDrive.IpAddr) > 1
            Next
            VfdInformation.Sort()
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub AddAnswer(ByVal aucAnswer As Byte())
        If aucAnswer.Length <= 41 OrElse aucAnswer(0) <> SEARCH_ANSWER OrElse aucAnswer(37) + aucAnswer(38) * 256 <> _usSeqNo Then
            Return
        End If
        Dim asField As String() = System.Text.Encoding.ASCII.GetString(aucAnswer, 41, aucAnswer.Length - 41).Split(","c)
        If asField.Length < 6 Then Return
        VfdInformation.Add(New Class_Ethernet With {
            .LocalMacAddr = EthernetAdapter.MacAddr,
            .LocalIpAddr = EthernetAdapter.IpAddr,
            .LocalSubNetMask = EthernetAdapter.SubnetMask,
            .HostName = asField(0),
            .MacAddr = asField(1),
            .IpAddr = asField(2),
            .SubNetMask = asField(3),
            .DefaultGateway = asField(4),
            .ModelCode = Convert.ToUInt32(asField(5), 16),
            .IsCommunicationEnable = IpAddrCheck(EthernetAdapter.IpAddr, asField(2), EthernetAdapter.SubnetMask),
            .Timeout = CUShort(EthernetAdapter.Timeout * 1000)})
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Timer_Search.Stop()
        If _oUdp IsNot Nothing Then _oUdp.Close()
        DialogResult = DialogResult.Cancel
    End Sub

End Class
