' Wraps a USB device from the WD_API library for a framed request and reply exchange. The
' constructor records the device's IDs and location and picks its in and out pipes.
' DataSendReceive needs both pipes, hands the request to SendReceive, then checks the reply
' according to the application type in the request's first byte. SendReceive splits the request
' into packets of at most 64 bytes: a 3-byte header (data type, sequence number, payload length)
' plus up to 61 payload bytes. It then rebuilds the reply from incoming packets until one carries
' the final sequence number.
Imports WD_API

<Serializable>
Public Class Class_Usb
    ''' <summary>
    ''' Header and payload together fit in MAX_PACKET_SIZE, so each packet carries at most 64 - 3 =
    ''' 61 payload bytes.
    ''' </summary>
    Private Const USB_HEADER_SIZE As Byte = 3
    Private Const MAX_PACKET_SIZE As Byte = &H40
    ''' <summary>
    ''' Sequence number marking the last packet in either direction; earlier outgoing packets carry
    ''' their index instead.
    ''' </summary>
    Private Const SQNO_FINAL As Byte = &HFF
    ''' <summary>
    ''' Data type byte sent in every request packet by DataSendReceive; each reply packet must echo
    ''' it in its first byte.
    ''' </summary>
    Private Const DTYPE_INV As Byte = &H2
    Private Const DTYPE_BUSY As Byte = &HFF

    Private _pDev As Class_UsbDevice
    Private _pInPipe As Class_UsbPipe
    Private _pOutPipe As Class_UsbPipe
    Private _sVendorID As String
    Private _sProductID As String
    Private _sLocation As String       'The location information of the USB device

    Public Property Device As Class_UsbDevice
        Get
            Return _pDev
        End Get
        Set(value As Class_UsbDevice)
            _pDev = value
        End Set
    End Property

    Public ReadOnly Property InPipe As Class_UsbPipe
        Get
            Return _pInPipe
        End Get
    End Property

    Public ReadOnly Property OutPipe As Class_UsbPipe
        Get
            Return _pOutPipe
        End Get
    End Property

    Public ReadOnly Property VendorID As String
        Get
            Return _sVendorID
        End Get
    End Property
    Public ReadOnly Property ProductID As String
        Get
            Return _sProductID
        End Get
    End Property
    Public ReadOnly Property Location As String
        Get
            Return _sLocation
        End Get
    End Property

    Public Sub New(ByRef pDev As Class_UsbDevice)
        ' With no device every field stays Nothing, so DataSendReceive later returns
        ' WD_USBD_STATUS_INVALID_PIPE_HANDLE.
        If pDev Is Nothing Then
            Return
        End If
        _pDev = pDev
        _sVendorID = "0x" + pDev.VendorID().ToString("X4")
        _sProductID = "0x" + pDev.ProductID().ToString("X4")
        _sLocation = pDev.DeviceLocationInfo.Trim({" "c, ControlChars.NullChar})

        Dim pPipesList As Class_UsbPipeList = _pDev.GetPipesList
        ' If the list holds several pipes of one direction, the last one listed is kept.
        For Each pPipe As Class_UsbPipe In pPipesList
            If pPipe.IsPipeDirectionIn Then
                _pInPipe = pPipe
            ElseIf pPipe.IsPipeDirectionOut Then
                _pOutPipe = pPipe
            End If
        Next
    End Sub

    ''' <summary>
    ''' aucSendData must hold at least one byte. A positive ulRcvSize asks for a reply, and on
    ''' success it comes back as the number of bytes actually received.
    ''' </summary>
    Public Function DataSendReceive(ByRef aucSendData As Byte(), ulSndSize As Integer, ByRef aucRcvData As Byte(), ByRef ulRcvSize As Integer, Optional ulTimeout As Integer = 0) As Class_Communication.ErrorCode_e
        Dim eAppType As Class_Communication.AppType_e
        Dim eSndResult As Class_Communication.ErrorCode_e

        eAppType = CType(aucSendData(0), Class_Communication.AppType_e)
        If (_pInPipe Is Nothing) Or (_pOutPipe Is Nothing) Then
            DataSendReceive = Class_Communication.ErrorCode_e.WD_USBD_STATUS_INVALID_PIPE_HANDLE
        Else
            eSndResult = SendReceive(DTYPE_INV, aucSendData, ulSndSize, aucRcvData, ulRcvSize, ulTimeout)
            If eSndResult <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                DataSendReceive = eSndResult
            Else
                Select Case eAppType
                    Case Class_Communication.AppType_e.APP_TYPE_VFD
                        ' A VFD reply of 1 to 4 bytes is too short to hold the control code at
                        ' index 4 and gives VFD_DATA_NONE, while an empty reply is accepted.
                        If ulRcvSize > 4 Then    'Has response
                            Select Case CType(aucRcvData(4), Class_Communication.ControlCode_e)
                                Case Class_Communication.ControlCode_e.ENQ, Class_Communication.ControlCode_e.ACK
                                    'do nothing

                                Case Class_Communication.ControlCode_e.NAK
                                    ' A NAK maps to VFD_BASE_ERR plus the two-byte value read by
                                    ' Library.GetUintData at offset 7.
                                    DataSendReceive = CType(Class_Communication.ErrorCode_e.VFD_BASE_ERR + Library.GetUintData(aucRcvData, 7, 2), Class_Communication.ErrorCode_e)
                                    Exit Function
                                ' For STX, the checksum from offset 5 over ulRcvSize - 4 bytes,
                                ' cut to its low byte, must equal the two-byte value held in the
                                ' last two bytes.
                                Case Class_Communication.ControlCode_e.STX
                                    'CheckSum process
                                    If (Library.CreateCheckSum(aucRcvData, 5, CInt(ulRcvSize - 4)) And &HFF&) <> Library.GetUintData(aucRcvData, ulRcvSize - 2, 2) Then
                                        DataSendReceive = Class_Communication.ErrorCode_e.VFD_SUMCHECK_ERR
                                        Exit Function
                                    End If
                                Case Else 'format check?
                                    DataSendReceive = Class_Communication.ErrorCode_e.VFD_PROTOCOL_NG_ERR
                                    Exit Function
                            End Select
                        ElseIf ulRcvSize = 0 Then         'Nothing receive
                            'do nothing
                        Else
                            DataSendReceive = Class_Communication.ErrorCode_e.VFD_DATA_NONE
                            Exit Function
                        End If
                    Case Class_Communication.AppType_e.APP_TYPE_UPDATE
                        If ulRcvSize > 4 Then    'Has response
                            Select Case CType(aucRcvData(4), Class_Communication.UpdateControlCode_e)
                                Case Class_Communication.UpdateControlCode_e.NAK
                                    ' The error number is bytes 10 and 11 taken high byte first;
                                    ' for example 0x01 and 0x02 give VFD_BASE_ERR + 258.
                                    DataSendReceive = CType(Class_Communication.ErrorCode_e.VFD_BASE_ERR + aucRcvData(10) * 256 + aucRcvData(11), Class_Communication.ErrorCode_e)
                                    Exit Function
                            End Select
                        End If
                    Case Class_Communication.AppType_e.APP_TYPE_USB
                End Select
                ' Reached for ENQ, ACK, a valid STX, an empty VFD reply, any update reply that is
                ' not a NAK and the USB type.
                DataSendReceive = eSndResult

            End If
        End If
    End Function

    ''' <summary>
    ''' Sends with the given data type and, when ulRcvSize is positive, reads the reply into
    ''' aucRcvData, resizing it to fit.
    ''' </summary>
    Private Function SendReceive(ucDType As Byte, ByRef aucSndData() As Byte, ulSndSize As Integer, ByRef aucRcvData() As Byte, ByRef ulRcvSize As Integer, Optional ulTimeout As Integer = 0) As Class_Communication.ErrorCode_e
        Dim ucLoop As Byte
        Dim aucOvlp() As Byte = Nothing
        Dim aucUsbHeader() As Byte
        Dim uiTransferred As UInteger
        Dim aucUsbRecv() As Byte
        Dim uiOffset As Integer = 0
        Dim uiUsbTransferred As UInteger
        Dim ulRcvIndex As Integer = 0
        Dim bIsInBulk As Boolean
        Dim uiReserved As UInteger = 0
        Dim eResult As Class_Communication.ErrorCode_e

        On Error GoTo ErrorExit
        ' A timeout of zero means the default TIME_OUT_1000ms, used for each single transfer.
        If ulTimeout = 0 Then
            ulTimeout = Class_Communication.TIME_OUT_1000ms
        End If
        ' 64 elements, exactly one full packet.
        ReDim aucUsbHeader(USB_HEADER_SIZE + MAX_PACKET_SIZE - USB_HEADER_SIZE - 1)
        '
        '   Halt NetUSB transfer
        '
        If _pOutPipe.IsInUse Then
            _pOutPipe.HaltTransferOnPipe()
        End If
        If _pInPipe.IsInUse Then
            _pInPipe.HaltTransferOnPipe()
        End If
        '
        '   Send data to USB device
        '
        bIsInBulk = False
        aucUsbHeader(0) = ucDType
        Do
            ' Example with 150 bytes: offset 0 goes out with sequence 0 and 61 bytes, offset 61
            ' with sequence 1 and 61 bytes, and offset 122 with sequence 0xFF and the remaining 28
            ' bytes.
            If (ulSndSize - uiOffset) > MAX_PACKET_SIZE - USB_HEADER_SIZE Then
                aucUsbHeader(1) = uiOffset \ (MAX_PACKET_SIZE - USB_HEADER_SIZE)
                aucUsbHeader(2) = MAX_PACKET_SIZE - USB_HEADER_SIZE
            Else
                aucUsbHeader(1) = SQNO_FINAL
                aucUsbHeader(2) = CByte(ulSndSize - uiOffset)
            End If
            Array.Copy(aucSndData, uiOffset, aucUsbHeader, USB_HEADER_SIZE, aucUsbHeader(2))
            ucLoop = 1
            Do
                ' Each packet gets up to 10 attempts; if all of them fail, the last failing status
                ' is returned.
                eResult = CType(_pOutPipe.UsbPipeTransfer(bIsInBulk, uiReserved, aucUsbHeader, CByte(aucUsbHeader(2) + USB_HEADER_SIZE), uiTransferred, aucOvlp, CType(ulTimeout, UInteger)), Class_Communication.ErrorCode_e)
                If eResult = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    Exit Do
                Else
                    ucLoop += 1
                End If
            Loop While ucLoop <= 10
            If eResult <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                SendReceive = eResult
                Exit Function
            Else
                ' The offset advances by the bytes actually sent minus the header. A ulSndSize of
                ' zero sends one empty final packet and ends the loop.
                uiOffset += CInt(uiTransferred - USB_HEADER_SIZE)
            End If
        Loop Until ulSndSize = uiOffset

        ReDim aucUsbRecv(USB_HEADER_SIZE + MAX_PACKET_SIZE - USB_HEADER_SIZE - 1)
        ' When no reply is requested, ulRcvSize and aucRcvData are left as they were passed.
        If ulRcvSize > 0 Then 'Data should be received
            bIsInBulk = True
            Do
                ucLoop = 1
                Do
                    eResult = CType(_pInPipe.UsbPipeTransfer(bIsInBulk, uiReserved, aucUsbRecv, MAX_PACKET_SIZE, uiUsbTransferred, aucOvlp, CType(ulTimeout, UInteger)), Class_Communication.ErrorCode_e)
                    If eResult = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                        Exit Do
                    Else
                        ucLoop += 1
                    End If
                Loop While ucLoop <= 10
                If eResult <> Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS Then
                    SendReceive = eResult
                    Exit Function
                ElseIf aucUsbRecv(0) <> ucDType Then
                    SendReceive = Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
                    Exit Function
                End If
                ' The buffer grows by each packet's payload, so packets must arrive in order;
                ' their sequence numbers are not checked.
                ReDim Preserve aucRcvData(ulRcvIndex + uiUsbTransferred - USB_HEADER_SIZE - 1)
                Array.Copy(aucUsbRecv, USB_HEADER_SIZE, aucRcvData, ulRcvIndex, uiUsbTransferred - USB_HEADER_SIZE)
                ulRcvIndex += CInt(uiUsbTransferred - USB_HEADER_SIZE)
            Loop While aucUsbRecv(1) <> SQNO_FINAL    'No.Data must end loop
            ' Gives the exact received length; a reply that carried no payload leaves an empty
            ' array.
            ReDim Preserve aucRcvData(ulRcvIndex - 1)
            ulRcvSize = ulRcvIndex      'Write back the actual receive length
        End If

        SendReceive = Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS
        Exit Function

ErrorExit:
        ' A transfer shorter than the header, or a copy or resize that fails, ends the exchange.
        SendReceive = Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
    End Function

End Class
