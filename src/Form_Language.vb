' A dialog lists the language files found anywhere under the application's language folder, each
' shown by the name it declares in its ini data, and keeps the chosen file's path relative to that
' folder. The constructor scans the folder, asks GetLanguageName for each file's name and binds
' the name-to-path pairs to the combo box. OK stores the combo's selection in LanguageFileName,
' and Cancel puts the combo back to that stored value.
Option Compare Text

Imports System.IO

Public Class Form_Language
    Dim _LanguageFileFolder As String
    Public ReadOnly Property LanguageFileFolder As String
        Get
            Return _LanguageFileFolder
        End Get
    End Property

    Dim _LanguageFileName As String
    Public ReadOnly Property LanguageFileName As String
        Get
            Return _LanguageFileName
        End Get
    End Property

    Public Sub New(ByVal sCaption As String, ByVal stLangData As Library.LanguageData_t)
        InitializeComponent()
        Text = sCaption

        ' Names are kept relative to the language folder, as LoadLanguage combines them with it.
        _LanguageFileFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, LANGUAGE_FOLDER)
        ' This assumes the current path starts with the folder plus one separator: for the folder
        ' "C:\App\Lang" (11 characters), "C:\App\Lang\en.ini" gives "en.ini".
        _LanguageFileName = stLangData.sLanguageFilePath.Substring(_LanguageFileFolder.Length + 1)

        ComboBox1.Items.Clear()
        ' The combo shows each dictionary key (the language name) and returns its value (the
        ' relative path).
        ComboBox1.DisplayMember = "Key"
        ComboBox1.ValueMember = "Value"

        '列出資料夾下所有檔案
        Dim sLanguageName As String = String.Empty
        Dim dictLanguages As New Dictionary(Of String, String)

        For Each sFilename As String In Directory.EnumerateFiles(_LanguageFileFolder, "*", SearchOption.AllDirectories)
            If GetLanguageName(sFilename, sLanguageName) Then
                ' A later file declaring the same name replaces the earlier one. A file in a
                ' subfolder keeps its subfolder.
                dictLanguages(sLanguageName) = sFilename.Substring(_LanguageFileFolder.Length + 1)
            End If
        Next


        ComboBox1.DataSource = New BindingSource(dictLanguages, Nothing)
        ' Selects the entry whose relative path equals the current file name.
        ComboBox1.SelectedValue = _LanguageFileName
    End Sub

    ''' <summary>
    ''' Returns True with the value of the first NAME key in a LANGUAGE section, so files without
    ''' one are left out of the list.
    ''' </summary>
    Private Function GetLanguageName(ByVal sFilename As String, ByRef sLanguageName As String) As Boolean
        sLanguageName = ""
        Using fsRead As New FileStream(sFilename, FileMode.Open, FileAccess.Read)
            For Each keyValue As KeyValuePair(Of String, Dictionary(Of String, String)) In Library.ReadIni(fsRead)
                For Each kvpCmd As KeyValuePair(Of String, String) In keyValue.Value
                    If (UCase(keyValue.Key) = "LANGUAGE") And (UCase(kvpCmd.Key) = "NAME") Then
                        sLanguageName = kvpCmd.Value
                        Return True
                    End If
                Next
            Next
        End Using
        Return False
    End Function

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' With no selection, the stored name stays as it was.
        If ComboBox1.SelectedValue IsNot Nothing Then
            _LanguageFileName = ComboBox1.SelectedValue.ToString
        End If
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        ComboBox1.SelectedValue = _LanguageFileName
    End Sub

    Private Sub Form_Language_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            Library.OpenEManual("SelectLanguage")
            e.Handled = True
        End If

    End Sub


End Class
