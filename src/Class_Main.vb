Imports System.IO

''' <summary>
''' The start of the program: loads the language file, the installer mode from the command line
''' and the model-name table, then runs the main window.
''' </summary>
Public Module Class_Main

    Public Const LANGUAGE_FOLDER As String = "Language"
    Public Const DEFAULT_LANGUAGE_FILE As String = "English.ini"
    Public Const MODEL_NAME_FILE As String = "VfdModelName.ini"

    Public gastLanguageData As LanguageData_t
    Public geInstallerMode As Class_VfdInfo.ApplicationMode_e = Class_VfdInfo.ApplicationMode_e.NormalMode
    Public gastVfdModelName As Class_Communication.VfdModelNameData_t()

    <STAThread()>
    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim sAppFolder As String = AppDomain.CurrentDomain.BaseDirectory
        LoadLanguage(sAppFolder)
        geInstallerMode = GetInstallerMode(args)
        gastVfdModelName = LoadVfdModelName(Path.Combine(sAppFolder, MODEL_NAME_FILE))

        Application.Run(My.Forms.Form_Main)
    End Sub

    ''' <summary>
    ''' Loads the language file stored by the language dialog, or English when none is stored or
    ''' the stored file is gone.
    ''' </summary>
    Public Sub LoadLanguage(ByVal sAppFolder As String)
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        Dim sFileName As String = Convert.ToString(cRegistry.GetRegistryData("Software\MELVIRIX\VFD Firmware Update Tool2", "LanguageFileName"))
        Dim sFolder As String = Path.Combine(sAppFolder, LANGUAGE_FOLDER)

        If (sFileName.Length = 0) OrElse Not File.Exists(Path.Combine(sFolder, sFileName)) Then
            sFileName = DEFAULT_LANGUAGE_FILE
        End If

        gastLanguageData = New LanguageData_t
        SetMessageLanguage(gastLanguageData, Path.Combine(sFolder, sFileName))
    End Sub

    ''' <summary>
    ''' The mode follows the mode argument; a mode other than NormalMode needs the password
    ''' argument followed by the right word, else NormalMode is used.
    ''' </summary>
    Public Function GetInstallerMode(ByVal args As String()) As Class_VfdInfo.ApplicationMode_e
        Dim eMode As Class_VfdInfo.ApplicationMode_e = Class_VfdInfo.ApplicationMode_e.NormalMode
        Dim bPassword As Boolean = False
        Dim iMode As Integer

        For i As Integer = 0 To args.Length - 2
            If String.Equals(args(i), My.Resources.IDS_ARG_CMD_MODE, StringComparison.OrdinalIgnoreCase) Then
                If Integer.TryParse(args(i + 1), iMode) AndAlso [Enum].IsDefined(GetType(Class_VfdInfo.ApplicationMode_e), iMode) Then
                    eMode = CType(iMode, Class_VfdInfo.ApplicationMode_e)
                End If
            ElseIf String.Equals(args(i), My.Resources.IDS_ARG_CMD_PASSWORD, StringComparison.OrdinalIgnoreCase) Then
                bPassword = String.Equals(args(i + 1), My.Resources.IDS_ARG_DATA_NAGOYA, StringComparison.Ordinal)
            End If
        Next

        If Not bPassword Then
            eMode = Class_VfdInfo.ApplicationMode_e.NormalMode
        End If
        Return eMode
    End Function

    ''' <summary>
    ''' Reads the model-name table: one section an entry with Name, Code and Code2; the other keys
    ''' of the section are the capacity = rated current list. Nothing when the file is missing.
    ''' </summary>
    Public Function LoadVfdModelName(ByVal sFilePath As String) As Class_Communication.VfdModelNameData_t()
        If Not File.Exists(sFilePath) Then
            Return Nothing
        End If

        Dim lstModel As New List(Of Class_Communication.VfdModelNameData_t)
        Using fs As New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
            For Each section As KeyValuePair(Of String, Dictionary(Of String, String)) In ReadIni(fs)
                If Not section.Value.ContainsKey("Name") Then
                    Continue For
                End If

                Dim stModel As New Class_Communication.VfdModelNameData_t
                Dim lstCurrent As New List(Of Class_VfdInfo.IniData_t)
                For Each keyValue As KeyValuePair(Of String, String) In section.Value
                    Select Case keyValue.Key
                        Case "Name"
                            stModel.sName = keyValue.Value
                        Case "Code"
                            stModel.ulCode = Str2Uint32(keyValue.Value)
                        Case "Code2"
                            stModel.ulCode2 = Str2Uint32(keyValue.Value)
                        Case Else
                            lstCurrent.Add(New Class_VfdInfo.IniData_t With {.sKey = keyValue.Key, .sValue = keyValue.Value})
                    End Select
                Next
                stModel.astCurrentList = lstCurrent.ToArray()
                lstModel.Add(stModel)
            Next
        End Using
        Return lstModel.ToArray()
    End Function

End Module
