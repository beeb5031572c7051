''' <summary>
''' Switching the interface between USB and Ethernet with its question, from the menu items and the
''' radio buttons.
''' </summary>
Public Class InterfaceTests

    ''' <summary>
    ''' Checks the USB/Ethernet switch, which both the menu items and the radio buttons offer
    ''' through a question in a message box; only a Yes changes the interface, clears the grid and,
    ''' back on USB, lists the drives again.
    ''' </summary>
    <Fact>
    Public Sub SwitchToEthernetAndBack_ListsTheUsbDrivesAgain()
        Using oStandIn As DriveStandIn.StandIn = NewStandIn("usb1", "usb2"), oForm As Form_Main = NewMainWindow()
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 2))
            Using New MessageBoxAnswer(DialogResult.Yes)
                RunHandler(oForm, "Interface_Ethernet_Click")
                Assert.True(oForm.MenuItem_Interface_Ether.Checked)
                ' Switching to Ethernet empties the drive grid.
                Assert.Equal(0, oForm.DataGridView_VFD.RowCount)

                RunHandler(oForm, "Interface_USB_Click")
            End Using
            Assert.True(oForm.MenuItem_Interface_USB.Checked)
            Assert.True(PumpUntil(Function() oForm.DataGridView_VFD.RowCount = 2))
        End Using
    End Sub

    <Fact>
    Public Sub Rules_RadioButtonClickAsksAndNoOrTheCheckedOneChangesNothing()
        Using oForm As Form_Main = NewMainWindow()
            ' RadioButton.PerformClick raises Click only on a control that can be selected, so the
            ' form must be shown first.
            oForm.Show()
            Using oAnswer As New MessageBoxAnswer(DialogResult.No)
                ' Clicking the already checked USB button asks nothing.
                oForm.RBtn_USB.PerformClick()
                Assert.Empty(oAnswer.Messages)
                Assert.Equal({True, False}, {oForm.RBtn_USB.Checked, oForm.RBtn_Ethernet.Checked})

                ' Answering No keeps USB checked, although Ethernet was clicked.
                oForm.RBtn_Ethernet.PerformClick()
                Assert.Single(oAnswer.Messages)
                Assert.Equal({True, False}, {oForm.RBtn_USB.Checked, oForm.RBtn_Ethernet.Checked})
            End Using
            Using New MessageBoxAnswer(DialogResult.Yes)
                oForm.RBtn_Ethernet.PerformClick()
            End Using
            Assert.Equal({False, True}, {oForm.RBtn_USB.Checked, oForm.RBtn_Ethernet.Checked})
            Assert.True(oForm.MenuItem_Interface_Ether.Checked)
        End Using
    End Sub

End Class
