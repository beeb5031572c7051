''' <summary>
''' Ethernet: the adapter, the network scan of Form_SearchNode and Form_SearchProgress, and the
''' drives it lists. These run in the network of stubs/netns.sh (the README's test command): the
''' PC's adapter pc0 at 198.51.100.1/24, the drive stand-in's drives on the other end.
''' </summary>
Public Class EthernetTests

    Private Const DUPLICATE As String = "eth1;Name=eth3;IpAddr=198.51.100.22;Serial=E840N0000003"
    Private Const OTHER_NETWORK As String = "eth2;Name=eth4;IpAddr=203.0.113.5;Serial=E840N0000004"

    ''' <summary>Switches to Ethernet and picks the adapter pc0 in its dialog.</summary>
    Public Shared Function NewEthernetWindow() As Form_Main
        Dim oForm As Form_Main = NewMainWindow()
        ' Switching to Ethernet asks for confirmation through a message box, which is answered
        ' Yes.
        Using New MessageBoxAnswer(DialogResult.Yes)
            RunHandler(oForm, "Interface_Ethernet_Click")
        End Using
        Using New DialogWatcher(Sub(oDialog)
                                    Dim oCombo As ComboBox = CType(oDialog.Controls.Find("ComboBox_EthernetAdapter", True)(0), ComboBox)
                                    ' The adapter is picked by the "] pc0 (" text inside its combo
                                    ' entry, not by its position.
                                    oCombo.SelectedIndex = oCombo.Items.Cast(Of String)().ToList().FindIndex(Function(s) s.Contains("] pc0 ("))
                                    CType(oDialog.Controls.Find("Button_OK", True)(0), Button).PerformClick()
                                End Sub)
            RunHandler(oForm, "Button_EtherAdapter_Click")
        End Using
        Return oForm
    End Function

    ''' <summary>Runs Scan: fnSetUp fills the search settings dialog, then its Scan is pressed.</summary>
    Public Shared Sub Scan(ByVal oForm As Form_Main, Optional ByVal fnSetUp As Action(Of Form) = Nothing)
        Using New DialogWatcher(Sub(oDialog)
                                    ' Only the settings dialog is handled; any other form, such as
                                    ' the progress dialog, is left to run.
                                    If oDialog.Name <> "Form_SearchNode" Then Return
                                    If fnSetUp IsNot Nothing Then fnSetUp(oDialog)
                                    RunHandler(oDialog, "Button_Scan_Click")
                                End Sub)
            RunHandler(oForm, "Btn_Scan_Click")
        End Using
    End Sub

    Private Shared Function Box(ByVal oDialog As Form, ByVal sName As String) As Control
        ' Find searches nested controls, and the first match is used.
        Return oDialog.Controls.Find(sName, True)(0)
    End Function

    Private Shared Sub SetUnicast(ByVal oDialog As Form, ByVal sFrom As String, ByVal sTo As String, ByVal sMaskBits As String)
        CType(Box(oDialog, "RadioButton_Unicast"), RadioButton).Checked = True
        For i As Integer = 0 To 3
            ' Each address is split into four octet boxes: TextBox_IpAddress1N holds the start of
            ' the range and TextBox_IpAddress2N holds its end.
            Box(oDialog, "TextBox_IpAddress1" & (i + 1)).Text = sFrom.Split("."c)(i)
            Box(oDialog, "TextBox_IpAddress2" & (i + 1)).Text = sTo.Split("."c)(i)
        Next
        Box(oDialog, "TextBox_MaskBit").Text = sMaskBits
    End Sub

    <Fact>
    Public Sub Adapter_ChosenAdapterIsShown()
        Using oForm As Form_Main = NewEthernetWindow()
            Assert.StartsWith("pc0", oForm.TBox_AdapterName.Text)
            Assert.Equal({"198", "51", "100", "1"}, {oForm.TBox_IP_Addr1.Text, oForm.TBox_IP_Addr2.Text, oForm.TBox_IP_Addr3.Text, oForm.TBox_IP_Addr4.Text})
        End Using
    End Sub

    <Fact>
    Public Sub BroadcastScan_ListsTheDrives_DuplicatesAndOtherNetworksCannotBeChecked()
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("eth1", "eth2", DUPLICATE, OTHER_NETWORK), oForm As Form_Main = NewEthernetWindow()
            Scan(oForm, Sub(oDialog) CType(Box(oDialog, "RadioButton_Broardcast"), RadioButton).Checked = True)

            Dim lstRows As List(Of DataGridViewRow) = oForm.DataGridView_VFD.Rows.Cast(Of DataGridViewRow)().ToList()
            ' Row order is not fixed, so the addresses are sorted before comparing.
            Assert.Equal({"198.51.100.21", "198.51.100.22", "198.51.100.22", "203.0.113.5"}, lstRows.Select(Function(r) CStr(r.Cells(4).Value)).OrderBy(Function(s) s).ToArray())
            Dim oFirst As DataGridViewRow = lstRows.First(Function(r) CStr(r.Cells(4).Value) = "198.51.100.21")
            Assert.Equal({"FR-E840-3.7K(8.1A)-1", "E840N0000001", "02"}, {oFirst.Cells(1).Value, oFirst.Cells(2).Value, oFirst.Cells(5).Value})
            For Each oRow As DataGridViewRow In lstRows.Where(Function(r) CStr(r.Cells(4).Value) <> "198.51.100.21")
                Assert.Equal(Color.FromArgb(255, 0, 0), oRow.Cells(4).Style.ForeColor)
                Assert.Equal(If(CStr(oRow.Cells(4).Value) = "203.0.113.5", "In another network", "Duplicate IP address"), oRow.Cells(10).Value)
                ' CheckBoxEnabled is private and is called through reflection with the row index.
                ' It must return False for every duplicate row and for the other-network row.
                Assert.False(CBool(GetType(Form_Main).GetMethod("CheckBoxEnabled", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {oRow.Index})))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UnicastScan_ListsTheRangeAndKeepsItsSettings()
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("eth1", "eth2")
            Using oForm As Form_Main = NewEthernetWindow()
                ' The unicast scan with the dialog's default range finds only the two drives on
                ' pc0's network.
                Scan(oForm, Sub(oDialog) CType(Box(oDialog, "RadioButton_Unicast"), RadioButton).Checked = True)
                Assert.Equal({"198.51.100.21", "198.51.100.22"}, oForm.DataGridView_VFD.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(4).Value)).OrderBy(Function(s) s).ToArray())
                ' Closing asks for confirmation, and the search settings are checked in the
                ' registry only after the form has closed.
                Using New MessageBoxAnswer(DialogResult.Yes)
                    oForm.Close()
                End Using
            End Using
            Dim cRegistry As New Class_Registry(Class_Registry.RegTopKeyType.CurrentUser)
            ' After a unicast scan, EthernetSearchType must read 1 and the saved end of the range
            ' must read 198.51.100.254.
            Assert.Equal(1, cRegistry.GetRegistryData(REG_KEY, "EthernetSearchType"))
            Assert.Equal("198.51.100.254", cRegistry.GetRegistryData(REG_KEY, "EthernetSearchIpAddr2"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchSettings_AMaskOutside16To31BitsShows24()
        Class_Main.LoadLanguage(AppDomain.CurrentDomain.BaseDirectory)
        Dim oWideMask As New Class_EthernetAdapter("pc0", "pc0", "", "10.0.0.1", "255.0.0.0")
        Using oDialog As New Form_SearchNode("Scan", Class_Main.gastLanguageData) With {.EthernetAdapter = oWideMask}
            ' The box is read only after Show, once the dialog has loaded.
            oDialog.Show()
            Assert.Equal("24", Box(oDialog, "TextBox_MaskBit").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SearchSettings_RefuseBadInput()
        Using oForm As Form_Main = NewEthernetWindow()
            Dim bScanEnabled As Boolean = True
            Using oAnswer As New MessageBoxAnswer(DialogResult.OK)
                Using New DialogWatcher(Sub(oDialog)
                                Dim oTimeout As Control = Box(oDialog, "TextBox_Timeout")
                                oDialog.ActiveControl = oTimeout
                                oTimeout.Text = "99"
                                bScanEnabled = Box(oDialog, "Button_Scan").Enabled
                                oTimeout.Text = "1"
                                SetUnicast(oDialog, "198.51.100.20", "198.51.100.22", "8")
                                RunHandler(oDialog, "Button_Scan_Click")
                                SetUnicast(oDialog, "198.51.100.20", "198.51.101.22", "24")
                                RunHandler(oDialog, "Button_Scan_Click")
                                SetUnicast(oDialog, "198.51.0.1", "198.51.3.1", "16")
                                RunHandler(oDialog, "Button_Scan_Click")
                                ' Cancel closes the dialog without a scan.
                                oDialog.DialogResult = DialogResult.Cancel
                            End Sub)
                    RunHandler(oForm, "Btn_Scan_Click")
                End Using
                ' The messages must appear in the order the three scans were tried.
                Assert.Equal({"The subnet mask must be 16 to 31 bits.", "The search range must be within one subnet.", "The search range must not exceed 512 addresses."}, oAnswer.Messages)
            End Using
            Assert.False(bScanEnabled)
        End Using
    End Sub

End Class
