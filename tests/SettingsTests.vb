Imports Microsoft.Win32

''' <summary>
''' Language, About, e-Manual, exit and the settings kept between starts.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' Checks what is kept between starts: the language chosen in Form_Language, the About dialog
    ''' texts, F1 starting the e-Manual viewer with its arguments, and the exit question that saves
    ''' the window state. Most tests open one Form_Main, act through its private handlers, and then
    ''' open a second one to see what the first stored in the registry.
    ''' </summary>
    <Fact>
    Public Sub LanguageChange_TheChosenFileIsLoadedAtTheNextStart()
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        Dim sFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Class_Main.LANGUAGE_FOLDER)
        ' The language dialog is the private field _FormLang of the form, read by reflection.
        Dim dialogOf = Function(oForm As Form_Main) CType(GetType(Form_Main).GetField("_FormLang", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm), Form_Language)
        ' A language file may also lie in a subfolder of the language folder
        Directory.CreateDirectory(Path.Combine(sFolder, "Extra"))
        ' The copy differs only in its Name line, so both entries load the Japanese texts.
        File.WriteAllText(Path.Combine(sFolder, "Extra", "Nihongo.ini"), File.ReadAllText(Path.Combine(sFolder, "Japanese.ini")).Replace("Name=日本語", "Name=Nihongo"))
        Try
            For Each sFile As String In {"Japanese.ini", Path.Combine("Extra", "Nihongo.ini")}
                Using oForm As Form_Main = NewMainWindow()
                    Dim oDialog As Form_Language = dialogOf(oForm)
                    Dim oCombo As ComboBox = CType(oDialog.Controls.Find("ComboBox1", True)(0), ComboBox)
                    ' SelectedValue is the path relative to the language folder, e.g.
                    ' Extra\Nihongo.ini for the subfolder file.
                    oCombo.SelectedValue = sFile
                    RunHandler(oDialog, "Button_OK_Click")
                    Assert.Equal(sFile, oDialog.LanguageFileName)

                    ' What MenuItem_View_Language_Click stores before it restarts the program
                    cRegistry.SetRegistryData(REG_KEY, "LanguageFileName", oDialog.LanguageFileName)
                End Using
                Using oForm As Form_Main = NewMainWindow()
                    ' The next window loads the stored file, as its Code value and menu texts
                    ' show.
                    Assert.Equal("ja", GetIniValue(Class_Main.gastLanguageData.astLanguage, "Code"))
                    Assert.Equal("ファイル", oForm.MenuItem_File.Text)
                    Assert.Equal("VFDファイルを開く", oForm.MenuItem_File_Open.Text)
                    Assert.Equal("バージョン情報...", oForm.MenuItem_Help_About.Text)
                    ' The dialog offers every language again, the loaded one chosen
                    Assert.Equal(sFile, dialogOf(oForm).LanguageFileName)
                    ' The list holds three entries while the Extra copy is present.
                    Assert.Equal(3, CType(dialogOf(oForm).Controls.Find("ComboBox1", True)(0), ComboBox).Items.Count)
                End Using
            Next
        Finally
            ' Clears the stored name and deletes the Extra folder even when an assertion fails.
            cRegistry.SetRegistryData(REG_KEY, "LanguageFileName", "")
            Directory.Delete(Path.Combine(sFolder, "Extra"), True)
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsVersionAndTexts()
        Dim asShown As New List(Of String)
        Using oForm As Form_Main = NewMainWindow(),
              oWatcher As New DialogWatcher(Sub(oDialog)
                                                ' The watcher receives the modal About dialog, reads
                                                ' its texts and closes it, so the handler returns.
                                                asShown.Add(oDialog.Controls.Find("Version", True)(0).Text)
                                                asShown.Add(oDialog.Controls.Find("Label1", True)(0).Text)
                                                oDialog.Close()
                                            End Sub)
            RunHandler(oForm, "MenuItem_Help_About_Click")
        End Using
        Assert.Equal({"Version 2.00", "Firmware Update Tool"}, asShown)
    End Sub

    <Fact>
    Public Sub F1_StartsTheViewerWithHandleLanguageAndPage()
        Dim sViewer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EManualViewer.exe")
        Dim sLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EManualViewer.log")
        ' The old log is deleted so that only a log written by this start ends the wait.
        File.Delete(sLog)
        ' The viewer path is registered under AppMain, where the form looks for it when F1 is
        ' pressed.
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\WOW6432Node\MELVIRIX\e-Manual Viewer")
            oKey.SetValue("AppMain", sViewer)
        End Using

        Using oForm As Form_Main = NewMainWindow()
            RunHandler(oForm, "Form_Main_KeyDown", New KeyEventArgs(Keys.F1))
            Dim dtEnd As Date = Now.AddSeconds(20)
            ' The viewer runs as a separate process, so the test polls for its log for up to 20
            ' seconds.
            Do Until File.Exists(sLog) OrElse Now > dtEnd
                Threading.Thread.Sleep(100)
            Loop
            ' The form passes its window handle in hex followed by H, then the language code and
            ' the page ID.
            Assert.Equal($"-H:{oForm.Handle.ToInt32():X}H -L:en -C:ID=main_window", File.ReadAllText(sLog).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub Exit_AsksThenSavesSettingsThatTheNextStartRestores()
        Dim sFirmware As String = Path.GetTempFileName()
        Dim sLog As String = Path.Combine(Path.GetTempPath(), "install_log.csv")
        Dim oForm As Form_Main = NewMainWindow()
        oForm.TBox_Firmware.Text = sFirmware
        oForm.TBox_InstallLog.Text = sLog
        oForm.CheckBox_ClearParameter.Checked = True
        oForm.CheckBox_ClearAlarmHistory.Checked = False
        oForm.CheckBox_UpdateLogFile.Checked = True

        Using New MessageBoxAnswer(DialogResult.Yes)
            RunHandler(oForm, "Interface_Ethernet_Click")
        End Using
        Using New MessageBoxAnswer(DialogResult.No)
            ' Answering No to the exit question keeps the form open.
            oForm.Close()
        End Using
        Assert.False(oForm.IsDisposed)
        Using oAnswer As New MessageBoxAnswer(DialogResult.Yes)
            oForm.Close()
            Assert.Equal({"Exit the Firmware Update Tool?"}, oAnswer.Messages)
        End Using

        Assert.True(oForm.IsDisposed)
        ' My.Forms makes a new Form_Main once the old one is disposed; NewMainWindow is not used
        ' here because it writes InterfaceType 0 and would undo the saved Ethernet choice.
        Using oNext As Form_Main = VFD_Update_Tool2.My.MyProject.Forms.Form_Main
            Assert.Equal(sFirmware, oNext.TBox_Firmware.Text)
            Assert.Equal(sLog, oNext.TBox_InstallLog.Text)
            Assert.True(oNext.CheckBox_ClearParameter.Checked)
            Assert.False(oNext.CheckBox_ClearAlarmHistory.Checked)
            Assert.True(oNext.CheckBox_UpdateLogFile.Checked)
            Assert.True(oNext.MenuItem_Interface_Ether.Checked)
        End Using

        ' With the firmware file deleted, the next start shows an empty path instead of the saved
        ' one.
        File.Delete(sFirmware)
        Using oNext As Form_Main = NewMainWindow()
            Assert.Equal("", oNext.TBox_Firmware.Text)
        End Using
    End Sub

End Class
