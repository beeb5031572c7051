' Dialog that collects the settings for a network node search, either broadcast or unicast over an
' IPv4 address range, and then starts it. When the form is shown, it copies the settings held in
' the shared Class_EthernetAdapter into the text boxes, deriving a default range from the
' adapter's own address and subnet mask if any search value is empty. Keystroke and text-change
' handlers keep every box numeric and range-checked, copy octets from the start address to the end
' address, and enable Scan only while no text box shows red text. Scan validates a unicast range,
' writes the values back into the same adapter object and opens Form_SearchProgress modally with
' it. On OK, that form's VfdInformation list is kept and this dialog's DialogResult becomes OK.
Option Compare Text

Imports System.Windows.Forms

Public Class Form_SearchNode

#Region "変数"
    ''' <summary>
    ''' Serves as both the input and the output of the dialog: Shown reads the current search
    ''' settings from it, and Scan writes the edited settings back into this same object before
    ''' passing it to the progress form.
    ''' </summary>
    Private _EthernetAdapter As Class_EthernetAdapter = New Class_EthernetAdapter
    ''' <summary>
    ''' Result list; it stays the empty list created here unless a scan's progress dialog returns
    ''' OK, in which case it is replaced by that dialog's list.
    ''' </summary>
    Private _VfdInformation As ArrayList = New ArrayList

    ''' <summary>
    ''' Kept so that Scan can look up localized error texts and hand the same language data to the
    ''' progress form.
    ''' </summary>
    Private _astLanguageData As LanguageData_t
#End Region

#Region "プロパティ"

    Public Property EthernetAdapter() As Class_EthernetAdapter
        Get
            Return _EthernetAdapter
        End Get
        Set(value As Class_EthernetAdapter)
            _EthernetAdapter = value
        End Set
    End Property

    Public Property VfdInformation() As ArrayList
        Get
            Return _VfdInformation
        End Get
        Set(ByVal value As ArrayList)
            _VfdInformation = value
        End Set
    End Property

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' The caption becomes the window title; the search-node section of the language data both
    ''' relabels the controls here and supplies the DialogMessage/DialogCaption keys used by Scan.
    ''' </summary>
    Sub New(ByVal sCaption As String, ByVal stLangData As LanguageData_t)

        ' この呼び出しはデザイナーで必要です。
        Call InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.Text = sCaption

        Me._astLanguageData = stLangData
        Call SetControlLanguage(Me.Controls, stLangData.astSearchNodeSettingDialog)
    End Sub

#End Region

#Region "イベントハンドラ(フォーム)"

    ''' <summary>
    ''' Fills the controls from the adapter on Shown. Setting a radio button's Checked raises its
    ''' CheckedChanged handler, and the text assignments raise TextChanged; TextChanged returns
    ''' early because no box is the active control during this load.
    ''' </summary>
    Private Sub Form_SearchNode_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        With Me._EthernetAdapter
            If .SearchType = Class_EthernetAdapter.EthernetSearchType_e.Broadcast Then
                Me.RadioButton_Broardcast.Checked = True
                Call Me.ChangeControl_IpAddress(False)
            Else
                Me.RadioButton_Unicast.Checked = True
                Call Me.ChangeControl_IpAddress(True)
            End If

            If (.SearchIpAddr1.Length = 0) Or (.SearchIpAddr2.Length = 0) Or (.SearchSubnetMask.Length = 0) Then
                .SearchSubnetMask = .SubnetMask
                Dim lSubnetMask As UInt32 = IpAddrValue(.SearchSubnetMask)
                Dim lMaskSize As Int64

                ' An all-ones mask leaves no host bits, so the range collapses to the adapter's
                ' own address.
                If lSubnetMask = UInt32.MaxValue Then
                    lMaskSize = CType(lSubnetMask Xor UInt32.MaxValue, Int64) - 1
                    .SearchIpAddr1 = .IpAddr
                    .SearchIpAddr2 = .IpAddr
                Else
                    lMaskSize = CType(lSubnetMask Xor UInt32.MaxValue, Int64) - 1
                    .SearchIpAddr1 = IpAddrString((IpAddrValue(.IpAddr) And lSubnetMask) + 1, False)
                    .SearchIpAddr2 = IpAddrString((IpAddrValue(.IpAddr) And lSubnetMask) + lMaskSize, False)
                End If
            End If

            ' -------------------------------
            ' 1個目のIPアドレス
            ' -------------------------------
            Dim lIpAddr32 As UInt32 = IpAddrValue(.SearchIpAddr1)

            ' Each octet is isolated by masking and shifting, for example 0xC0A80101 And
            ' &HFF000000 >> 24 gives 192. Trim is needed because Str prefixes positive numbers
            ' with a space.
            Me.TextBox_IpAddress11.Text = Trim(Str(LimitValue(CType(lIpAddr32 And &HFF000000UI, Int64) >> 24, 0, 255, 192)))
            Me.TextBox_IpAddress12.Text = Trim(Str(LimitValue(CType(lIpAddr32 And &HFF0000, Int64) >> 16, 0, 255, 168)))
            Me.TextBox_IpAddress13.Text = Trim(Str(LimitValue(CType(lIpAddr32 And &HFF00, Int64) >> 8, 0, 255, 1)))
            Me.TextBox_IpAddress14.Text = Trim(Str(LimitValue(CType(lIpAddr32 And &HFF, Int64) >> 0, 0, 255, 1)))

            ' ---------------------
            ' 2個目のIPアドレス
            ' ---------------------
            Dim lIpAddr32e As UInt32 = IpAddrValue(.SearchIpAddr2)

            ' The end address is split into octets the same way; the last argument of each
            ' LimitValue call differs from the start address's set.
            Me.TextBox_IpAddress21.Text = Trim(Str(LimitValue(CType(lIpAddr32e And &HFF000000UI, Int64) >> 24, 0, 255, 255)))
            Me.TextBox_IpAddress22.Text = Trim(Str(LimitValue(CType(lIpAddr32e And &HFF0000, Int64) >> 16, 0, 255, 255)))
            Me.TextBox_IpAddress23.Text = Trim(Str(LimitValue(CType(lIpAddr32e And &HFF00, Int64) >> 8, 0, 255, 255)))
            Me.TextBox_IpAddress24.Text = Trim(Str(LimitValue(CType(lIpAddr32e And &HFF, Int64) >> 0, 0, 255, 0)))

            ' Maskの設定
            Me.TextBox_MaskBit.Text = Trim(Str(LimitValue(GetMaskValue(.SearchSubnetMask), 16, 31, 24)))

            ' Timeout時間
            Me.TextBox_Timeout.Text = Trim(Str(LimitValue(.Timeout, 0, 60, 1)))

            ' リセット待ち時間
            Me.TextBox_Waittime_for_Reset.Text = Trim(Str(LimitValue(.ResetWaitTime, 0, 60, 5)))
        End With

        Exit Sub
    End Sub
#End Region

#Region "イベントハンドラ(グループ)"
    ''' <summary>
    ''' Switching the search type enables the range and mask boxes for unicast and greys them out
    ''' for broadcast.
    ''' </summary>
    Private Sub RadioButton_Broardcast_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Broardcast.CheckedChanged
        Call Me.ChangeControl_IpAddress(False)
        Exit Sub
    End Sub

    Private Sub RadioButton_Unicast_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Unicast.CheckedChanged
        Call Me.ChangeControl_IpAddress(True)
        Exit Sub
    End Sub
#End Region

#Region "イベントハンドラ(テキストボックス)"
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
         TextBox_IpAddress11.KeyPress,
         TextBox_IpAddress12.KeyPress,
         TextBox_IpAddress13.KeyPress,
         TextBox_IpAddress14.KeyPress,
         TextBox_IpAddress21.KeyPress,
         TextBox_IpAddress22.KeyPress,
         TextBox_IpAddress23.KeyPress,
         TextBox_IpAddress24.KeyPress,
         TextBox_MaskBit.KeyPress,
         TextBox_Timeout.KeyPress,
         TextBox_Waittime_for_Reset.KeyPress

        ' Only digit keys and backspace reach the box; every other key press is swallowed by
        ' marking it handled.
        If Not ((("0"c <= e.KeyChar) And (e.KeyChar <= "9"c) Or (e.KeyChar = vbBack))) Then
            ' 数字とバックスペース以外は無効にする
            e.Handled = True
        End If

        Exit Sub
    End Sub

    ' *************************************
    ' テキストボックスの入力制限
    ' *************************************
    Private Sub TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
         TextBox_IpAddress11.TextChanged,
         TextBox_IpAddress12.TextChanged,
         TextBox_IpAddress13.TextChanged,
         TextBox_IpAddress14.TextChanged,
         TextBox_IpAddress21.TextChanged,
         TextBox_IpAddress22.TextChanged,
         TextBox_IpAddress23.TextChanged,
         TextBox_IpAddress24.TextChanged,
         TextBox_MaskBit.TextChanged,
         TextBox_Timeout.TextChanged,
         TextBox_Waittime_for_Reset.TextChanged

        Dim Min As Integer
        Dim Max As Integer

        ' Shared validator for all eleven boxes. It only reacts to edits in the focused box, so
        ' the values this method copies into other boxes, and the values set during load, do not
        ' start another round of checks.
        With DirectCast(sender, TextBox)

            ' 同じコントロール状態か?

            If Me.ActiveControl IsNot DirectCast(sender, TextBox) Then
                Exit Sub
            End If
            ' 入力できるための、文字列長より大きいか

            If .Text.Length <= 0 Then
                ' An emptied box becomes "0". That assignment raises TextChanged again while the
                ' box is still active, and the nested call performs the range check on "0".
                .Text = "0"
                Exit Sub
            End If

            ' Allowed ranges: timeout and reset wait 0 to 60, mask prefix 16 to 31, every address
            ' octet 0 to 255.
            Select Case .Name
                Case "TextBox_Timeout",
                    "TextBox_Waittime_for_Reset"
                    Min = 0
                    Max = 60
                Case "TextBox_MaskBit"
                    Min = 16
                    Max = 31
                Case Else
                    Min = 0
                    Max = 255
            End Select

            ' The first two octets of the end address always follow the start address. The third
            ' follows it only when the prefix is 24 or more, in which case it is also locked; with
            ' prefix 16 to 23 the user may edit it.
            Select Case .Name
                Case "TextBox_IpAddress11"
                    Me.TextBox_IpAddress21.Text = Me.TextBox_IpAddress11.Text

                Case "TextBox_IpAddress12"
                    Me.TextBox_IpAddress22.Text = Me.TextBox_IpAddress12.Text

                Case "TextBox_IpAddress13"
                    If CInt(Me.TextBox_MaskBit.Text) >= 24 Then
                        Me.TextBox_IpAddress23.Text = Me.TextBox_IpAddress13.Text
                    End If

                Case "TextBox_MaskBit"
                    If CInt(.Text) >= 24 Then
                        Me.TextBox_IpAddress23.ReadOnly = True
                        Me.TextBox_IpAddress23.Text = Me.TextBox_IpAddress13.Text
                    Else
                        Me.TextBox_IpAddress23.ReadOnly = False
                    End If
            End Select

            ' Out-of-range text turns red and disables Scan at once. The colour is the only record
            ' of a bad box, and the check below relies on it.
            If Convert.ToUInt16(.Text) < Min Or Max < Convert.ToUInt16(.Text) Then
                .ForeColor = Color.Red
                Me.Button_Scan.Enabled = False
                Exit Sub
            Else
                .ForeColor = Color.Black
            End If


            Dim Result As Boolean = True

            ' Scan is re-enabled only after no TextBox anywhere on the form still has red text, so
            ' fixing one box does not hide an error in another.
            For Each buffer As Control In GetAllControls(Me)
                If buffer.GetType Is GetType(TextBox) AndAlso buffer.ForeColor = Color.Red Then
                    Result = False
                    Exit For
                End If
            Next
            If Result = True Then
                Me.Button_Scan.Enabled = True
            End If
        End With

    End Sub
#End Region

#Region "イベントハンドラ(ボタン)"

    Private Sub Button_Scan_Click(sender As System.Object, e As System.EventArgs) Handles Button_Scan.Click

        ' Addresses are rebuilt from the four octet boxes; in broadcast mode these disabled boxes
        ' still hold their loaded values and are stored as such.
        Dim lIpAddr1_32 As UInt32 = IpAddrValue(Me.TextBox_IpAddress11.Text & "." & Me.TextBox_IpAddress12.Text & "." & Me.TextBox_IpAddress13.Text & "." & Me.TextBox_IpAddress14.Text)
        Dim lIpAddr2_32 As UInt32 = IpAddrValue(Me.TextBox_IpAddress21.Text & "." & Me.TextBox_IpAddress22.Text & "." & Me.TextBox_IpAddress23.Text & "." & Me.TextBox_IpAddress24.Text)
        ' The prefix length from the mask box is turned into a dotted mask and then into a 32-bit
        ' value.
        Dim lSubnetMask_32 As UInt32 = IpAddrValue(GetMaskString(Convert.ToInt32(TextBox_MaskBit.Text)))
        Dim lSubnetMask_Size As Int32


        ' ----------------------------------------------
        ' ユニキャスト指定の場合、SubnetMaskを送信.
        ' ----------------------------------------------
        If Me.RadioButton_Unicast.Checked = True Then
            ' SubnetMask 16～31bit
            If (CUInt(TextBox_MaskBit.Text) < 16) Or (CUInt(TextBox_MaskBit.Text) > 31) Then

                ' Maskの値がおかしい
                Using New Class_MsgBox(Me)
                    MessageBox.Show(GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogMessage_01", ""),
                        GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogCaption_01", ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Using
                ' Every validation failure jumps to SkipScan, so the adapter keeps its previous
                ' settings and no scan starts.
                GoTo SkipScan
            End If

            Dim IpAddr1 As String = TextBox_IpAddress11.Text & "." & TextBox_IpAddress12.Text & "." & TextBox_IpAddress13.Text & "." & TextBox_IpAddress14.Text
            Dim IpAddr2 As String = TextBox_IpAddress21.Text & "." & TextBox_IpAddress22.Text & "." & TextBox_IpAddress23.Text & "." & TextBox_IpAddress24.Text

            Dim SubnetMask As String = GetMaskString(CInt(TextBox_MaskBit.Text))

            If IpAddrCheck(IpAddr1, IpAddr2, SubnetMask) = False Then
                Using New Class_MsgBox(Me)
                    MessageBox.Show(GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogMessage_02", ""),
                        GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogCaption_02", ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Using
                GoTo SkipScan
            End If
        End If

        ' ----------------------------------------------
        ' ユニキャスト＆大小関係をチェック.
        ' ----------------------------------------------
        If Me.RadioButton_Unicast.Checked = True Then
            ' 大小チェック
            If lIpAddr1_32 > lIpAddr2_32 Then
                ' Start and end are swapped if typed in reverse order, so the range below is
                ' measured from the lower address.
                Dim lBuffer As UInt32 = lIpAddr1_32
                lIpAddr1_32 = lIpAddr2_32
                lIpAddr2_32 = lBuffer
            End If
            ' 範囲のチェック
            lSubnetMask_Size = CType((lIpAddr2_32 And (lSubnetMask_32 Xor UInt32.MaxValue)) - (lIpAddr1_32 And (lSubnetMask_32 Xor UInt32.MaxValue)), Int64) + 1
            If lSubnetMask_Size > 512 Then
                Using New Class_MsgBox(Me)
                    MessageBox.Show(GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogMessage_03", ""),
                        GetIniValue(_astLanguageData.astSearchNodeSettingDialog, "DialogCaption_03", ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Using
                GoTo SkipScan
            End If
        End If

        ' ----------------------------------------
        ' パラメータを設定
        ' ----------------------------------------
        With Me._EthernetAdapter
            ' Only reached after every check has passed; the values written here are what the
            ' progress form and the next opening of this dialog will see.
            If Me.RadioButton_Broardcast.Checked = True Then
                .SearchType = Class_EthernetAdapter.EthernetSearchType_e.Broadcast
            Else
                .SearchType = Class_EthernetAdapter.EthernetSearchType_e.Unicast
            End If

            .Timeout = LimitValue(Integer.Parse(Me.TextBox_Timeout.Text), 0, 60, 1)
            .ResetWaitTime = LimitValue(Integer.Parse(Me.TextBox_Waittime_for_Reset.Text), 0, 60, 5)
            .SearchIpAddr1 = IpAddrString(lIpAddr1_32, False)
            .SearchIpAddr2 = IpAddrString(lIpAddr2_32, False)
            .SearchSubnetMask = IpAddrString(lSubnetMask_32, False)
        End With
        ' ----------------------------------------------------------
        ' SearchProgressを表示する
        ' ----------------------------------------------------------
        Dim ProgressForm As New Form_SearchProgress(Me.Text, Me._astLanguageData)
        ' The progress form receives this same adapter object, including the settings just written
        ' into it.
        ProgressForm.EthernetAdapter = Me._EthernetAdapter
        ' Setting DialogResult on a form shown with ShowDialog closes it, so a successful scan
        ' also closes this dialog with OK.
        If ProgressForm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me._VfdInformation = ProgressForm.VfdInformation
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        ProgressForm.Dispose()
        ProgressForm = Nothing
SkipScan:
        Exit Sub
    End Sub
#End Region

#Region "メソッド"
    ' --------------------------------------------
    ' IPアドレス関連テキストボックスを切り替える.
    ' --------------------------------------------
    Private Sub ChangeControl_IpAddress(ByVal bEnabled As Boolean)

        ' Enables or disables every range input, together with its separator labels and the mask
        ' box, in one step.
        Me.TextBox_IpAddress11.Enabled = bEnabled
        Me.TextBox_IpAddress12.Enabled = bEnabled

        Me.TextBox_IpAddress13.Enabled = bEnabled
        Me.TextBox_IpAddress14.Enabled = bEnabled
        Me.Label_IpDot11.Enabled = bEnabled
        Me.Label_IpDot12.Enabled = bEnabled
        Me.Label_IpDot13.Enabled = bEnabled
        Me.Label_Hyphen.Enabled = bEnabled

        Me.TextBox_IpAddress21.Enabled = bEnabled
        Me.TextBox_IpAddress22.Enabled = bEnabled
        Me.TextBox_IpAddress23.Enabled = bEnabled
        Me.TextBox_IpAddress24.Enabled = bEnabled
        Me.Label_IpDot21.Enabled = bEnabled
        Me.Label_IpDot22.Enabled = bEnabled
        Me.Label_IpDot23.Enabled = bEnabled
        Me.Label_Slash.Enabled = bEnabled
        Me.TextBox_MaskBit.Enabled = bEnabled

        Exit Sub
    End Sub
#End Region

    ''' <summary>
    ''' F1 opens the manual at the "NetworkScan" topic and marks the key as handled.
    ''' </summary>
    Private Sub Form_SearchNode_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            OpenEManual("NetworkScan")
            e.Handled = True
        End If
    End Sub
End Class
