<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_SearchNode
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_SearchNode))
        Me.GroupBox_SearchAddress = New System.Windows.Forms.GroupBox()
        Me.TextBox_MaskBit = New System.Windows.Forms.TextBox()
        Me.Label_Hyphen = New System.Windows.Forms.Label()
        Me.Label_Slash = New System.Windows.Forms.Label()
        Me.Label_IpDot23 = New System.Windows.Forms.Label()
        Me.Label_IpDot22 = New System.Windows.Forms.Label()
        Me.Label_IpDot21 = New System.Windows.Forms.Label()
        Me.TextBox_IpAddress24 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress23 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress22 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress21 = New System.Windows.Forms.TextBox()
        Me.Label_IpDot13 = New System.Windows.Forms.Label()
        Me.Label_IpDot12 = New System.Windows.Forms.Label()
        Me.Label_IpDot11 = New System.Windows.Forms.Label()
        Me.TextBox_IpAddress14 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress13 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress12 = New System.Windows.Forms.TextBox()
        Me.TextBox_IpAddress11 = New System.Windows.Forms.TextBox()
        Me.RadioButton_Broardcast = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Unicast = New System.Windows.Forms.RadioButton()
        Me.GroupBox_TimeSetting = New System.Windows.Forms.GroupBox()
        Me.Label_Waittime_for_Reset = New System.Windows.Forms.Label()
        Me.Label_Timeout = New System.Windows.Forms.Label()
        Me.TextBox_Timeout = New System.Windows.Forms.TextBox()
        Me.TextBox_Waittime_for_Reset = New System.Windows.Forms.TextBox()
        Me.Button_Scan = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.GroupBox_SearchAddress.SuspendLayout()
        Me.GroupBox_TimeSetting.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_SearchAddress
        '
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_MaskBit)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_Hyphen)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_Slash)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot23)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot22)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot21)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress24)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress23)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress22)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress21)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot13)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot12)
        Me.GroupBox_SearchAddress.Controls.Add(Me.Label_IpDot11)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress14)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress13)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress12)
        Me.GroupBox_SearchAddress.Controls.Add(Me.TextBox_IpAddress11)
        Me.GroupBox_SearchAddress.Controls.Add(Me.RadioButton_Broardcast)
        Me.GroupBox_SearchAddress.Controls.Add(Me.RadioButton_Unicast)
        Me.GroupBox_SearchAddress.Location = New System.Drawing.Point(26, 24)
        Me.GroupBox_SearchAddress.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_SearchAddress.Name = "GroupBox_SearchAddress"
        Me.GroupBox_SearchAddress.Padding = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_SearchAddress.Size = New System.Drawing.Size(882, 186)
        Me.GroupBox_SearchAddress.TabIndex = 10
        Me.GroupBox_SearchAddress.TabStop = False
        Me.GroupBox_SearchAddress.Text = "検索範囲"
        '
        'TextBox_MaskBit
        '
        Me.TextBox_MaskBit.Enabled = False
        Me.TextBox_MaskBit.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_MaskBit.Location = New System.Drawing.Point(780, 124)
        Me.TextBox_MaskBit.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_MaskBit.MaxLength = 3
        Me.TextBox_MaskBit.Name = "TextBox_MaskBit"
        Me.TextBox_MaskBit.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_MaskBit.TabIndex = 21
        Me.TextBox_MaskBit.Text = "0"
        Me.TextBox_MaskBit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_Hyphen
        '
        Me.Label_Hyphen.AutoSize = True
        Me.Label_Hyphen.Location = New System.Drawing.Point(371, 130)
        Me.Label_Hyphen.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_Hyphen.Name = "Label_Hyphen"
        Me.Label_Hyphen.Size = New System.Drawing.Size(22, 24)
        Me.Label_Hyphen.TabIndex = 34
        Me.Label_Hyphen.Text = "-"
        '
        'Label_Slash
        '
        Me.Label_Slash.AutoSize = True
        Me.Label_Slash.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label_Slash.Location = New System.Drawing.Point(743, 130)
        Me.Label_Slash.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_Slash.Name = "Label_Slash"
        Me.Label_Slash.Size = New System.Drawing.Size(23, 24)
        Me.Label_Slash.TabIndex = 34
        Me.Label_Slash.Text = "/"
        '
        'Label_IpDot23
        '
        Me.Label_IpDot23.AutoSize = True
        Me.Label_IpDot23.Location = New System.Drawing.Point(646, 130)
        Me.Label_IpDot23.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot23.Name = "Label_IpDot23"
        Me.Label_IpDot23.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot23.TabIndex = 29
        Me.Label_IpDot23.Text = "."
        '
        'Label_IpDot22
        '
        Me.Label_IpDot22.AutoSize = True
        Me.Label_IpDot22.Location = New System.Drawing.Point(559, 130)
        Me.Label_IpDot22.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot22.Name = "Label_IpDot22"
        Me.Label_IpDot22.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot22.TabIndex = 28
        Me.Label_IpDot22.Text = "."
        '
        'Label_IpDot21
        '
        Me.Label_IpDot21.AutoSize = True
        Me.Label_IpDot21.Location = New System.Drawing.Point(472, 130)
        Me.Label_IpDot21.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot21.Name = "Label_IpDot21"
        Me.Label_IpDot21.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot21.TabIndex = 27
        Me.Label_IpDot21.Text = "."
        '
        'TextBox_IpAddress24
        '
        Me.TextBox_IpAddress24.Enabled = False
        Me.TextBox_IpAddress24.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress24.Location = New System.Drawing.Point(665, 124)
        Me.TextBox_IpAddress24.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress24.MaxLength = 3
        Me.TextBox_IpAddress24.Name = "TextBox_IpAddress24"
        Me.TextBox_IpAddress24.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress24.TabIndex = 20
        Me.TextBox_IpAddress24.Text = "0"
        Me.TextBox_IpAddress24.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress23
        '
        Me.TextBox_IpAddress23.Enabled = False
        Me.TextBox_IpAddress23.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress23.Location = New System.Drawing.Point(579, 124)
        Me.TextBox_IpAddress23.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress23.MaxLength = 3
        Me.TextBox_IpAddress23.Name = "TextBox_IpAddress23"
        Me.TextBox_IpAddress23.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress23.TabIndex = 19
        Me.TextBox_IpAddress23.Text = "255"
        Me.TextBox_IpAddress23.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress22
        '
        Me.TextBox_IpAddress22.Enabled = False
        Me.TextBox_IpAddress22.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress22.Location = New System.Drawing.Point(492, 124)
        Me.TextBox_IpAddress22.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress22.MaxLength = 3
        Me.TextBox_IpAddress22.Name = "TextBox_IpAddress22"
        Me.TextBox_IpAddress22.ReadOnly = True
        Me.TextBox_IpAddress22.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress22.TabIndex = 18
        Me.TextBox_IpAddress22.Text = "255"
        Me.TextBox_IpAddress22.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress21
        '
        Me.TextBox_IpAddress21.Enabled = False
        Me.TextBox_IpAddress21.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress21.Location = New System.Drawing.Point(405, 124)
        Me.TextBox_IpAddress21.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress21.MaxLength = 3
        Me.TextBox_IpAddress21.Name = "TextBox_IpAddress21"
        Me.TextBox_IpAddress21.ReadOnly = True
        Me.TextBox_IpAddress21.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress21.TabIndex = 17
        Me.TextBox_IpAddress21.Text = "255"
        Me.TextBox_IpAddress21.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_IpDot13
        '
        Me.Label_IpDot13.AutoSize = True
        Me.Label_IpDot13.Location = New System.Drawing.Point(273, 130)
        Me.Label_IpDot13.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot13.Name = "Label_IpDot13"
        Me.Label_IpDot13.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot13.TabIndex = 15
        Me.Label_IpDot13.Text = "."
        '
        'Label_IpDot12
        '
        Me.Label_IpDot12.AutoSize = True
        Me.Label_IpDot12.Location = New System.Drawing.Point(186, 130)
        Me.Label_IpDot12.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot12.Name = "Label_IpDot12"
        Me.Label_IpDot12.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot12.TabIndex = 14
        Me.Label_IpDot12.Text = "."
        '
        'Label_IpDot11
        '
        Me.Label_IpDot11.AutoSize = True
        Me.Label_IpDot11.Location = New System.Drawing.Point(100, 130)
        Me.Label_IpDot11.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_IpDot11.Name = "Label_IpDot11"
        Me.Label_IpDot11.Size = New System.Drawing.Size(15, 24)
        Me.Label_IpDot11.TabIndex = 13
        Me.Label_IpDot11.Text = "."
        '
        'TextBox_IpAddress14
        '
        Me.TextBox_IpAddress14.Enabled = False
        Me.TextBox_IpAddress14.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress14.Location = New System.Drawing.Point(293, 124)
        Me.TextBox_IpAddress14.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress14.MaxLength = 3
        Me.TextBox_IpAddress14.Name = "TextBox_IpAddress14"
        Me.TextBox_IpAddress14.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress14.TabIndex = 16
        Me.TextBox_IpAddress14.Text = "0"
        Me.TextBox_IpAddress14.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress13
        '
        Me.TextBox_IpAddress13.Enabled = False
        Me.TextBox_IpAddress13.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress13.Location = New System.Drawing.Point(206, 124)
        Me.TextBox_IpAddress13.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress13.MaxLength = 3
        Me.TextBox_IpAddress13.Name = "TextBox_IpAddress13"
        Me.TextBox_IpAddress13.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress13.TabIndex = 15
        Me.TextBox_IpAddress13.Text = "255"
        Me.TextBox_IpAddress13.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress12
        '
        Me.TextBox_IpAddress12.Enabled = False
        Me.TextBox_IpAddress12.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress12.Location = New System.Drawing.Point(119, 124)
        Me.TextBox_IpAddress12.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress12.MaxLength = 3
        Me.TextBox_IpAddress12.Name = "TextBox_IpAddress12"
        Me.TextBox_IpAddress12.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress12.TabIndex = 14
        Me.TextBox_IpAddress12.Text = "255"
        Me.TextBox_IpAddress12.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox_IpAddress11
        '
        Me.TextBox_IpAddress11.Enabled = False
        Me.TextBox_IpAddress11.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_IpAddress11.Location = New System.Drawing.Point(33, 124)
        Me.TextBox_IpAddress11.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_IpAddress11.MaxLength = 3
        Me.TextBox_IpAddress11.Name = "TextBox_IpAddress11"
        Me.TextBox_IpAddress11.Size = New System.Drawing.Size(60, 31)
        Me.TextBox_IpAddress11.TabIndex = 13
        Me.TextBox_IpAddress11.Text = "255"
        Me.TextBox_IpAddress11.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'RadioButton_Broardcast
        '
        Me.RadioButton_Broardcast.AutoSize = True
        Me.RadioButton_Broardcast.Checked = True
        Me.RadioButton_Broardcast.Location = New System.Drawing.Point(24, 34)
        Me.RadioButton_Broardcast.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.RadioButton_Broardcast.Name = "RadioButton_Broardcast"
        Me.RadioButton_Broardcast.Size = New System.Drawing.Size(435, 28)
        Me.RadioButton_Broardcast.TabIndex = 11
        Me.RadioButton_Broardcast.TabStop = True
        Me.RadioButton_Broardcast.Text = "同一ネットワーク内のインバータを検索する"
        Me.RadioButton_Broardcast.UseVisualStyleBackColor = True
        '
        'RadioButton_Unicast
        '
        Me.RadioButton_Unicast.AutoSize = True
        Me.RadioButton_Unicast.Location = New System.Drawing.Point(24, 80)
        Me.RadioButton_Unicast.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.RadioButton_Unicast.Name = "RadioButton_Unicast"
        Me.RadioButton_Unicast.Size = New System.Drawing.Size(450, 28)
        Me.RadioButton_Unicast.TabIndex = 12
        Me.RadioButton_Unicast.Text = "異なるネットワーク内のインバータを検索する"
        Me.RadioButton_Unicast.UseVisualStyleBackColor = True
        '
        'GroupBox_TimeSetting
        '
        Me.GroupBox_TimeSetting.Controls.Add(Me.Label_Waittime_for_Reset)
        Me.GroupBox_TimeSetting.Controls.Add(Me.Label_Timeout)
        Me.GroupBox_TimeSetting.Controls.Add(Me.TextBox_Timeout)
        Me.GroupBox_TimeSetting.Controls.Add(Me.TextBox_Waittime_for_Reset)
        Me.GroupBox_TimeSetting.Location = New System.Drawing.Point(26, 222)
        Me.GroupBox_TimeSetting.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_TimeSetting.Name = "GroupBox_TimeSetting"
        Me.GroupBox_TimeSetting.Padding = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_TimeSetting.Size = New System.Drawing.Size(706, 146)
        Me.GroupBox_TimeSetting.TabIndex = 30
        Me.GroupBox_TimeSetting.TabStop = False
        Me.GroupBox_TimeSetting.Text = "時間設定"
        '
        'Label_Waittime_for_Reset
        '
        Me.Label_Waittime_for_Reset.AutoSize = True
        Me.Label_Waittime_for_Reset.Location = New System.Drawing.Point(20, 42)
        Me.Label_Waittime_for_Reset.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_Waittime_for_Reset.Name = "Label_Waittime_for_Reset"
        Me.Label_Waittime_for_Reset.Size = New System.Drawing.Size(429, 24)
        Me.Label_Waittime_for_Reset.TabIndex = 4
        Me.Label_Waittime_for_Reset.Text = "インバータのリセット待ち時間 [秒] (0～60秒)"
        '
        'Label_Timeout
        '
        Me.Label_Timeout.AutoSize = True
        Me.Label_Timeout.Location = New System.Drawing.Point(20, 92)
        Me.Label_Timeout.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_Timeout.Name = "Label_Timeout"
        Me.Label_Timeout.Size = New System.Drawing.Size(365, 24)
        Me.Label_Timeout.TabIndex = 6
        Me.Label_Timeout.Text = "通信タイムアウト時間 [秒] (1～60秒)"
        '
        'TextBox_Timeout
        '
        Me.TextBox_Timeout.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_Timeout.Location = New System.Drawing.Point(574, 86)
        Me.TextBox_Timeout.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_Timeout.MaxLength = 3
        Me.TextBox_Timeout.Name = "TextBox_Timeout"
        Me.TextBox_Timeout.Size = New System.Drawing.Size(115, 31)
        Me.TextBox_Timeout.TabIndex = 32
        Me.TextBox_Timeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_Waittime_for_Reset
        '
        Me.TextBox_Waittime_for_Reset.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TextBox_Waittime_for_Reset.Location = New System.Drawing.Point(574, 36)
        Me.TextBox_Waittime_for_Reset.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.TextBox_Waittime_for_Reset.MaxLength = 3
        Me.TextBox_Waittime_for_Reset.Name = "TextBox_Waittime_for_Reset"
        Me.TextBox_Waittime_for_Reset.Size = New System.Drawing.Size(115, 31)
        Me.TextBox_Waittime_for_Reset.TabIndex = 31
        Me.TextBox_Waittime_for_Reset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Button_Scan
        '
        Me.Button_Scan.Location = New System.Drawing.Point(745, 236)
        Me.Button_Scan.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.Button_Scan.Name = "Button_Scan"
        Me.Button_Scan.Size = New System.Drawing.Size(163, 60)
        Me.Button_Scan.TabIndex = 51
        Me.Button_Scan.Text = "スキャン"
        Me.Button_Scan.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(745, 308)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(163, 60)
        Me.Button_Cancel.TabIndex = 52
        Me.Button_Cancel.Text = "キャンセル"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Form_SearchNode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(13.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(930, 386)
        Me.Controls.Add(Me.Button_Scan)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.GroupBox_TimeSetting)
        Me.Controls.Add(Me.GroupBox_SearchAddress)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_SearchNode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ネットワークスキャン"
        Me.GroupBox_SearchAddress.ResumeLayout(False)
        Me.GroupBox_SearchAddress.PerformLayout()
        Me.GroupBox_TimeSetting.ResumeLayout(False)
        Me.GroupBox_TimeSetting.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox_SearchAddress As GroupBox
    Friend WithEvents Label_IpDot13 As Label
    Friend WithEvents Label_IpDot12 As Label
    Friend WithEvents Label_IpDot11 As Label
    Friend WithEvents TextBox_IpAddress14 As TextBox
    Friend WithEvents TextBox_IpAddress13 As TextBox
    Friend WithEvents TextBox_IpAddress12 As TextBox
    Friend WithEvents TextBox_IpAddress11 As TextBox
    Friend WithEvents RadioButton_Broardcast As RadioButton
    Friend WithEvents RadioButton_Unicast As RadioButton
    Friend WithEvents GroupBox_TimeSetting As GroupBox
    Friend WithEvents Label_Waittime_for_Reset As Label
    Friend WithEvents TextBox_Waittime_for_Reset As TextBox
    Friend WithEvents Label_Timeout As Label
    Friend WithEvents TextBox_Timeout As TextBox
    Friend WithEvents Button_Scan As Button
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents Label_Slash As Label
    Friend WithEvents Label_IpDot23 As Label
    Friend WithEvents Label_IpDot22 As Label
    Friend WithEvents Label_IpDot21 As Label
    Friend WithEvents TextBox_IpAddress24 As TextBox
    Friend WithEvents TextBox_IpAddress23 As TextBox
    Friend WithEvents TextBox_IpAddress22 As TextBox
    Friend WithEvents TextBox_IpAddress21 As TextBox
    Friend WithEvents TextBox_MaskBit As TextBox
    Friend WithEvents Label_Hyphen As Label
End Class
