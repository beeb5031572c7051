''' <summary>
''' Searches the drives on the adapter's network and shows the search's progress.
''' </summary>
Public Class Form_SearchProgress

    Public Property EthernetAdapter As New Class_EthernetAdapter
    Public Property VfdInformation As New ArrayList

    Private ReadOnly _astLanguageData As LanguageData_t

    Public Sub New(ByVal sCaption As String, ByVal stLangData As LanguageData_t)
        InitializeComponent()
        Text = sCaption
        _astLanguageData = stLangData
    End Sub

End Class
