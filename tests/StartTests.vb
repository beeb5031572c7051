Imports VFD_Update_Tool2.Class_VfdInfo

''' <summary>
''' The start: Class_Main loads the language and the installer mode, and the main window opens.
''' </summary>
Public Class StartTests



    ''' <summary>
    ''' Admin mode comes only from the mode argument with value 2, followed by the password flag and
    ''' the exact password word resource.
    ''' </summary>
    <Fact>
    Public Sub ModeFromArguments_NeedsThePassword()
        Dim sMode As String = VFD_Update_Tool2.My.Resources.IDS_ARG_CMD_MODE
        Dim sPassword As String = VFD_Update_Tool2.My.Resources.IDS_ARG_CMD_PASSWORD
        Dim sWord As String = VFD_Update_Tool2.My.Resources.IDS_ARG_DATA_NAGOYA

        Assert.Equal(ApplicationMode_e.AdminMode, Class_Main.GetInstallerMode({sMode, "2", sPassword, sWord}))
        ' One extra character on the word gives normal mode, so the word must match exactly and
        ' not just by prefix.
        Assert.Equal(ApplicationMode_e.NormalMode, Class_Main.GetInstallerMode({sMode, "2", sPassword, sWord & "x"}))
        Assert.Equal(ApplicationMode_e.NormalMode, Class_Main.GetInstallerMode({sMode, "1"}))
        ' An empty argument array falls back to normal mode instead of failing.
        Assert.Equal(ApplicationMode_e.NormalMode, Class_Main.GetInstallerMode({}))
    End Sub

    <Fact>
    Public Sub Language_EnglishWhenNoneOrAMissingFileIsSet()
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        ' Both an empty stored name and a language file name absent from the base directory must
        ' fall back to English.
        For Each sStored As String In {"", "Gone.ini"}
            cRegistry.SetRegistryData(REG_KEY, "LanguageFileName", sStored)
            ' LoadLanguage reads the registry value written just above, so that write has to come
            ' first.
            Class_Main.LoadLanguage(AppDomain.CurrentDomain.BaseDirectory)
            Assert.Equal("en", GetIniValue(Class_Main.gastLanguageData.astLanguage, "Code"))
        Next
    End Sub

    <Fact>
    Public Sub MainWindow_OpensInEnglishInUsbMode()
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        cRegistry.SetRegistryData(REG_KEY, "LanguageFileName", "")
        ' Both values are written before the form is built; the assertions below expect an empty
        ' language name to give English and interface type 0 to select USB.
        cRegistry.SetRegistryData(REG_KEY, "InterfaceType", 0UI)
        Class_Main.LoadLanguage(AppDomain.CurrentDomain.BaseDirectory)

        Using oForm As New Form_Main
            Assert.Equal("Open VFD file", oForm.MenuItem_File_Open.Text)
            Assert.Equal("Read File", oForm.Button_ReadVfdFile.Text)
            Assert.True(oForm.RBtn_USB.Checked)
            Assert.True(oForm.MenuItem_Interface_USB.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub MainWindow_ReadAndInstallLieInsideTheWindow()
        For Each eMode As ApplicationMode_e In {ApplicationMode_e.NormalMode, ApplicationMode_e.AdminMode}
            Using oForm As Form_Main = NewMainWindow(eMode)
                ' Showing the form and pumping messages lets layout run before any bounds are
                ' measured.
                oForm.Show()
                Application.DoEvents()
                For Each oButton As Button In {oForm.Button_ReadVfdFile, oForm.Button_ExecuteUpdate}
                    ' Going through screen coordinates includes the offsets of every container
                    ' between the button and the form.
                    Dim oBounds As Rectangle = oForm.RectangleToClient(oButton.RectangleToScreen(oButton.ClientRectangle))
                    Assert.True(oForm.ClientRectangle.Contains(oBounds), $"{eMode}: {oButton.Name} at {oBounds} lies outside {oForm.ClientRectangle}")
                Next
            End Using
        Next
    End Sub

End Class
