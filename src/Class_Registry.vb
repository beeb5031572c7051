Imports Microsoft.Win32

''' <summary>
''' Reads and writes the application's values under one registry root. Under Mono the registry
''' is kept in files, so the same code runs there.
''' </summary>
Public Class Class_Registry

    Public Enum RegTopKeyType
        CurrentUser
        LocalMachine
    End Enum

    Private ReadOnly _TopKey As RegistryKey

    Public Sub New(ByVal eTopKey As RegTopKeyType)
        If eTopKey = RegTopKeyType.LocalMachine Then
            _TopKey = Registry.LocalMachine
        Else
            _TopKey = Registry.CurrentUser
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored value, or Nothing when the key or the value does not exist.
    ''' </summary>
    Public Function GetRegistryData(ByVal sSubKey As String, ByVal sName As String) As Object
        Using oKey As RegistryKey = _TopKey.OpenSubKey(sSubKey, False)
            If oKey Is Nothing Then
                Return Nothing
            End If
            Return oKey.GetValue(sName, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Stores a string as REG_SZ and a UInt32 as REG_DWORD, creating the key when needed.
    ''' </summary>
    Public Sub SetRegistryData(ByVal sSubKey As String, ByVal sName As String, ByVal oValue As Object)
        Using oKey As RegistryKey = _TopKey.CreateSubKey(sSubKey)
            If TypeOf oValue Is UInt32 Then
                oKey.SetValue(sName, BitConverter.ToInt32(BitConverter.GetBytes(CUInt(oValue)), 0), RegistryValueKind.DWord)
            Else
                oKey.SetValue(sName, Convert.ToString(oValue), RegistryValueKind.String)
            End If
        End Using
    End Sub

End Class
