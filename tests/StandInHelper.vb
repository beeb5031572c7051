Imports System.Threading

''' <summary>
''' Starts the drive stand-in in this process with drives made from its sample settings files,
''' and waits for the program while its messages are handled.
''' </summary>
Public Module StandInHelper

    Private _iPort As Integer = 15300 + (Process.GetCurrentProcess().Id Mod 500) * 4

    ''' <summary>
    ''' Each drive is a sample name ("usb1", "eth1") with optional "Key=Value" settings after ";",
    ''' e.g. "usb1;Station=3". USB drives are offered on a loopback port of this test's own.
    ''' </summary>
    Public Function NewStandIn(ParamArray asDrives As String()) As DriveStandIn.StandIn
        Environment.SetEnvironmentVariable("VFD_USB_STANDIN", "127.0.0.1:" & Interlocked.Increment(_iPort))
        Dim lstFiles As New List(Of String)
        For Each sDrive As String In asDrives
            Dim asPart As String() = sDrive.Split(";"c)
            Dim lstLines As List(Of String) = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "drive_" & asPart(0) & ".ini")).ToList()
            For Each sSetting As String In asPart.Skip(1)
                Dim sKey As String = sSetting.Split("="c)(0) & "="
                lstLines.RemoveAll(Function(l) l.StartsWith(sKey))
                lstLines.Add(sSetting)
            Next
            Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
            File.WriteAllLines(sFile, lstLines)
            lstFiles.Add(sFile)
        Next
        Dim oStandIn As New DriveStandIn.StandIn(lstFiles)
        oStandIn.Start()
        Return oStandIn
    End Function

    ''' <summary>Handles the window messages until fnDone holds; False after iSeconds.</summary>
    Public Function PumpUntil(ByVal fnDone As Func(Of Boolean), Optional ByVal iSeconds As Integer = 20) As Boolean
        Dim dtEnd As Date = Now.AddSeconds(iSeconds)
        Do Until fnDone()
            If Now > dtEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>A Class_Communication joined to a drive as the program joins it.</summary>
    Public Function NewEthernetComm(ByVal sIpAddr As String) As Class_Communication
        Dim cComm As New Class_Communication With {
            .VfdEthernet = New Class_Ethernet With {.LocalIpAddr = "127.0.0.1", .IpAddr = sIpAddr, .Timeout = 200}}
        cComm.CheckVfdMode(Class_Communication.VfdCommType_e.COMM_TYPE_ETHER)
        Return cComm
    End Function

End Module
