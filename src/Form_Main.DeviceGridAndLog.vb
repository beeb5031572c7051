' Keeps the device grid in step with the loaded firmware file and the detected devices, finds
' devices and grid rows by serial number or connection address, shows adapter and file details,
' and appends CSV install logs. CreateDataGridViewItem builds eleven columns in a fixed order and
' binds them to _lstVfdInfo. UpdateDataGridView then links each row to its device, sets
' InstallAvailable, OlderVersion and StatusMsg from _tVfdFile, and colours the row. Every lookup
' chooses its fallback key from RBtn_Ethernet.Checked at the time of the call. Option Compare Text
' makes every string "=" in this file a case-insensitive textual comparison, so serials, IPs and
' USB locations that differ only in case still match.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions

Partial Public Class Form_Main

    ''' <summary>
    ''' For each grid row, finds the device behind it, recomputes whether it can be installed and
    ''' whether the file holds newer firmware, and then picks the row colour. A row that matches no
    ''' device in _lstVfdInfo is left exactly as it was.
    ''' </summary>
    Private Sub UpdateDataGridView()
        Dim iRow As Integer
        Dim cCell As DataGridViewCell
        Dim i As Integer

        With DataGridView_VFD
            For iRow = 1 To .RowCount
                Dim ucVersion As Byte
                Dim j As Integer
                Dim ulVfdVersion As UInteger
                Dim ulFileVersion As UInteger

                ' A VB local declared inside a loop without an initializer keeps its value from
                ' the previous pass, so this reset stops one row's newer-area bits from carrying
                ' into the next row.
                ucVersion = 0
                ' i is written only when a match is found, so every use of _lstVfdInfo(i) below
                ' stays inside this If.
                If SearchDevice(.Rows(iRow - 1), _lstVfdInfo, i) Then
                    With _tVfdFile
                        ' If the file lists no model codes, eligibility and OlderVersion are not
                        ' recomputed for this row. The Ethernet checks and the colouring below
                        ' still run, using the device's existing InstallAvailable.
                        If .stVfdInfoData.astModelCode Is Nothing = False Then
                            ' Starts as not installable. Only the first file model code that
                            ' matches under the mask turns this back on.
                            _lstVfdInfo(i).InstallAvailable = False
                            For Each stModelCode As Class_VfdInfo.ModelInfo_t In .stVfdInfoData.astModelCode
                                Dim stModelMask As Class_VfdInfo.ModelInfo_t = .stVfdInfoData.stModelMask
                                ' All three model codes are ANDed with the mask on both sides, so
                                ' bits that are clear in the mask are ignored. Example: mask
                                ' &HFFFF0000, device &H12345678 and file &H12340000 both reduce to
                                ' &H12340000 and match.
                                If (_lstVfdInfo(i).VfdComm.ModelCode1 And stModelMask.ulModelCode1) = (stModelCode.ulModelCode1 And stModelMask.ulModelCode1) And
                                   (_lstVfdInfo(i).VfdComm.ModelCode2 And stModelMask.ulModelCode2) = (stModelCode.ulModelCode2 And stModelMask.ulModelCode2) And
                                   (_lstVfdInfo(i).VfdComm.ModelCode3 And stModelMask.ulModelCode3) = (stModelCode.ulModelCode3 And stModelMask.ulModelCode3) Then
                                    _lstVfdInfo(i).InstallAvailable = True
                                    ' For this machine code only, the top byte of the device's
                                    ' ModelCode1 is compared with the top byte of the matched file
                                    ' code. The two cross cases set 1 or 2, and any other pair
                                    ' sets 0. Other machine codes keep whatever TgtAndFileInfo
                                    ' they already had.
                                    If _lstVfdInfo(i).VfdComm.MachineCode = Class_Communication.VfdMachineCode.ID_D800 Then
                                        If (_lstVfdInfo(i).VfdComm.ModelCode1 And &HFF000000UI) = &H44000000UI And (stModelCode.ulModelCode1 And &HFF000000UI) = &H45000000UI Then
                                            _lstVfdInfo(i).VfdComm.TgtAndFileInfo = 1 'D810 -> D820
                                        ElseIf (_lstVfdInfo(i).VfdComm.ModelCode1 And &HFF000000UI) = &H45000000UI And (stModelCode.ulModelCode1 And &HFF000000UI) = &H44000000UI Then
                                            _lstVfdInfo(i).VfdComm.TgtAndFileInfo = 2 'D820 -> D810
                                        Else
                                            _lstVfdInfo(i).VfdComm.TgtAndFileInfo = 0
                                        End If
                                    End If

                                    ' In Ethernet mode, a device whose TgtAndFileInfo is nonzero
                                    ' is made unavailable, even though its model code matched.
                                    If _lstVfdInfo(i).VfdComm.TgtAndFileInfo <> 0 And RBtn_Ethernet.Checked Then
                                        _lstVfdInfo(i).InstallAvailable = False
                                    End If

                                    ' For these two machine codes on 24VDC or PUBB power, any
                                    ' firmware block that targets install area Area2 blocks the
                                    ' install and sets the localized no-power status. The loop
                                    ' does not stop early, so repeated Area2 blocks just repeat
                                    ' the same assignment.
                                    If _lstVfdInfo(i).VfdComm.MachineCode = Class_Communication.VfdMachineCode.ID_E800 Or _lstVfdInfo(i).VfdComm.MachineCode = Class_Communication.VfdMachineCode.ID_D800 Then
                                        If _lstVfdInfo(i).VfdComm.VfdPower = Class_Communication.VfdPower_e.POWER_24VDC Or _lstVfdInfo(i).VfdComm.VfdPower = Class_Communication.VfdPower_e.POWER_PUBB Then
                                            For Each k As Class_VfdInfo.Firmware_t In _tVfdFile.aucFirmwareData
                                                If k.eArea = Class_VfdInfo.InstallArea_e.Area2 Then
                                                    _lstVfdInfo(i).InstallAvailable = False
                                                    _lstVfdInfo(i).StatusMsg = Library.GetIniValue(Class_Main.gastLanguageData.astUpdateStatusMessage, "UpdateStatus_NoPower", "")
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' Stops at the first matching model code, so later entries in
                                    ' astModelCode never override the decisions made above.
                                    Exit For
                                End If
                            Next
                            ' A device that reports one of the two boot model codes is forced to
                            ' installable after the loop. This overrides both a model mismatch and
                            ' the no-power block, but the Ethernet checks below can still clear
                            ' it.
                            If (_lstVfdInfo(i).VfdComm.ModelCode1 = Class_VfdInfo.MODEL_AF800_BOOT) Then
                                _lstVfdInfo(i).InstallAvailable = True
                            ElseIf (_lstVfdInfo(i).VfdComm.ModelCode1 = Class_VfdInfo.MODEL_E800_BOOT) Then
                                _lstVfdInfo(i).InstallAvailable = True
                            End If

                            ' Versions are compared only for installable devices, so an
                            ' unavailable device keeps its previous OlderVersion value.
                            If _lstVfdInfo(i).InstallAvailable = True Then
                                For j = 1 To _tVfdFile.aucFirmwareData.Length
                                    With _tVfdFile.aucFirmwareData(j - 1)
                                        ' ucVersionCheck 0 excludes the block from the comparison.
                                        ' A value n selects bit n-1 of ucVersion, so 3 sets the
                                        ' value 4. It must stay within 1..8 so that the bit fits
                                        ' the Byte in CByte.
                                        If .ucVersionCheck > 0 Then
                                            ' The culture's decimal separator is removed and the
                                            ' digits are read as one integer, so "1.23" becomes
                                            ' 123 and "1.30" becomes 130. Any other non-digit
                                            ' character left in the string makes Convert.ToUInt32
                                            ' throw.
                                            ulFileVersion = Convert.ToUInt32(.stVersion.sLocalVersion.Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ""))
                                            ' The device version defaults to 0 when the string is
                                            ' missing or empty, so any nonzero file version then
                                            ' counts as newer. VfdVersion is indexed by
                                            ' ucDisplayArea - 1, so display areas are numbered
                                            ' from 1.
                                            ulVfdVersion = 0
                                            If _lstVfdInfo(i).VfdComm.VfdVersion(.ucDisplayArea - 1).sLocalVersion IsNot Nothing Then
                                                If _lstVfdInfo(i).VfdComm.VfdVersion(.ucDisplayArea - 1).sLocalVersion.Length > 0 Then
                                                    ulVfdVersion = Convert.ToUInt32(_lstVfdInfo(i).VfdComm.VfdVersion(.ucDisplayArea - 1).sLocalVersion.Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ""))
                                                End If
                                            End If
                                            ' For the listed boot areas, the device's BootVersion
                                            ' for that display area replaces the application
                                            ' version: areas 17 to 19 on E800 and 17 to 18 on
                                            ' D800. The Area3 branch applies only to machine codes
                                            ' other than these two.
                                            If _lstVfdInfo(i).VfdComm.MachineCode = Class_Communication.VfdMachineCode.ID_E800 Then
                                                If .eArea = Class_VfdInfo.InstallArea_e.Area17 Or .eArea = Class_VfdInfo.InstallArea_e.Area18 Or .eArea = Class_VfdInfo.InstallArea_e.Area19 Then
                                                    ulVfdVersion = _lstVfdInfo(i).VfdComm.BootVersion(CByte(.ucDisplayArea - 1))
                                                End If
                                            ElseIf _lstVfdInfo(i).VfdComm.MachineCode = Class_Communication.VfdMachineCode.ID_D800 Then
                                                If .eArea = Class_VfdInfo.InstallArea_e.Area17 Or .eArea = Class_VfdInfo.InstallArea_e.Area18 Then
                                                    ulVfdVersion = _lstVfdInfo(i).VfdComm.BootVersion(CByte(.ucDisplayArea - 1))
                                                End If
                                            ElseIf .eArea = Class_VfdInfo.InstallArea_e.Area3 Then
                                                ulVfdVersion = _lstVfdInfo(i).VfdComm.BootVersion(CByte(.ucDisplayArea - 1))
                                            End If
                                            ' Example: a file version of 123 against a device
                                            ' version of 120 sets the block's bit. An equal
                                            ' version, or a file version of 0, leaves the bit
                                            ' clear.
                                            If ulFileVersion > 0 And ulFileVersion > ulVfdVersion Then
                                                ucVersion = CByte(ucVersion Or (1 << (.ucVersionCheck - 1)))
                                            End If
                                        End If
                                    End With
                                Next
                                ' One newer area is enough to flag the device as holding older
                                ' firmware.
                                If ucVersion > 0 Then
                                    _lstVfdInfo(i).OlderVersion = True
                                Else
                                    _lstVfdInfo(i).OlderVersion = False
                                End If
                            End If
                        End If

                        ' These checks run after the eligibility decision and can only turn it
                        ' off. They apply whether or not the file listed model codes.
                        If RBtn_Ethernet.Checked Then
                            ' A duplicate IP, or a device that cannot be reached, gets red IP
                            ' text, an unchecked box, and a status text chosen by which of the two
                            ' conditions holds.
                            If _lstVfdInfo(i).VfdComm.VfdEthernet.IpAddrDuplicate Or _lstVfdInfo(i).VfdComm.VfdEthernet.IsCommunicationEnable = False Then 'IP重複なのか？
                                _lstVfdInfo(i).InstallAvailable = False
                                ' ColumnIndex_e follows the column order built in
                                ' CreateDataGridViewItem.
                                DataGridView_VFD.Rows(iRow - 1).Cells(ColumnIndex_e.IpAddress).Style.ForeColor = Color.FromArgb(255, 0, 0)
                                DataGridView_VFD.Rows(iRow - 1).Cells(ColumnIndex_e.CheckBox).Value = False
                                If _lstVfdInfo(i).VfdComm.VfdEthernet.IpAddrDuplicate Then
                                    DataGridView_VFD.Rows(iRow - 1).Cells(ColumnIndex_e.UpdateStatus).Value = Library.GetIniValue(Class_Main.gastLanguageData.astUpdateStatusMessage, "UpdateStatus_Duplicate", "")
                                Else
                                    DataGridView_VFD.Rows(iRow - 1).Cells(ColumnIndex_e.UpdateStatus).Value = Library.GetIniValue(Class_Main.gastLanguageData.astUpdateStatusMessage, "UpdateStatus_OtherNW", "")
                                End If
                            End If

                            ' In Ethernet mode, these three machine codes are always made
                            ' unavailable and unchecked, whatever the file says.
                            Select Case _lstVfdInfo(i).VfdComm.MachineCode
                                Case Class_Communication.VfdMachineCode.ID_A800,
                                     Class_Communication.VfdMachineCode.ID_B2B,
                                     Class_Communication.VfdMachineCode.ID_F800
                                    _lstVfdInfo(i).InstallAvailable = False
                                    DataGridView_VFD.Rows(iRow - 1).Cells(ColumnIndex_e.CheckBox).Value = False
                                Case Else
                                    'nop
                            End Select
                        End If


                        ' Installable rows start white, and each later condition repaints the
                        ' whole row, so the last one that applies wins. A failed device that is
                        ' checked during Updating ends up light red, not yellow.
                        If _lstVfdInfo(i).InstallAvailable Then
                            For Each cCell In DataGridView_VFD.Rows(iRow - 1).Cells
                                cCell.Style.BackColor = Color.FromArgb(255, 255, 255)
                            Next

                            If _lstVfdInfo(i).DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateSuccessful Then
                                For Each cCell In DataGridView_VFD.Rows(iRow - 1).Cells
                                    cCell.Style.BackColor = Color.FromArgb(64, 192, 255) 'rtcDodgerBlue
                                Next
                            End If

                            ' Yellow marks the rows that are ticked while an install run is in
                            ' progress.
                            If _eInstallFlag = InstallStatus_e.Updating And _lstVfdInfo(i).CheckBox = True Then
                                For Each cCell In DataGridView_VFD.Rows(iRow - 1).Cells
                                    cCell.Style.BackColor = Color.FromArgb(255, 224, 16)
                                Next
                            End If
                            If _lstVfdInfo(i).DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateFailed Then
                                'INSTALL NG
                                For Each cCell In DataGridView_VFD.Rows(iRow - 1).Cells
                                    cCell.Style.BackColor = Color.FromArgb(255, 128, 128) 'rcLightRed
                                Next
                            End If
                        Else
                            ' Every unavailable row is grey, whatever its DeviceStatus.
                            For Each cCell In DataGridView_VFD.Rows(iRow - 1).Cells
                                cCell.Style.BackColor = Color.FromArgb(160, 160, 160)
                            Next
                        End If
                    End With
                End If
            Next iRow
        End With
        ' Forces a repaint so that the style changes made above show at once.
        DataGridView_VFD.Refresh()
    End Sub

    ''' <summary>
    ''' DataPropertyName ties the column to the property of the same name on each bound
    ''' Class_VfdInfo item once DataSource is set.
    ''' </summary>
    Private Sub CreateColumnCheckBox(ByVal sName As String, ByVal sHeaderText As String, ByVal iWidth As Integer, ByVal bReadOnly As Boolean)
        Dim cColumn As DataGridViewColumn = New DataGridViewCheckBoxColumn()
        With cColumn
            .HeaderText = sHeaderText
            .DataPropertyName = sName
            .Width = iWidth
            .ReadOnly = bReadOnly
        End With
        DataGridView_VFD.Columns.Add(cColumn)
    End Sub

    ''' <summary>
    ''' Text counterpart of CreateColumnCheckBox. It binds the column to the named property and
    ''' appends it after any existing columns.
    ''' </summary>
    Private Sub CreateColumnText(ByVal sName As String, ByVal sHeaderText As String, ByVal iWidth As Integer, ByVal bReadOnly As Boolean)
        With DataGridView_VFD
            Dim cColumn As New DataGridViewTextBoxColumn
            cColumn.HeaderText = sHeaderText
            cColumn.DataPropertyName = sName
            cColumn.Width = iWidth
            cColumn.ReadOnly = bReadOnly
            .Columns.Add(cColumn)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from nothing. The call order below fixes the column positions at 0
    ''' CheckBox, 1 ModelName, 2 SerialNumber, 3 UsbLocation, 4 IpAddress, 5 Version, 6 to 9
    ''' Version1 to Version4, and 10 StatusMsg. Reordering these calls moves every indexed cell
    ''' access in this file.
    ''' </summary>
    Private Sub CreateDataGridViewItem()
        With DataGridView_VFD
            .Font = New Font("MS UI Gothic", 9.75!)

            ' Columns and rows are both cleared, so calling this again does not stack duplicate
            ' columns.
            .Columns.Clear()
            .Rows.Clear()


            CreateColumnCheckBox("CheckBox", "", 20, True)
            CreateColumnText("ModelName", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_VfdModel", ""), 200, True)
            CreateColumnText("SerialNumber", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Serial", ""), 100, True)
            CreateColumnText("UsbLocation", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_UsbLocation", ""), 120, True)
            CreateColumnText("IpAddress", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_IpAddress", ""), 100, True)
            CreateColumnText("Version", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Version", ""), 90, True)
            ' The four area headers reuse the localized Version text with a digit appended, so a
            ' header text of "Ver" gives "Ver1" to "Ver4".
            CreateColumnText("Version1", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Version", "") & "1", 80, True)
            CreateColumnText("Version2", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Version", "") & "2", 80, True)
            CreateColumnText("Version3", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Version", "") & "3", 80, True)
            CreateColumnText("Version4", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Version", "") & "4", 80, True)
            CreateColumnText("StatusMsg", Library.GetIniValue(Class_Main.gastLanguageData.astListViewItemMessage, "ListViewItem_Status", ""), 340, True)

            ' Binding happens after the columns exist, so the bound properties fill the predefined
            ' columns, and the rows follow the order of _lstVfdInfo.
            .DataSource = _lstVfdInfo
            ' DoubleBuffered is a protected Control property, so it is set through reflection with
            ' NonPublic, Instance and SetProperty. This lets the frequent restyling in
            ' UpdateDataGridView repaint without flicker.
            .GetType().InvokeMember("DoubleBuffered", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.SetProperty, Nothing, DataGridView_VFD, New Object() {True})
        End With
    End Sub

    ''' <summary>
    ''' Matches the device serial against the serial cell first, then falls back to the IP or USB
    ''' cell for the current mode. iIndex is written only on a match.
    ''' </summary>
    Private Function SearchDataGridView(ByVal cVfdComm As Class_Communication, ByRef cDataGridView As DataGridView, ByRef iIndex As Integer) As Boolean
        With cDataGridView
            For i As Integer = 1 To .RowCount
                ' The serial comes from the device's indexer at MODEL_COMM_SERIAL, and the first
                ' matching row wins. Any later row with the same serial is never returned.
                If .Rows(i - 1).Cells(ColumnIndex_e.SerialNumber).Value.ToString = cVfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) Then
                    iIndex = (i - 1)
                    Return True
                End If
            Next

            ' The fallback key depends on the mode selected when this is called, not on the
            ' device's own CommType.
            Return If(RBtn_Ethernet.Checked, SearchDataGridViewEther(cVfdComm.VfdEthernet.IpAddr, cDataGridView, iIndex), SearchDataGridViewUSB(cVfdComm.VfdUSB.Location, cDataGridView, iIndex))

        End With
    End Function

    ''' <summary>
    ''' Returns the first row whose IP cell equals sIpAddress. iIndex is left untouched when it
    ''' returns False.
    ''' </summary>
    Private Function SearchDataGridViewEther(ByVal sIpAddress As String, ByRef cDataGridView As DataGridView, ByRef iIndex As Integer) As Boolean
        With cDataGridView
            For i As Integer = 1 To .RowCount
                If .Rows(i - 1).Cells(ColumnIndex_e.IpAddress).Value.ToString = sIpAddress Then
                    iIndex = (i - 1)
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Returns the first row whose USB location cell equals sUsbPort. iIndex is left untouched when
    ''' it returns False.
    ''' </summary>
    Private Function SearchDataGridViewUSB(ByVal sUsbPort As String, ByRef cDataGridView As DataGridView, ByRef iIndex As Integer) As Boolean
        With cDataGridView
            For i As Integer = 1 To .RowCount
                If .Rows(i - 1).Cells(ColumnIndex_e.UsbLocation).Value.ToString = sUsbPort Then
                    iIndex = (i - 1)
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Looks only for a serial match, with no address fallback. Devices with no VfdUSB object are
    ''' skipped, and an empty keyword returns False without scanning.
    ''' </summary>
    Private Function SearchDevice(ByVal sKeyword As String, ByRef lstVfdInfo As SortableBindingList(Of Class_VfdInfo), ByRef iIndex As Integer) As Boolean
        If sKeyword.Length > 0 Then
            For i As Integer = 1 To lstVfdInfo.Count
                If lstVfdInfo(i - 1).VfdComm.VfdUSB IsNot Nothing Then
                    If lstVfdInfo(i - 1).VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) = sKeyword Then
                        iIndex = (i - 1)
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' SubItems 2, 3 and 4 hold the serial, USB location and IP, the same positions that
    ''' CreateDataGridViewItem gives those grid columns.
    ''' </summary>
    Private Function SearchDevice(ByVal cItem As System.Windows.Forms.ListViewItem, ByRef lstVfdInfo As SortableBindingList(Of Class_VfdInfo), ByRef iIndex As Integer) As Boolean
        If cItem.SubItems(2).Text.Length > 0 Then
            For i As Integer = 1 To lstVfdInfo.Count
                If lstVfdInfo(i - 1).VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) = cItem.SubItems(2).Text Then
                    iIndex = i - 1
                    Return True
                End If
            Next
        End If

        Return If(RBtn_Ethernet.Checked, SearchDeviceEther(cItem.SubItems(4).Text, lstVfdInfo, iIndex), SearchDeviceUSB(cItem.SubItems(3).Text, lstVfdInfo, iIndex))
    End Function
    ''' <summary>
    ''' The serial number cell is tried first. An empty serial or no match falls back to the IP
    ''' address in Ethernet mode, or the USB location otherwise.
    ''' </summary>
    Private Function SearchDevice(ByVal cItem As System.Windows.Forms.DataGridViewRow, ByRef lstVfdInfo As SortableBindingList(Of Class_VfdInfo), ByRef iIndex As Integer) As Boolean
        ' Unlike the string overload, this serial pass does not require a VfdUSB object, so
        ' devices found over Ethernet can match here by serial.
        If cItem.Cells(ColumnIndex_e.SerialNumber).Value.ToString.Length > 0 Then
            For i As Integer = 1 To lstVfdInfo.Count
                If lstVfdInfo(i - 1).VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) = cItem.Cells(ColumnIndex_e.SerialNumber).Value.ToString Then
                    iIndex = i - 1
                    Return True
                End If
            Next
        End If

        Return If(RBtn_Ethernet.Checked, SearchDeviceEther(cItem.Cells(ColumnIndex_e.IpAddress).Value.ToString, lstVfdInfo, iIndex), SearchDeviceUSB(cItem.Cells(ColumnIndex_e.UsbLocation).Value.ToString, lstVfdInfo, iIndex))
    End Function

    ''' <summary>
    ''' Devices without a VfdUSB object are skipped, and the first location match wins.
    ''' </summary>
    Private Function SearchDeviceUSB(ByVal sKeyword As String, ByRef lstVfdInfo As SortableBindingList(Of Class_VfdInfo), ByRef iIndex As Integer) As Boolean
        For i As Integer = 1 To lstVfdInfo.Count
            If lstVfdInfo(i - 1).VfdComm.VfdUSB IsNot Nothing Then
                If lstVfdInfo(i - 1).VfdComm.VfdUSB.Location = sKeyword Then
                    iIndex = i - 1
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Devices without a VfdEthernet object are skipped, and the first IP match wins.
    ''' </summary>
    Private Function SearchDeviceEther(ByVal sKeyword As String, ByRef lstVfdInfo As SortableBindingList(Of Class_VfdInfo), ByRef iIndex As Integer) As Boolean
        For i As Integer = 1 To lstVfdInfo.Count
            If lstVfdInfo(i - 1).VfdComm.VfdEthernet IsNot Nothing Then
                If lstVfdInfo(i - 1).VfdComm.VfdEthernet.IpAddr = sKeyword Then
                    iIndex = i - 1
                    Return True
                End If
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Reports whether the adapter stored in _tEthernetAdapter is still present with the same IPv4
    ''' address. It checks the adapter name, then its DNS-eligible IPv4 unicast addresses, and
    ''' requires a non-empty physical address. Only the first adapter with the stored name is
    ''' examined.
    ''' </summary>
    Private Function ExistEthernetAdapter(ByRef stEthernetAdapter As Class_EthernetAdapter) As Boolean

        For Each adapter As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If adapter.Name = _tEthernetAdapter.AdapterName Then
                Dim adapterProperties As IPInterfaceProperties = adapter.GetIPProperties()
                Dim uniCast As UnicastIPAddressInformationCollection = adapterProperties.UnicastAddresses

                For Each uniCastIPInfo As UnicastIPAddressInformation In uniCast
                    If uniCastIPInfo.IsDnsEligible And uniCastIPInfo.Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                        If adapter.GetPhysicalAddress.ToString.Length > 0 Then
                            If _tEthernetAdapter.IpAddr = uniCastIPInfo.Address.ToString Then
                                Return True
                            End If
                        End If
                    End If
                Next
                Exit For
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks the adapter through ExistEthernetAdapter and returns that result. When the adapter is
    ''' gone, the passed record's fields are cleared and its timeouts reset to their defaults before
    ''' the text boxes are filled.
    ''' </summary>
    Private Function UpdateEthernetAdapter(ByRef stEthernetAdapter As Class_EthernetAdapter) As Boolean
        Dim bRetVal As Boolean

        bRetVal = ExistEthernetAdapter(stEthernetAdapter)
        With stEthernetAdapter
            If bRetVal = False Then
                .AdapterName = ""
                .AdapterDescription = ""
                .MacAddr = ""
                .IpAddr = ""
                .SubnetMask = ""
                .Timeout = DEFAULT_ETHERNET_TIMEOUT
                .ResetWaitTime = DEFAULT_ETHERNET_RESET_WAITTIME
                .SearchIpAddr1 = ""
                .SearchIpAddr2 = ""
                .SearchSubnetMask = ""
            End If

            ' The name box reads "Name (Description)", or just the name when the description is
            ' empty.
            TBox_AdapterName.Text = .AdapterName
            If .AdapterDescription.Length > 0 Then
                TBox_AdapterName.Text = TBox_AdapterName.Text & " (" & .AdapterDescription & ")"
            End If

            ' IPAddress.Parse gives four bytes for a dotted IPv4 string, and each byte fills one
            ' octet box. An empty stored IP clears all four boxes.
            If _tEthernetAdapter.IpAddr.Length > 0 Then
                Dim bytes As Byte() = IPAddress.Parse(_tEthernetAdapter.IpAddr).GetAddressBytes()
                TBox_IP_Addr1.Text = bytes(0).ToString()
                TBox_IP_Addr2.Text = bytes(1).ToString()
                TBox_IP_Addr3.Text = bytes(2).ToString()
                TBox_IP_Addr4.Text = bytes(3).ToString()
            Else
                TBox_IP_Addr1.Text = ""
                TBox_IP_Addr2.Text = ""
                TBox_IP_Addr3.Text = ""
                TBox_IP_Addr4.Text = ""
            End If
        End With
        Return bRetVal
    End Function

    ''' <summary>
    ''' Fills the file panel from _tVfdFile. Each firmware block's ucDisplayArea chooses its box,
    ''' areas other than 1 to 4 are ignored, and a later block with the same area overwrites an
    ''' earlier one.
    ''' </summary>
    Private Sub DispFileInformation()
        Dim i As Integer
        Dim eArea As Class_VfdInfo.DisplayArea_e

        TBox_Model.Text = ""
        TBox_Version1.Text = ""
        TBox_Version2.Text = ""
        TBox_Version3.Text = ""
        TBox_Version4.Text = ""

        TBox_Model.Text = _tVfdFile.stVfdInfoData.sModelName
        For i = 1 To _tVfdFile.aucFirmwareData.Length
            With _tVfdFile.aucFirmwareData(i - 1)
                eArea = CType(.ucDisplayArea, Class_VfdInfo.DisplayArea_e)
                Select Case eArea
                    Case Class_VfdInfo.DisplayArea_e.Area1
                        TBox_Version1.Text = Library.CreateRomNo(.stVersion, Class_Main.geInstallerMode)
                        ' TBox_Version gets the part before the decimal separator as two digits,
                        ' so "1.23" gives Val("1") and then "01". It is not cleared above, so it
                        ' keeps its old text when no separator is found.
                        Dim iSeparatorPosition As Integer = .stVersion.sLocalVersion.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                        If (iSeparatorPosition >= 0) Then
                            TBox_Version.Text = Format(Val(.stVersion.sLocalVersion.Substring(0, iSeparatorPosition)), "00")
                        End If
                    Case Class_VfdInfo.DisplayArea_e.Area2
                        TBox_Version2.Text = Library.CreateRomNo(.stVersion, Class_Main.geInstallerMode)
                    Case Class_VfdInfo.DisplayArea_e.Area3
                        TBox_Version3.Text = Library.CreateRomNo(.stVersion, Class_Main.geInstallerMode)
                    Case Class_VfdInfo.DisplayArea_e.Area4
                        TBox_Version4.Text = Library.CreateRomNo(.stVersion, Class_Main.geInstallerMode)
                    Case Else
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Makes sure sFileName names a log file that can be written to. A new file gets a header row
    ''' of eleven quoted resource labels. Because sFileName is passed ByRef, the caller sees any new
    ''' name chosen here.
    ''' </summary>
    Private Function CreateLogFile(ByRef sFileName As String) As Boolean
        If File.Exists(sFileName) = False Then
            Using swLogFile As New StreamWriter(sFileName, True, System.Text.Encoding.Default)
                swLogFile.WriteLine(
                        """" & My.Resources.IDS_LOG_DATE & """," &
                        """" & My.Resources.IDS_LOG_TIME & """," &
                        """" & My.Resources.IDS_LOG_STATUS & """," &
                        """" & My.Resources.IDS_LOG_VFD_MODEL & """," &
                        """" & My.Resources.IDS_LOG_SERIAL1 & """," &
                        """" & My.Resources.IDS_LOG_SERIAL2 & """," &
                        """" & My.Resources.IDS_LOG_VERSION_OLD & """," &
                        """" & My.Resources.IDS_LOG_VERSION_NEW & """," &
                        """" & My.Resources.IDS_LOG_PR_CLEAR & """," &
                        """" & My.Resources.IDS_LOG_ERR_CLEAR & """," &
                        """" & My.Resources.IDS_LOG_INTERFACE & """")
            End Using
            Return True
        Else
            Try
                ' Opening the file for write and closing it again only tests whether the file can
                ' be written. An open that fails, for example because another process holds the
                ' file, moves to a numbered name.
                Dim fs As New FileStream(sFileName, System.IO.FileMode.Open, FileAccess.Write)

                fs.Close()

                Return True
            Catch ex As Exception
                ' RightToLeft finds the last "_(digits)." in the path. "log.csv" becomes
                ' "log_(1).csv", then "log_(2).csv", and so on, recursing until a name opens.
                ' Convert.ToByte limits the counter to 255.
                Dim strMatch As Match = Regex.Match(sFileName, "_\(\d{1,}\)\.", RegexOptions.RightToLeft)
                Dim strNumber As String

                If strMatch.Success = False Then
                    sFileName = Path.GetDirectoryName(sFileName) & "\" & Path.GetFileNameWithoutExtension(sFileName) & "_(1)" & Path.GetExtension(sFileName)
                    Return CreateLogFile(sFileName)
                Else
                    strNumber = strMatch.Value
                    strNumber = strNumber.Replace("_(", "")
                    strNumber = strNumber.Replace(").", "")
                    strNumber = "_(" & (Convert.ToByte(strNumber) + 1).ToString & ")."
                    sFileName = sFileName.Replace(strMatch.Value, strNumber)
                    Return CreateLogFile(sFileName)
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Creates the folder if needed, makes sure the log and its header exist, and appends one CSV
    ''' row for the device.
    ''' </summary>
    Private Sub SaveLogData(ByVal sFileName As String, ByRef cVfdInfo As Class_VfdInfo)
        If Directory.Exists(Path.GetDirectoryName(sFileName)) = False Then
            Directory.CreateDirectory(Path.GetDirectoryName(sFileName))
        End If

        CreateLogFile(sFileName)

        With cVfdInfo
            Dim sCommType As String

            ' Any CommType other than Ethernet is logged with the USB label.
            If .VfdComm.CommType = Class_Communication.VfdCommType_e.COMM_TYPE_ETHER Then
                sCommType = My.Resources.IDS_LOG_INTERFACE_ETHERNET
            Else
                sCommType = My.Resources.IDS_LOG_INTERFACE_USB
            End If

            ' A successful install logs the success label and both the old and new version of area
            ' index 0.
            If .DeviceStatus = Class_VfdInfo.DeviceStatus_e.UpdateSuccessful Then
                Using swLogFile As New StreamWriter(sFileName, True, System.Text.Encoding.Default)
                    swLogFile.WriteLine(
                        """" & .InstallDate & """," &
                        """" & .InstallTime & """," &
                        """" & My.Resources.IDS_LOG_RESULT_SUCCESS & """," &
                        """" & .VfdComm.ModelName & """," &
                        """" & .VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) & """," &
                        """" & .VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_NO_DIFFERENT) & """," &
                        """" & Library.CreateRomNo(.VfdComm.VfdVersionOld(0), Class_Main.geInstallerMode) & """," &
                        """" & Library.CreateRomNo(.VfdComm.VfdVersion(0), Class_Main.geInstallerMode) & """," &
                        """" & .PrCleared.ToString & """," &
                        """" & .ErrCleared.ToString & """," &
                        """" & sCommType & """")
                End Using
            Else
                ' A failed install logs StatusMsg in the status column and an empty new-version
                ' field, so the row still has the same eleven columns as the header.
                Using swLogFile As New StreamWriter(sFileName, True, System.Text.Encoding.Default)
                    swLogFile.WriteLine(
                        """" & .InstallDate & """," &
                        """" & .InstallTime & """," &
                        """" & .StatusMsg & """," &
                        """" & .VfdComm.ModelName & """," &
                        """" & .VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_SERIAL) & """," &
                        """" & .VfdComm(Class_Communication.CommandIndex_e.MODEL_COMM_NO_DIFFERENT) & """," &
                        """" & Library.CreateRomNo(.VfdComm.VfdVersionOld(0), Class_Main.geInstallerMode) & """," &
                        """" & """," &
                        """" & .PrCleared.ToString & """," &
                        """" & .ErrCleared.ToString & """," &
                        """" & sCommType & """")
                End Using
            End If
        End With
    End Sub

End Class
