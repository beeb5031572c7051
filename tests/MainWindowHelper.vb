Imports System.Reflection

''' <summary>
''' Opens Form_Main as Class_Main does, runs its private event handlers as the controls would, and
''' answers the dialogs they show.
''' </summary>
Public Module MainWindowHelper

    Public Const REG_KEY As String = "Software\MELVIRIX\VFD Firmware Update Tool2"

    Public Function NewMainWindow(Optional ByVal eMode As Class_VfdInfo.ApplicationMode_e = Class_VfdInfo.ApplicationMode_e.NormalMode) As Form_Main
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        cRegistry.SetRegistryData(REG_KEY, "SplashScreen", 0UI)
        cRegistry.SetRegistryData(REG_KEY, "InterfaceType", 0UI)
        Class_Main.LoadLanguage(AppDomain.CurrentDomain.BaseDirectory)
        Class_Main.geInstallerMode = eMode
        Class_Main.gastVfdModelName = Class_Main.LoadVfdModelName(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Class_Main.MODEL_NAME_FILE))
        Return VFD_Update_Tool2.My.MyProject.Forms.Form_Main
    End Function

    ''' <summary>Runs a handler of the form, e.g. Btn_ReadVfdFile_Click.</summary>
    Public Sub RunHandler(ByVal oForm As Form, ByVal sHandler As String, Optional ByVal oArgs As EventArgs = Nothing)
        oForm.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, {Nothing, If(oArgs, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Hands every window that opens while it lives (a modal dialog too) to fnOnShown, once.
    ''' </summary>
    Public Class DialogWatcher
        Implements IDisposable

        Private ReadOnly _oTimer As New Timer With {.Interval = 100}
        Private ReadOnly _lstSeen As New List(Of Form)

        Public Sub New(ByVal fnOnShown As Action(Of Form))
            _lstSeen.AddRange(Application.OpenForms.Cast(Of Form)())
            AddHandler _oTimer.Tick, Sub()
                                         For Each oDialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                             If _lstSeen.Contains(oDialog) OrElse Not oDialog.Visible Then Continue For
                                             _lstSeen.Add(oDialog)
                                             fnOnShown(oDialog)
                                         Next
                                     End Sub
            _oTimer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _oTimer.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Answers every message box shown while it lives with eAnswer, and keeps their texts.
    ''' </summary>
    Public Class MessageBoxAnswer
        Implements IDisposable

        Public ReadOnly Property Messages As New List(Of String)
        Private ReadOnly _eAnswer As DialogResult
        Private ReadOnly _oWatcher As DialogWatcher

        Public Sub New(ByVal eAnswer As DialogResult)
            _eAnswer = eAnswer
            _oWatcher = New DialogWatcher(AddressOf Answer)
        End Sub

        Private Sub Answer(ByVal oBox As Form)
            Dim oField As FieldInfo = oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If oField Is Nothing Then Return
            Messages.Add(CStr(oField.GetValue(oBox)))
            oBox.DialogResult = _eAnswer
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _oWatcher.Dispose()
        End Sub
    End Class

End Module
