' STAND-IN for the e-Manual viewer, another program that can't be had here. Started by the
' program's OpenEManual, it records the arguments it gets as one line in EManualViewer.log beside
' itself. "EManualViewer.exe --register" registers it where OpenEManual looks for the viewer
' (HKLM "SOFTWARE\WOW6432Node\MELVIRIX\e-Manual Viewer", value AppMain; Mono keeps it in files).
Imports Microsoft.Win32

Public Module EManualViewer

    Public Function Main(ByVal args As String()) As Integer
        Dim sSelf As String = Reflection.Assembly.GetExecutingAssembly().Location
        If args.Length = 1 AndAlso args(0) = "--register" Then
            Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\WOW6432Node\MELVIRIX\e-Manual Viewer")
                oKey.SetValue("AppMain", sSelf)
            End Using
            Return 0
        End If
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(sSelf), "EManualViewer.log"), String.Join(" ", args) & Environment.NewLine)
        Return 0
    End Function

End Module
