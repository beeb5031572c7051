Partial Class Form_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label_dot1 As System.Windows.Forms.Label
    Friend WithEvents TBox_IP_Addr2 As System.Windows.Forms.TextBox
    Friend WithEvents TBox_IP_Addr1 As System.Windows.Forms.TextBox
    Friend WithEvents Label_HostAddress As System.Windows.Forms.Label
    Friend WithEvents DataGridView_VFD As System.Windows.Forms.DataGridView
    Friend WithEvents Label_Version As System.Windows.Forms.Label
    Friend WithEvents TBox_Version As System.Windows.Forms.TextBox
    Friend WithEvents Button_SelectOldVFDs As System.Windows.Forms.Button
    Friend WithEvents Button_SelectAllVFDs As System.Windows.Forms.Button
    Friend WithEvents Button_ClearSelectVfds As System.Windows.Forms.Button
    Friend WithEvents Label_AdapterName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MenuItem_Help_eManual As System.Windows.Forms.ToolStripMenuItem

End Class
