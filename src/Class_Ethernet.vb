' Wraps one UDP exchange with a network device. SendReceive puts a fixed 39-byte header in front
' of the caller's payload, patches a length and a rolling sequence number into it, and opens a UDP
' socket on LocalIpAddr. It then hands the packet to SendReceiveSub, which sends to IpAddr on port
' 5001 and, when a reply is wanted, receives one datagram, checks its sequence number and strips
' its 41-byte header. The async callbacks report only through the shared _SndStatus, _RcvStatus
' and _RcvData fields, which the sender polls, so one instance must not run two exchanges at once.
Option Strict On
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Public Class Class_Ethernet
	Implements IComparable

#Region "クラス定数定義"
    ' *********************************************************************************************************************
    ' 定数定義
	' *********************************************************************************************************************
	Const REMOTE_UDP_PORT As UShort = 5001
#End Region

#Region "クラス変数定義"
    ' Ethernet ｲﾝﾀｰﾌｪｰｽ
    Public Property LocalMacAddr As String = ""
    Public Property LocalIpAddr As String = ""
    Public Property LocalSubNetMask As String = ""

    ' Ethernetから取得した情報
    Public Property HostName As String = ""
    Public Property MacAddr As String = ""
    Public Property IpAddr As String = ""
    Public Property IpAddrDuplicate As Boolean = False
    Public Property SubNetMask As String = ""
    Public Property DefaultGateway As String = ""
    Public Property NetworkNo As Byte = 1        ' ローカルネットを想定
    Public Property StationNo As Byte = 0        ' ハード的に０固定
    Public Property ModelCode As UInteger = 0
    Public Property IsCommunicationEnable As Boolean = True   ' True:通信対象  False:通信対象でない

    ' 通信設定
    Public Property Timeout As UShort = 1000
    ''' <summary>
    ''' Last sequence number sent. It is incremented before each packet, so the first packet carries
    ''' 1, and it wraps from 65535 back to 1 without reusing 0. A reply is accepted only if it
    ''' echoes this value.
    ''' </summary>
    Private _AppSeqNo As UShort = 0
#End Region

#Region "SendReceive変数定義"
    ''' <summary>
    ''' Holds the socket and local endpoint for the current exchange; OpenUdpPort creates it and
    ''' both Begin calls pass it to their callbacks.
    ''' </summary>
    Private _UdpState As UdpState   ' 受信時にデータを渡すための変数

    ''' <summary>
    ''' Set by SendCallBack; SendReceiveSub keeps polling while it is still NotExecute.
    ''' </summary>
    Private _SndStatus As UdpClientResult_e     ' 送信完了フラグ
    Private _RcvStatus As UdpClientResult_e     ' 受信完了フラグ
    ''' <summary>
    ''' Raw reply datagram stored by ReceiveCallBack; its first 41 bytes are header.
    ''' </summary>
    Private _RcvData As Byte()                  ' 取得データ
#End Region

#Region "接続からの基本データ ='W' ｼﾘｱﾙ番号指定"
    ''' <summary>
    ''' Copied in front of every payload; SendReceive changes only the copy, never this array.
    ''' </summary>
    Private BaseData As Byte() = New Byte() {&H57, &H0, &H0, &H0, &H0, &H11, &H11, &H7, &H0, &H0, &HFF, &HFF, &H3, &H0, &H0, &HFE, &H3, &H0, &H0, &H24, &H0, &H1C, &HA8, &HA, &H8, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H4, &HE, &H9, &H23, &H0, &H0, &H0}
#End Region


#Region "コンストラクタ"
	' *********************************************************************************************************************
	' コンストラクタ
	' *********************************************************************************************************************
	Public Sub New()
	End Sub
#End Region

#Region "クローン処理"
    ' *********************************************************************************************************************
    ' クローン処理
    ' *********************************************************************************************************************
    Public Function Clone() As Class_Ethernet
        ' MemberwiseClone is shallow: the clone shares the BaseData array and the UdpClient
        ' reference held in _UdpState, but gets its own sequence counter and status fields.
        Return CType(MemberwiseClone(), Class_Ethernet)
    End Function
#End Region

#Region "比較処理"
    ' *********************************************************************************************************************
    ' 比較処理
    ' *********************************************************************************************************************
	Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
		If (obj Is Nothing) Then Return 1

		If Me.GetType IsNot obj.GetType Then Throw New ArgumentException("別の型とは比較できません。", "obj")

		Return Me.IpAddr.CompareTo(CType(obj, Class_Ethernet).IpAddr)
		
	End Function
#End Region


#Region "UDPポートをオープンする"
	Private Sub OpenUdpPort(ulTimeout As Integer)
	
		' UDP接続用設定
		With _UdpState
			' Port 0 lets the system pick a free local port; an unparseable LocalIpAddr makes
			' Parse throw, and SendReceive does not catch that.
			.EndPoint = New IPEndPoint(IPAddress.Parse(Me.LocalIpAddr), 0)
			.UdpClient = New UdpClient(.EndPoint)
			.UdpClient.Client.ReceiveTimeout = CInt(ulTimeout)
		End With
	End Sub
#End Region
	
#Region "UDPポートをクローズする"
	Private Sub CloseUdpPort()
		With _UdpState
			If .UdpClient.Client IsNot Nothing Then .UdpClient.Close()
		End With
	End Sub
#End Region

	
#Region "通信パケットを組み立てて送受信する"
	' *********************************************************************************************************************
	' 通信パケットを組み立てて送受信する
    ' Note: Class_Ethernetはこの処理を内部で完結することとする　（DigitS等と表現が異なる）
	' *********************************************************************************************************************
	Public Function SendReceive(ByRef aSndBytes() As Byte, ByRef aRcvBytes() As Byte, ByRef ulRcvSize As Integer, Optional ulTimeout As Integer = 0) As Class_Communication.ErrorCode_e

		' 送受信用ﾌﾗｸﾞ初期化
		_SndStatus = UdpClientResult_e.NotExecute
		_RcvStatus = UdpClientResult_e.NotExecute

		' Replaces the previous reply with a one-byte placeholder, so a failed receive cannot hand
		' back data from an earlier exchange; the later length check rejects it.
		_RcvData = New Byte(0) {}
		
		' ベースデータ作成() + 送信パケット
		Dim aSendPacket = New Byte(0 To Me.BaseData.Length + aSndBytes.Length - 1) {}

		Array.Copy(Me.BaseData, 0, aSendPacket, 0, BaseData.Length)
		' The payload starts at offset 39, directly after the header.
		Array.Copy(aSndBytes, 0, aSendPacket, BaseData.Length, aSndBytes.Length)
	
		' データ長を再計算
		aSendPacket(19) = CByte((18 + aSndBytes.Length) And &HFF)    ' リクエスト部データ長(L)
		' The length field is 18 plus the payload size, little-endian: a 10-byte payload gives 28,
		' so byte 19 becomes 0x1C and byte 20 becomes 0.
		aSendPacket(20) = CByte((18 + aSndBytes.Length) >> 8)        ' リクエスト部データ長(H)

		' アプリケーションシーケンス番号をインクリメント
		If Me._AppSeqNo = &HFFFF Then
			Me._AppSeqNo = 1
		Else
			Me._AppSeqNo += CType(1, UShort)
		End If
	
		' アプリケーションシーケンス番号をセット
		aSendPacket(35) = CByte(Me._AppSeqNo And &HFF)
		' The sequence number goes little-endian into bytes 35 and 36, so 0x1234 writes 0x34 and
		' then 0x12.
		aSendPacket(36) = CByte((Me._AppSeqNo And &HFF00) >> 8)
	
		' A timeout of 0 means the Timeout property.
		If ulTimeout = 0 Then
			' The same value bounds the send wait, the receive wait and the socket's
			' ReceiveTimeout.
			ulTimeout = Me.Timeout
		End If

		OpenUdpPort(ulTimeout)

		SendReceive = SendReceiveSub(aSendPacket, aRcvBytes, ulRcvSize, ulTimeout)

		' Runs whichever return path SendReceiveSub takes, so the socket opened for this call is
		' released.
		CloseUdpPort()

	End Function
#End Region
	
#Region "通信、受信"
	' *********************************************************************************************************************
	' 通信、受信
	' *********************************************************************************************************************
	Private Function SendReceiveSub(ByRef aSndData() As Byte, ByRef aRcvBytes() As Byte, ByRef ulRcvSize As Integer, ulTimeout As Integer) As Class_Communication.ErrorCode_e
	
		' Without a client, returns a communication error and sends nothing.
		If _UdpState.UdpClient Is Nothing Then Return Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
	
		Try
			' ulTimeout is in milliseconds.
			If Not _UdpState.UdpClient.BeginSend(aSndData, aSndData.Length, IpAddr, REMOTE_UDP_PORT, AddressOf SendCallBack, _UdpState).AsyncWaitHandle.WaitOne(System.TimeSpan.FromMilliseconds(ulTimeout)) Then
				Return Class_Communication.ErrorCode_e.VFD_TIMEOUT_ERR
			End If
	
			' The callback stores its result apart from the wait handle, so this loop pumps the UI
			' message queue until SendCallBack has set _SndStatus.
			While _SndStatus = UdpClientResult_e.NotExecute
				System.Windows.Forms.Application.DoEvents()
			End While
		Catch ex As Exception
			Return Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
		End Try
	
		' 問い合わせデータが受信する場合
		If _SndStatus = UdpClientResult_e.Executed Then
			' On entry ulRcvSize acts only as a flag: zero or less skips the receive and reports
			' success. After a good reply it is overwritten with the payload length.
			If ulRcvSize > 0 Then
				Try
					If Not _UdpState.UdpClient.BeginReceive(AddressOf ReceiveCallBack, _UdpState).AsyncWaitHandle.WaitOne(System.TimeSpan.FromMilliseconds(ulTimeout)) Then
						Return Class_Communication.ErrorCode_e.VFD_TIMEOUT_ERR
					End If
	
					While _RcvStatus = UdpClientResult_e.NotExecute
						System.Windows.Forms.Application.DoEvents()
					End While
				Catch ex As Exception
					Return Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
				End Try
	
				If _RcvStatus = UdpClientResult_e.Executed Then
					If _RcvData.Length > 41 Then
						' The reply's sequence number is read little-endian from bytes 37 and 38
						' and must equal the one just sent.
						Dim usAppSeqNo As UShort = CType(_RcvData(38) * 256 + _RcvData(37), UShort)
						If usAppSeqNo = _AppSeqNo Then
							' Everything after the 41-byte header is returned, so a 50-byte
							' datagram yields 9 bytes. The length test above needs at least 42
							' bytes, so the result is never empty.
							ReDim aRcvBytes(0 To _RcvData.Length - 41 - 1)
							Array.Copy(_RcvData, 41, aRcvBytes, 0, aRcvBytes.Length)
							ulRcvSize = aRcvBytes.Length
						Else
							_RcvStatus = UdpClientResult_e.ErrorApsNotMatch
						End If
					Else
						_RcvStatus = UdpClientResult_e.ErrorRcvLength
					End If
				End If
	
				' Maps receive outcomes to caller codes. A short reply gives VFD_BASE_ERR and a
				' socket exception is reported as a timeout. A sequence mismatch or any other
				' failure gives VFD_COMMUNICATION_ERR.
				Select Case _RcvStatus
					Case UdpClientResult_e.ErrorRcvLength
						Return Class_Communication.ErrorCode_e.VFD_BASE_ERR
					Case UdpClientResult_e.ExceptionSocket
						Return Class_Communication.ErrorCode_e.VFD_TIMEOUT_ERR
					Case UdpClientResult_e.Executed
						'正常処理
					Case Else
						Return Class_Communication.ErrorCode_e.VFD_COMMUNICATION_ERR
				End Select
			End If
		End If
	
		' Returned after a full exchange and also for a send-only call where ulRcvSize was not
		' positive.
		Return Class_Communication.ErrorCode_e.WD_USBD_STATUS_SUCCESS
	
	End Function
#End Region

#Region "非同期送信コールバック関数"
	' *********************************************************************************************************************
	' 非同期送信コールバック関数
	' *********************************************************************************************************************
	Private Sub SendCallBack(ByVal ar As System.IAsyncResult)
		Dim state As UdpState = CType(ar.AsyncState, UdpState)
		If state.UdpClient.Client Is Nothing Then Return

		Try
			' EndSend rethrows any send failure. Each exception type maps to its own status, which
			' ends the polling loop in SendReceiveSub.
			state.UdpClient.EndSend(ar)
			_SndStatus = UdpClientResult_e.Executed
		Catch ex As SocketException
			_SndStatus = UdpClientResult_e.ExceptionSocket
		Catch ex As ObjectDisposedException
			_SndStatus = UdpClientResult_e.ExceptionObjectDisposed
		Catch ex As InvalidOperationException
			_SndStatus = UdpClientResult_e.ExceptionInvalidOperation
		Catch ex As ArgumentException
			_SndStatus = UdpClientResult_e.ExceptionArgument
		Catch ex As Exception
			_SndStatus = UdpClientResult_e.Exception
		End Try
	End Sub
#End Region

#Region "非同期受信コールバック関数"
	' *********************************************************************************************************************
	' 非同期受信コールバック関数
	' *********************************************************************************************************************
	Private Sub ReceiveCallBack(ByVal ar As System.IAsyncResult)
		Dim state As UdpState = CType(ar.AsyncState, UdpState)
		If state.UdpClient.Client Is Nothing Then Return

		Try
			' EndReceive writes the sender's address into state.EndPoint. Because state is an
			' unboxed copy of the structure, _UdpState.EndPoint keeps the local endpoint.
			_RcvData = state.UdpClient.EndReceive(ar, state.EndPoint)
			_RcvStatus = UdpClientResult_e.Executed
		Catch ex As SocketException
			_RcvStatus = UdpClientResult_e.ExceptionSocket
		Catch ex As ObjectDisposedException
			_RcvStatus = UdpClientResult_e.ExceptionObjectDisposed
		Catch ex As InvalidOperationException
			_RcvStatus = UdpClientResult_e.ExceptionInvalidOperation
		Catch ex As ArgumentException
			_RcvStatus = UdpClientResult_e.ExceptionArgument
		Catch ex As Exception
			_RcvStatus = UdpClientResult_e.Exception
		End Try
	End Sub
#End Region

    ' ==============================================================================
    ' 非同期データ受信処理用の列挙型定義
    ' ==============================================================================
    Private Enum UdpClientResult_e As Integer
        ''' <summary>
        ''' NotExecute is the value the polling loops wait on. Callbacks and the reply checks
        ''' replace it with Executed or a negative failure code.
        ''' </summary>
        NotExecute = 0                          ' 未実施

        Executed = 1                            ' 完了
        Exception = -1                          ' Exception(Exeptionハンドルに行ったが処理しなかった場合) 
        ExceptionArgumentNull = -2              ' ArgumentNullException
        ExceptionArgument = -3                  ' ArgumentException
        ExceptionInvalidOperation = -4          ' InvalidOperationException
        ExceptionSocket = -5                    ' SocketException
        ExceptionObjectDisposed = -6            ' ObjectDisposedException
        ErrorApsNotMatch = -10                  ' APSが一致しない
        ErrorRcvLength = -20                    ' 受信データ長さエラー
        ErrorTimeOut = -30                      ' タイムアウト
    End Enum
	
    ' ==============================================================================
	' 非同期データ受信処理用の構造体定義
    ' ==============================================================================
	Private Structure UdpState
		''' <summary>
		''' The structure is boxed as the async state of each Begin call, so every callback gets its
		''' own copy of these two references.
		''' </summary>
		Public UdpClient As UdpClient
		Public EndPoint As IPEndPoint
	End Structure
End Class
