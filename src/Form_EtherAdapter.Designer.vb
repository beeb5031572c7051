<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_EtherAdapter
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_EtherAdapter))
        Me.Label_Message = New System.Windows.Forms.Label()
        Me.ComboBox_EthernetAdapter = New System.Windows.Forms.ComboBox()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.GroupBox_EthernetAdapter = New System.Windows.Forms.GroupBox()
        Me.GroupBox_EthernetAdapter.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label_Message
        '
        Me.Label_Message.AutoSize = True
        Me.Label_Message.Location = New System.Drawing.Point(33, 42)
        Me.Label_Message.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.Label_Message.Name = "Label_Message"
        Me.Label_Message.Size = New System.Drawing.Size(627, 24)
        Me.Label_Message.TabIndex = 0
        Me.Label_Message.Text = "インバータが接続されているネットワークアダプタを選択してください。"
        '
        'ComboBox_EthernetAdapter
        '
        Me.ComboBox_EthernetAdapter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_EthernetAdapter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_EthernetAdapter.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboBox_EthernetAdapter.FormattingEnabled = True
        Me.ComboBox_EthernetAdapter.Location = New System.Drawing.Point(37, 76)
        Me.ComboBox_EthernetAdapter.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.ComboBox_EthernetAdapter.Name = "ComboBox_EthernetAdapter"
        Me.ComboBox_EthernetAdapter.Size = New System.Drawing.Size(791, 32)
        Me.ComboBox_EthernetAdapter.TabIndex = 11
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(901, 108)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(163, 60)
        Me.Button_Cancel.TabIndex = 50
        Me.Button_Cancel.Text = "キャンセル"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button_OK.Location = New System.Drawing.Point(901, 36)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(163, 60)
        Me.Button_OK.TabIndex = 40
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'GroupBox_EthernetAdapter
        '
        Me.GroupBox_EthernetAdapter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_EthernetAdapter.Controls.Add(Me.ComboBox_EthernetAdapter)
        Me.GroupBox_EthernetAdapter.Controls.Add(Me.Label_Message)
        Me.GroupBox_EthernetAdapter.Location = New System.Drawing.Point(26, 24)
        Me.GroupBox_EthernetAdapter.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_EthernetAdapter.Name = "GroupBox_EthernetAdapter"
        Me.GroupBox_EthernetAdapter.Padding = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.GroupBox_EthernetAdapter.Size = New System.Drawing.Size(862, 144)
        Me.GroupBox_EthernetAdapter.TabIndex = 10
        Me.GroupBox_EthernetAdapter.TabStop = False
        Me.GroupBox_EthernetAdapter.Text = "ネットワークアダプタ"
        '
        'Form_EtherAdapter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(13.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1090, 190)
        Me.Controls.Add(Me.GroupBox_EthernetAdapter)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_EtherAdapter"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ネットワークアダプタ選択"
        Me.GroupBox_EthernetAdapter.ResumeLayout(False)
        Me.GroupBox_EthernetAdapter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_Message As Label
    Friend WithEvents ComboBox_EthernetAdapter As ComboBox
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents Button_OK As Button
    Friend WithEvents GroupBox_EthernetAdapter As GroupBox
End Class
