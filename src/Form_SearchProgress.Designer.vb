<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_SearchProgress
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label_Message = New System.Windows.Forms.Label()
        Me.ProgressBar_Search = New System.Windows.Forms.ProgressBar()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Timer_Search = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label_Message
        '
        Me.Label_Message.Location = New System.Drawing.Point(12, 12)
        Me.Label_Message.Name = "Label_Message"
        Me.Label_Message.Size = New System.Drawing.Size(376, 20)
        Me.Label_Message.TabIndex = 0
        Me.Label_Message.Text = "Searching..."
        '
        'ProgressBar_Search
        '
        Me.ProgressBar_Search.Location = New System.Drawing.Point(12, 40)
        Me.ProgressBar_Search.Name = "ProgressBar_Search"
        Me.ProgressBar_Search.Size = New System.Drawing.Size(376, 20)
        Me.ProgressBar_Search.TabIndex = 1
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(288, 72)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(100, 28)
        Me.Button_Cancel.TabIndex = 2
        Me.Button_Cancel.Text = "Cancel"
        '
        'Timer_Search
        '
        Me.Timer_Search.Interval = 100
        '
        'Form_SearchProgress
        '
        Me.ClientSize = New System.Drawing.Size(400, 112)
        Me.Controls.Add(Me.Label_Message)
        Me.Controls.Add(Me.ProgressBar_Search)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_SearchProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Label_Message As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_Search As System.Windows.Forms.ProgressBar
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Timer_Search As System.Windows.Forms.Timer

End Class
