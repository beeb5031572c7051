Imports System.Reflection

''' <summary>
''' Opens Form_Main as Class_Main does, runs its private event handlers as the controls would, and
''' answers the message boxes they show.
''' </summary>
Public Module MainWindowHelper

    Public Const REG_KEY As String = "Software\MELVIRIX\VFD Firmware Update Tool2"

    Public Function NewMainWindow(Optional ByVal eMode As Class_VfdInfo.ApplicationMode_e = Class_VfdInfo.ApplicationMode_e.NormalMode) As Form_Main
        Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
        cRegistry.SetRegistryData(REG_KEY, "SplashScreen", 0UI)
        Class_Main.LoadLanguage(AppDomain.CurrentDomain.BaseDirectory)
        Class_Main.geInstallerMode = eMode
        Return New Form_Main
    End Function

    ''' <summary>Runs a handler of the form, e.g. Btn_ReadVfdFile_Click.</summary>
    Public Sub RunHandler(ByVal oForm As Form, ByVal sHandler As String)
        oForm.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Answers every message box shown while it lives with eAnswer, and keeps their texts.
    ''' </summary>
    Public Class MessageBoxAnswer
        Implements IDisposable

        Public ReadOnly Property Messages As New List(Of String)
        Private ReadOnly _oTimer As New Timer With {.Interval = 100}

        Public Sub New(ByVal eAnswer As DialogResult)
            AddHandler _oTimer.Tick, Sub()
                                         For Each oBox As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                             If oBox.GetType().Name <> "MessageBoxForm" Then Continue For
                                             Dim oField As FieldInfo = oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                             Messages.Add(CStr(oField.GetValue(oBox)))
                                             oBox.DialogResult = eAnswer
                                         Next
                                     End Sub
            _oTimer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _oTimer.Dispose()
        End Sub
    End Class

End Module
