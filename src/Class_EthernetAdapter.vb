''' <summary>
''' The network adapter the drives are searched and updated through, with the search settings
''' that are kept with it. Addresses are strings, empty until an adapter is chosen; Timeout and
''' ResetWaitTime are seconds.
''' </summary>
Public Class Class_EthernetAdapter
    Implements IComparable

    Public Enum EthernetSearchType_e
        Broadcast = 0
        Unicast = 1
    End Enum

    Public Property AdapterName As String = ""
    Public Property AdapterDescription As String = ""
    Public Property MacAddr As String = ""
    Public Property IpAddr As String = ""
    Public Property SubnetMask As String = ""
    Public Property SearchIpAddr1 As String = ""
    Public Property SearchIpAddr2 As String = ""
    Public Property SearchSubnetMask As String = ""
    Public Property Timeout As Byte = 1
    Public Property ResetWaitTime As Byte = 5
    Public Property SearchType As EthernetSearchType_e = EthernetSearchType_e.Broadcast

    Public Sub New()
    End Sub

    Public Sub New(ByVal sName As String, ByVal sDescription As String, ByVal sMacAddr As String, ByVal sIpAddr As String, ByVal sSubnetMask As String)
        AdapterName = sName
        AdapterDescription = sDescription
        MacAddr = sMacAddr
        IpAddr = sIpAddr
        SubnetMask = sSubnetMask
    End Sub

    ''' <summary>
    ''' Orders adapters by name, then by address.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim oOther As Class_EthernetAdapter = CType(obj, Class_EthernetAdapter)
        Dim iResult As Integer = String.Compare(AdapterName, oOther.AdapterName, StringComparison.Ordinal)
        If iResult = 0 Then
            iResult = IpAddrValue(IpAddr).CompareTo(IpAddrValue(oOther.IpAddr))
        End If
        Return iResult
    End Function

End Class
