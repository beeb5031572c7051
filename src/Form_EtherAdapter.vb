' Shows the caller's Ethernet adapters in a drop-down and copies the one the user picks into
' EthernetAdapter. The caller assigns AdapterList, which fills the combo box, and can preset
' EthernetAdapter so that Shown preselects it. The combo text "[IP] name (description)" is built
' in two places and must match exactly: in the AdapterList setter and again in the OK handler,
' which finds the chosen adapter by comparing strings. OK with nothing selected changes nothing,
' and FormClosing keeps the dialog open. Option Compare Text makes the = and <> string tests here
' case-insensitive.
Option Compare Text

Public Class Form_EtherAdapter

    ''─────────────────────────────────────────────────────────────────────────
    ''  デバイスパスリスト
    ''      ネットワークアダプタのデバイスパスを格納する.
    ''─────────────────────────────────────────────────────────────────────────
    Private _AdapterList As New ArrayList
    ''' <summary>
    ''' The getter hands out the live list, so changing it through the getter does not refresh the
    ''' combo box; only assigning a new list does.
    ''' </summary>
    Public Property AdapterList As ArrayList
        Get
            Return _AdapterList
        End Get
        Set(value As ArrayList)
            _AdapterList = value
            ComboBox_EthernetAdapter.Items.Clear()
            ' Each element must be a Class_EthernetAdapter, or the cast in For Each throws.
            For Each Adapter As Class_EthernetAdapter In _AdapterList
                Dim sIpAddr As String = Library.IpAddrString(Library.IpAddrValue(Adapter.IpAddr), True)
                ComboBox_EthernetAdapter.Items.Add("[" & sIpAddr & "] " & Adapter.AdapterName & " (" & Adapter.AdapterDescription & ")")
            Next
        End Set
    End Property

    ''─────────────────────────────────────────────────────────────────────────
    ''  選択されたネットワークアダプタ情報
    ''─────────────────────────────────────────────────────────────────────────
    Public Property EthernetAdapter As New Class_EthernetAdapter

    '''─────────────────────────────────────────────────────────────────────────
    ''' <summary>多言語化する時に利用する使われる
    '''  <para>                                                                </para>
    '''─────────────────────────────────────────────────────────────────────────
    Public Sub New(ByVal sCaption As String, ByVal stLangData As LanguageData_t)
        ' このメソッド呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Text = sCaption
        ' Size settings.
        MinimumSize = New Size(519, 134)
        ' Minimum and maximum height are both 134, so the user can resize only the width, between
        ' 519 and 1000.
        MaximumSize = New Size(1000, 134)
        ' These are the defaults when the caller presets nothing; Timeout and ResetWaitTime are
        ' never changed by this dialog afterwards.
        With EthernetAdapter
            .AdapterName = ""
            .AdapterDescription = ""
            .MacAddr = ""
            .SubnetMask = ""
            .IpAddr = ""
            .Timeout = 1
            .ResetWaitTime = 5
        End With

        ComboBox_EthernetAdapter.Items.Clear()

        Dim ControlList As Control.ControlCollection = Controls
        SetControlLanguage(ControlList, stLangData.astEtherAdapterDialog)
    End Sub

    ''' <summary>
    ''' The caller may set EthernetAdapter between New and ShowDialog, so the preselection waits for
    ''' Shown.
    ''' </summary>
    Private Sub Form_EtherAdapter_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' 選択されているAdapterのインデックスセット
        For i As Integer = 0 To _AdapterList.Count - 1
            ' The first adapter whose name matches, ignoring case, is selected; if none matches,
            ' nothing is selected.
            If (EthernetAdapter.AdapterName = CType(_AdapterList.Item(i), Class_EthernetAdapter).AdapterName) Then
                ComboBox_EthernetAdapter.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''─────────────────────────────────────────────────────────────────────────
    ''  機能      : OKボタンが押された場合の処理
    ''  返り値    :
    ''  機能説明  : 選択されたネットワークアダプタの情報を保持.
    ''  備考      :
    ''─────────────────────────────────────────────────────────────────────────
    Private Sub Btn_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' With nothing selected EthernetAdapter keeps its values, and FormClosing keeps the dialog
        ' open.
        If ComboBox_EthernetAdapter.SelectedItem Is Nothing Then
            Exit Sub
        End If

        For Each Adapter As Class_EthernetAdapter In _AdapterList
            Dim sIpAddr As String = Library.IpAddrString(Library.IpAddrValue(Adapter.IpAddr), True)
            ' String.CompareTo is not affected by Option Compare Text, but both strings come from
            ' the same adapter fields, so an exact match is expected.
            If (ComboBox_EthernetAdapter.SelectedItem.ToString.CompareTo("[" & sIpAddr & "] " & Adapter.AdapterName & " (" & Adapter.AdapterDescription & ")") = 0) Then
                With EthernetAdapter
                    ' A different IP address clears the stored search range and mask, so they are
                    ' not reused on another subnet.
                    If (.IpAddr <> Adapter.IpAddr) Then
                        .SearchIpAddr1 = ""
                        .SearchIpAddr2 = ""
                        .SearchSubnetMask = ""
                    End If
                    .AdapterName = Adapter.AdapterName
                    .AdapterDescription = Adapter.AdapterDescription
                    .MacAddr = Adapter.MacAddr
                    .IpAddr = Adapter.IpAddr
                    .SubnetMask = Adapter.SubnetMask
                End With
                Exit For
            End If
        Next
    End Sub

    Private Sub Form_EtherAdapter_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' OK with no adapter selected is refused.
        If DialogResult = DialogResult.OK AndAlso ComboBox_EthernetAdapter.SelectedItem Is Nothing Then
            ' Cancelling the close leaves the user in the dialog to pick an adapter or cancel.
            e.Cancel = True
        End If
    End Sub

    Private Sub Form_EtherAdapter_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            OpenEManual("SelectEthernetAdapter")
            e.Handled = True
        End If
    End Sub


End Class
