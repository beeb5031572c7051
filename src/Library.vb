' Collects shared helpers for a device-tool GUI. Integers are packed into and read out of byte
' arrays in big-endian order, with a cursor passed ByRef and advanced past each field. INI text is
' parsed into nested dictionaries, then either applied straight to form controls by name or split
' into the arrays of LanguageData_t, which GetIniValue, SetControlLanguage and
' SetMenustripLanguage later read. The native signature and decryption entry points are wrapped so
' that managed arrays are copied into CoTaskMem buffers and copied back. The only module-level
' state is the viewer process that OpenEManual starts.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Diagnostics

Public Module Library

#Region "列挙体定義"
    ''' <summary>
    ''' Values are the ASCII control characters of the same names, so they can be cast to Byte and
    ''' written with SetData08.
    ''' </summary>
    Public Enum ControlCode As Integer
        STX = &H2
        ETX = &H3
        ENQ = &H5
        ACK = &H6
        LF = &HA
        CR = &HD
        NAK = &H15
    End Enum

    ''' <summary>
    ''' Chooses whether GetFilenameDialog creates a SaveFileDialog or an OpenFileDialog.
    ''' </summary>
    Public Enum DialogType As Integer
        FileOpen
        FileSave
    End Enum
#End Region


#Region "構造体定義"
    ''' <summary>
    ''' 言語構造体
    ''' </summary>
    Public Structure LanguageData_t
        ''' <summary>言語ファイルパス</summary>
        Public sLanguageFilePath As String
        ''' <summary>言語データ</summary>
        Public astLanguage() As Class_VfdInfo.IniData_t
        ''' <summary>メニューアイテムメッセージデータ</summary>
        Public astMenuItemMessage() As Class_VfdInfo.IniData_t
        ''' <summary>リストビューアイテムメッセージデータ</summary>
        Public astListViewItemMessage() As Class_VfdInfo.IniData_t
        ''' <summary>UPDATEステータスウィンドウのメッセージデータ</summary>
        Public astUpdateStatusMessage() As Class_VfdInfo.IniData_t
        ''' <summary>その他メッセージデータ</summary>
        Public astOtherMessage() As Class_VfdInfo.IniData_t
        ''' <summary>メインウィンドウメッセージデータ</summary>
        Public astMainWindow() As Class_VfdInfo.IniData_t
        ''' <summary>イーサネットアダプタ選択ダイアログメッセージデータ</summary>
        Public astEtherAdapterDialog() As Class_VfdInfo.IniData_t
        ''' <summary>検索ノード設定メッセージデータ</summary>
        Public astSearchNodeSettingDialog() As Class_VfdInfo.IniData_t
        ''' <summary>ノード検索メッセージデータ</summary>
        Public astSearchNodeDialog() As Class_VfdInfo.IniData_t
        ''' <summary>バージョン情報ダイアログメッセージデータ</summary>
        Public astVersionDialog() As Class_VfdInfo.IniData_t
        ''' <summary>e-Manualデータ</summary>
        Public astEManual As Class_VfdInfo.IniData_t()
    End Structure
#End Region


    ''' <summary>
    ''' Native signature check. VerifyDigitalSignature passes it two 32-byte buffers and a message
    ''' buffer with its length, and returns its Short result unchanged.
    ''' </summary>
    Public Declare Auto Function VerifySignature Lib "VFD_Lib.dll" Alias "VerifySignature" (ByVal idx As Byte,
                                                                                            ByVal pS As IntPtr,
                                                                                            ByVal pE As IntPtr,
                                                                                            ByVal pM As IntPtr,
                                                                                            ByVal mlen As UInteger) As Short

    ''' <summary>
    ''' Native decryption that works in place on data. The UInteger it returns is the number of
    ''' result bytes that Decrypt then copies back out of the same buffer.
    ''' </summary>
    Public Declare Auto Function DecryptFile _
                        Lib "VFD_Lib.dll" Alias "DecryptFile" (ByVal IV As IntPtr, ByVal data As IntPtr, ByVal dataLen As UInteger) As UInteger

    ''' <summary>
    ''' Has the same shape as DecryptFile but comes from the second library. DecryptVfdFirmware uses
    ''' it with the same buffer handling.
    ''' </summary>
    Public Declare Auto Function DecryptFirmware _
                        Lib "VFD_Lib2.dll" Alias "DecryptFirmware" (ByVal IV As IntPtr, ByVal data As IntPtr, ByVal dataLen As UInteger) As UInteger

    ''' <summary>
    ''' Holds the viewer process last started by OpenEManual. Each successful call replaces it.
    ''' </summary>
    Private _process As Process

    ''' <summary>
    ''' データをリミット値にする
    ''' </summary>
    ''' <param name="iData">[in]対象データ</param>
    ''' <param name="iMin">[in]リミットの下限</param>
    ''' <param name="iMax">[in]リミットの上限</param>
    ''' <param name="iDefault">[in]上下限外の場合のデフォルト値</param>
    ''' <returns>リミット適用後データ（範囲内の場合は引数iData、上下限外の場合は引数iDefault）</returns>
    Public Function LimitValue(ByVal iData As Integer, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iDefault As Integer) As Integer
        ' Both bounds are inclusive. For example, LimitValue(5, 0, 3, 1) returns 1 and
        ' LimitValue(3, 0, 3, 1) returns 3. If iMin is greater than iMax, every input gets
        ' iDefault.
        If (iMin <= iData And iData <= iMax) Then
            Return iData
        Else
            Return iDefault
        End If
    End Function


#Region "配列データ設定・取得について"
    ''' <summary>
    ''' byteデータ書き込み
    ''' </summary>
    ''' <param name="aucDst">[in/out]書き込み先</param>
    ''' <param name="ulIndex">[in/out]書き込み先開始位置。書き込み後インデックス位置になる</param>
    ''' <param name="ucData">[in]データ</param>
    Public Sub SetData08(ByRef aucDst() As Byte, ByRef ulIndex As Integer, ByVal ucData As Byte)
        ' An index past the end throws IndexOutOfRangeException before the cursor moves, so the
        ' cursor only ever points just past bytes that were really written.
        aucDst(ulIndex) = ucData
        ulIndex += 1
    End Sub


    ''' <summary>
    ''' ushortデータ書き込み（byte数指定）
    ''' </summary>
    ''' <param name="aucDst">[in/out]書き込み先</param>
    ''' <param name="ulIndex">[in/out]書き込み先開始位置。書き込み後インデックス位置になる</param>
    ''' <param name="ucData1">[in]データ</param>
    ''' <param name="ucData2">[in]データ</param>
    Public Sub SetData16(ByRef aucDst() As Byte, ByRef ulIndex As Integer, ByVal ucData1 As Byte, ByVal ucData2 As Byte)
        ' Writes the two bytes in argument order with no byte-order handling, so the caller
        ' decides which byte is high.
        aucDst(ulIndex + 0) = ucData1
        aucDst(ulIndex + 1) = ucData2
        ulIndex += 2
    End Sub


    ''' <summary>
    ''' ushortデータ書き込み
    ''' </summary>
    ''' <param name="aucDst">[in/out]書き込み先</param>
    ''' <param name="ulIndex">[in/out]書き込み先開始位置。書き込み後インデックス位置になる</param>
    ''' <param name="usData">[in]データ</param>
    Public Sub SetData16(ByRef aucDst() As Byte, ByRef ulIndex As Integer, ByVal usData As UShort)
        ' Big-endian: 0x1234 writes 0x12 then 0x34. Each masked and shifted value is at most 255,
        ' so the implicit narrowing to Byte always fits.
        aucDst(ulIndex + 0) = CInt((usData And &HFF00) >> 8)
        aucDst(ulIndex + 1) = CInt((usData And &HFF) >> 0)
        ulIndex += 2
    End Sub


    ''' <summary>
    ''' ulongデータ書き込み
    ''' </summary>
    ''' <param name="aucDst">[in/out]書き込み先</param>
    ''' <param name="ulIndex">[in/out]書き込み先開始位置。書き込み後インデックス位置になる</param>
    ''' <param name="ulData">[in]データ</param>
    Public Sub SetData32(ByRef aucDst() As Byte, ByRef ulIndex As Integer, ByVal ulData As UInteger)
        ' Big-endian, most significant byte first: 0x12345678 becomes 12 34 56 78 at
        ' ulIndex..ulIndex+3.
        aucDst(ulIndex + 0) = CInt((ulData And &HFF000000UI) >> 24)
        aucDst(ulIndex + 1) = CInt((ulData And &HFF0000UI) >> 16)
        aucDst(ulIndex + 2) = CInt((ulData And &HFF00UI) >> 8)
        aucDst(ulIndex + 3) = CInt((ulData And &HFFUI) >> 0)
        ulIndex += 4
    End Sub


    ''' <summary>
    ''' データコピー
    ''' </summary>
    ''' <param name="aucDst">[in/out]書き込み先</param>
    ''' <param name="ulIndex">[in/out]書き込み先開始位置。書き込み後インデックス位置になる</param>
    ''' <param name="aucSrc">[in]コピー元</param>
    ''' <param name="ulSrcIndex">[in]コピー元開始位置</param>
    ''' <param name="ulCnt">[in]コピーバイト数</param>
    Public Sub SetDataAny(ByRef aucDst() As Byte, ByRef ulIndex As Integer, ByRef aucSrc() As Byte, ByVal ulSrcIndex As Integer, ByVal ulCnt As Integer)
        ' Array.Copy throws if either range runs past its array. The cursor advances by ulCnt only
        ' after a successful copy.
        Array.Copy(aucSrc, ulSrcIndex, aucDst, ulIndex, ulCnt)
        ulIndex += ulCnt
    End Sub


    ''' <summary>
    ''' byteデータ取り出し
    ''' </summary>
    ''' <param name="aucDst">[in/out]データ取出し先</param>
    ''' <param name="ulIndex">[in/out]インデックス。取出後を指す位置になる</param>
    ''' <returns>取出データ</returns>
    Public Function GetData08(ByRef aucDst() As Byte, ByRef ulIndex As Integer) As Byte
        ' The array is only read, even though it is passed ByRef and named as a destination.
        GetData08 = aucDst(ulIndex + 0)
        ulIndex += 1
    End Function


    ''' <summary>
    ''' ushortデータ取り出し
    ''' </summary>
    ''' <param name="aucDst">[in/out]データ取出し先</param>
    ''' <param name="ulIndex">[in/out]インデックス。取出後を指す位置になる</param>
    ''' <returns>取出データ</returns>
    Public Function GetData16(ByRef aucDst() As Byte, ByRef ulIndex As Integer) As UInt16
        ' Byte times a UShort literal is computed as UShort. The largest result, 255*256+255 =
        ' 65535, still fits. Bytes 0x12 0x34 give 0x1234, the inverse of SetData16.
        GetData16 = CUShort(aucDst(ulIndex + 0) * &H100US + aucDst(ulIndex + 1) * &H1US)
        ulIndex += 2
    End Function


    ''' <summary>
    ''' ulongデータ取り出し
    ''' </summary>
    ''' <param name="aucDst">[in/out]データ取出し先</param>
    ''' <param name="ulIndex">[in/out]インデックス。取出後を指す位置になる</param>
    ''' <returns>取出データ</returns>
    Public Function GetData32(ByRef aucDst() As Byte, ByRef ulIndex As Integer) As UInteger
        ' Reads four bytes big-endian, the inverse of SetData32. Bytes 12 34 56 78 give
        ' 0x12345678, and the products are UInteger, so 0xFFFFFFFF is the largest possible value.
        GetData32 = CUInt((aucDst(ulIndex + 0) * &H1000000UI) + (aucDst(ulIndex + 1) * &H10000UI) + (aucDst(ulIndex + 2) * &H100UI) + (aucDst(ulIndex + 3) * &H1UI))
        ulIndex += 4
    End Function

    ''' <summary>
    ''' ulongデータ取り出し
    ''' </summary>
    ''' <param name="aucDst">[in/out]データ取出し先</param>
    ''' <param name="ulIndex">[in/out]インデックス。取出後を指す位置になる</param>
    ''' <returns>取出データ</returns>
    Public Function GetData64(ByRef aucDst() As Byte, ByRef ulIndex As Integer) As ULong
        ' Reads eight bytes big-endian with ULong arithmetic. The first byte lands in bits 56–63
        ' and the last in bits 0–7.
        GetData64 = CULng((aucDst(ulIndex + 0) * &H100000000000000UL) + (aucDst(ulIndex + 1) * &H1000000000000UL) + (aucDst(ulIndex + 2) * &H10000000000UL) + (aucDst(ulIndex + 3) * &H100000000UL) + (aucDst(ulIndex + 4) * &H1000000UL) + (aucDst(ulIndex + 5) * &H10000UL) + (aucDst(ulIndex + 6) * &H100UL) + (aucDst(ulIndex + 7) * &H1UL))
        ulIndex += 8
    End Function


    ''' <summary>
    ''' データコピー
    ''' </summary>
    ''' <param name="aucSrc">[in]コピー元</param>
    ''' <param name="ulIndex">[in]コピー元開始位置。コピー後インデックス位置になる</param>
    ''' <param name="aucDst">[out]コピー先</param>
    ''' <param name="ulDstIndex">[out]コピー先開始位置</param>
    ''' <param name="ulCnt">[in]コピーバイト数</param>
    Public Sub GetDataAny(ByRef aucSrc() As Byte, ByRef ulIndex As Integer, ByRef aucDst() As Byte, ByVal ulDstIndex As Integer, ByVal ulCnt As Integer)
        ' Mirrors SetDataAny, except that the advancing cursor is on the source side, so repeated
        ' calls walk through aucSrc.
        Array.Copy(aucSrc, ulIndex, aucDst, ulDstIndex, ulCnt)
        ulIndex += ulCnt
    End Sub


    ''' <summary>
    ''' 配列を追加
    ''' </summary>
    ''' <param name="aucAddData">追加するデータ</param>
    ''' <param name="aucOutputData">出力データ</param>
    Public Sub AddArrayData(ByRef aucAddData() As Byte, ByRef aucOutputData() As Byte)
        ' aucOutputData must already be an array, because reading Length on Nothing throws
        ' NullReferenceException.
        Dim iLen As Integer
        iLen = aucOutputData.Length
        ' A one-element array is treated as an empty placeholder. Appending 3 bytes to a 1-byte
        ' array gives 3 bytes with the old element overwritten, while a 4-byte array grows to 7.
        If iLen = 1 Then
            iLen = 0
        End If
        ' ReDim Preserve keeps the existing leading elements. Because aucOutputData is ByRef, the
        ' caller receives the resized array.
        ReDim Preserve aucOutputData(iLen + aucAddData.Length - 1)
        Array.Copy(aucAddData, 0, aucOutputData, iLen, aucAddData.Length)
    End Sub

    ''' <summary>
    ''' 配列比較
    ''' </summary>
    ''' <param name="aucData1">比較対象データ1</param>
    ''' <param name="aucData2">比較対象データ2</param>
    ''' <param name="ulLength">比較対象数</param>
    ''' <returns>True:一致 False:不一致</returns>
    Public Function CmpArrayData(ByRef aucData1() As Byte, ByRef aucData2() As Byte, ByRef ulLength As Integer) As Boolean
        Dim iCnt As Integer

        ' Compares only the first ulLength bytes, and both arrays must hold at least that many. A
        ' length of zero or less returns True without touching either array.
        For iCnt = 0 To ulLength - 1
            If aucData1(iCnt) <> aucData2(iCnt) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region


    ''' <summary>
    ''' ユーザースリープ（メッセージ処理有り）
    ''' </summary>
    ''' <param name="ulMilliSec">[in]スリープ時間（ミリ秒）</param>
    Public Sub SleepDoEvents(ByVal ulMilliSec As UInteger)
        Dim ulCnt As UInteger


        ' The guard is needed because ulMilliSec - 1 on a UInteger zero would fall below the
        ' type's range.
        If ulMilliSec > 0 Then
            ' Sleeps in 100 ms slices and pumps messages after each one, so the UI stays
            ' responsive. The total is rounded up to a multiple of 100: a request of 250 runs for
            ' ulCnt = 0, 100, 200, which is three slices or about 300 ms.
            For ulCnt = 0 To ulMilliSec - 1 Step &H64
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Next
        Else
            Application.DoEvents()
        End If
    End Sub


    ''' <summary>
    ''' オブジェクトコピー
    ''' </summary>
    ''' <typeparam name="T">[in]オブジェクトの型</typeparam>
    ''' <param name="target">[in]コピー元オブジェクト</param>
    ''' <returns>コピーされたオブジェクト</returns>
    Public Function ObjCopy(Of T)(ByVal target As T) As T
        ' Makes a deep copy by serializing to memory and reading it back. T and every object it
        ' references must be serializable, or Serialize throws.
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Using stream As New System.IO.MemoryStream()
            formatter.Serialize(stream, target)
            stream.Position = 0
            ' Deserialize returns Object, which is converted implicitly to T. The stream is
            ' rewound first, because reading starts at Position.
            Return formatter.Deserialize(stream)
        End Using
    End Function


    ''' <summary>
    ''' ファイル選択ダイアログ
    ''' </summary>
    ''' <param name="eType">[in]ダイアログ種別</param>
    ''' <param name="sExt">[in]デフォルト拡張子</param>
    ''' <param name="sFilter">[in]ファイルフィルター</param>
    ''' <param name="sFolder">[in]初期フォルダ</param>
    ''' <param name="sTitle">[in]タイトルメッセージ</param>
    ''' <returns>選択ファイル名（空の場合選択されていない）</returns>
    Public Function GetFilenameDialog(ByVal eType As DialogType, _
                                        ByVal sExt As String, _
                                        ByVal sFilter As String, _
                                        Optional ByVal sFolder As String = "", _
                                        Optional ByVal sTitle As String = "") As String
        Dim oDialog As FileDialog
        Dim sReturn As String


        sReturn = ""
        oDialog = Nothing
        ' Only the two DialogType values create a dialog. Any other value leaves oDialog as
        ' Nothing, and the function returns an empty string.
        Select Case eType
            Case DialogType.FileSave
                oDialog = New SaveFileDialog
            Case DialogType.FileOpen
                oDialog = New OpenFileDialog
        End Select

        If Not (oDialog Is Nothing) Then
            With oDialog
                If sTitle.Length > 0 Then
                    .Title = sTitle
                End If

                ' The text passed as the default extension is put into the file-name box, so the
                ' user sees it as the initial name.
                .FileName = sExt
                .FilterIndex = 1
                .Filter = sFilter
                ' sFolder is reduced with GetDirectoryName, so it is expected to be a file path.
                ' "C:\a\b.txt" starts in "C:\a", and a bare folder "C:\a\b" starts in its parent
                ' "C:\a".
                If sFolder <> "" Then
                    .InitialDirectory = Path.GetDirectoryName(sFolder)
                Else
                    .InitialDirectory = "C:\"
                End If

                ' Cancelling or closing the dialog leaves sReturn empty, which callers read as
                ' "nothing selected".
                If .ShowDialog = DialogResult.OK Then
                    sReturn = .FileName
                End If
            End With

        End If

        Return sReturn
    End Function


    ''' <summary>
    ''' ROM番号をホスト数値に変換（形式外の場合は0を返す）
    ''' </summary>
    ''' <param name="sRomNo">[in]ROM番号</param>
    ''' <returns>数値に変換されたROM番号</returns>
    Public Function RomNo2Value(ByVal sRomNo As String) As UInteger
        Dim uiVal As UInteger


        uiVal = 0
        ' A current-culture decimal separator anywhere after the first character makes the input
        ' count as a version string rather than a ROM number, and 0 is returned.
        If sRomNo.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) > 0 Then
            Return (uiVal)
        End If

        ' Only five-character input is converted; any other length returns 0. The first four
        ' characters must be digits, or Convert.ToUInt32 throws FormatException.
        If sRomNo.Length = 5 Then
            If sRomNo.Substring(4, 1) = "*" Then
                uiVal = Convert.ToUInt32(sRomNo.Substring(0, 4)) * 256UI
            Else

                ' The suffix letter becomes the low byte, counting from A = 1. For example,
                ' "1234B" gives 1234*256 + 2 = 315906, and "1234*" gives 315904. A suffix that
                ' sorts below "@" makes the value negative, and CUInt throws.
                uiVal = (Convert.ToUInt32(sRomNo.Substring(0, 4)) * 256UI) + CUInt(Asc(sRomNo.Substring(4, 1)) - Asc("A") + 1)
            End If
        End If
        Return (uiVal)
    End Function


    ''' <summary>
    ''' 文字列をUint32に変換（文字列が"0x"で始まる場合は16進数表記とみなす）
    ''' </summary>
    ''' <param name="sData">[in]入力数値文字列</param>
    ''' <returns>変換後データ（UInt32）</returns>
    ''' <remarks>"0x"の場合は0を返す、空文字の場合は0を返す、</remarks>
    Public Function Str2Uint32(ByVal sData As String) As UInt32

        ' Empty input gives 0, and the input "0x" alone also gives 0.
        If sData.Length = 0 Then
            Str2Uint32 = 0
        ElseIf UCase(sData).Contains("0X") Then
            If sData.Length > 2 Then
                Str2Uint32 = Convert.ToUInt32(sData.Substring(2, sData.Length - 2), 16)
            Else
                Str2Uint32 = 0
            End If
        Else
            ' Decimal parse: a negative value, a value too large for UInt32, or text that is not a
            ' number throws, instead of returning 0.
            Str2Uint32 = Convert.ToUInt32(sData)
        End If
    End Function


    ''' <summary>
    ''' ROM番号生成
    ''' </summary>
    ''' <param name="stVersion">[in]ROM番号取得元データ</param>
    ''' <param name="eAppMode">[in]動作モード</param>
    ''' <returns>ROM番号</returns>
    Public Function CreateRomNo(ByVal stVersion As Class_VfdInfo.SwVersion_t, Optional ByVal eAppMode As Class_VfdInfo.ApplicationMode_e = Class_VfdInfo.ApplicationMode_e.NormalMode) As String
        Dim i As Integer

        ' Starts as an empty string, which is what is returned when nothing below applies.
        CreateRomNo = ""
        ' In admin mode the result combines the ROM number and its suffix with the local version.
        ' Where both blocks below assign, the second block's assignment is the final one. For
        ' example, "1234" + "A" with local "1.02" gives "1234A (v1.02)", while a combined number
        ' shorter than 5 characters gives "(v1.02)", or "" when there is no local version.
        If eAppMode = Class_VfdInfo.ApplicationMode_e.AdminMode Then
            CreateRomNo = stVersion.sRomNo & stVersion.sRomNoSub

            If (stVersion.sRomNo & stVersion.sRomNoSub).Length < 5 Then
                CreateRomNo = ""
            End If

            ' The Integer length is converted implicitly to Boolean, so any non-zero length counts
            ' as true.
            If stVersion.sLocalVersion.Length Then
                CreateRomNo = CreateRomNo + " (v" + stVersion.sLocalVersion + ")"
            End If

            If (stVersion.sRomNo & stVersion.sRomNoSub).Length < 5 Then
                If stVersion.sLocalVersion.Length = 0 Then
                    CreateRomNo = ""
                Else
                    CreateRomNo = "(v" + stVersion.sLocalVersion + ")"
                End If
            ElseIf stVersion.sLocalVersion.Length > 0 Then
                CreateRomNo = stVersion.sRomNo & stVersion.sRomNoSub + " (v" + stVersion.sLocalVersion + ")"
            End If

        Else
            ' In other modes only the whole-number part of the local version is shown, as two
            ' digits. With "." as the separator, "3.10" gives "03". If there is no current-culture
            ' separator (for example "3,10" under a "." culture), the result stays "".
            i = stVersion.sLocalVersion.IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

            If i >= 0 Then
                CreateRomNo = Format(Val(stVersion.sLocalVersion.Substring(0, i)), "00")
            End If
        End If
    End Function


    ''' <summary>
    ''' Parses INI text into section → (key → value). Lines before any header go into the ""
    ''' section.
    ''' </summary>
    Public Function ReadIni(ByVal file As Stream) As Dictionary(Of String, Dictionary(Of String, String))
        ' Disposing the StreamReader at the end of the Using block also closes the stream that was
        ' passed in.
        Using stream As New StreamReader(file, System.Text.Encoding.UTF8)

            ' Section names are compared ordinally, so "[Main]" and "[MAIN]" are separate
            ' sections. A repeated header merges into the existing dictionary, and a repeated key
            ' overwrites its earlier value.
            Dim config = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.Ordinal)
            Dim sectionPattern = New Regex("^\s*\[(?<section>[^\]]+)\].*$", RegexOptions.Singleline Or RegexOptions.CultureInvariant)
            ' The name is everything up to the first "=". The value stops at an optional comment
            ' that begins with whitespace followed by ";". So "Title = Hi ; note" gives
            ' "Title"/"Hi", while "a=b;c" keeps the value "b;c".
            Dim keyPattern = New Regex("^\s*(?<name>[^=]+)=(?<value>.*?)(\s+;(?<comment>.*))?$", RegexOptions.Singleline Or RegexOptions.CultureInvariant)
            Dim currentSection = String.Empty
            ' This creates the "" section up front, so keys that come before the first header have
            ' somewhere to go.
            config(currentSection) = New Dictionary(Of String, String)

            While True
                Dim line = stream.ReadLine()
                If line Is Nothing Then
                    ' End of stream.
                    Exit While
                End If

                ' Only a ";" or "#" in the very first column marks a comment. An indented "  ;
                ' a=b" is not skipped, and the key pattern then reads its name as "; a".
                If line.Length = 0 OrElse line.StartsWith(";", StringComparison.Ordinal) OrElse line.StartsWith("#", StringComparison.Ordinal) Then
                    Continue While
                End If

                ' Keys are tried before sections, so a line such as "[x=y]" is stored as a key,
                ' not read as a header.
                Dim keyMatch = keyPattern.Match(line)
                If keyMatch.Success Then
                    config(currentSection)(keyMatch.Groups("name").Value.Trim()) = keyMatch.Groups("value").Value.Trim()
                    Continue While
                End If

                Dim sectionMatch = sectionPattern.Match(line)
                If sectionMatch.Success Then
                    ' The section name is taken exactly as written between the brackets, with no
                    ' trimming: "[ Main ]" gives " Main ". Text after "]" is ignored.
                    currentSection = sectionMatch.Groups("section").Value
                    If Not config.ContainsKey(currentSection) Then
                        config(currentSection) = New Dictionary(Of String, String)
                    End If

                    Continue While
                End If

                ' Non-conforming lines are ignored.
            End While

            Return config
        End Using
    End Function

    ''' <summary>
    ''' Ini値取得
    ''' </summary>
    ''' <param name="astIniData">[in]取得元データ</param>
    ''' <param name="sSearchKey">[in]取得値に一致する検索キー</param>
    ''' <returns>取得値（該当の検索キーが無い場合は初期値）</returns>
    Public Function GetIniValue(ByRef astIniData() As Class_VfdInfo.IniData_t, ByVal sSearchKey As String, Optional ByVal sDefault As String = "") As String
        Dim stIniData As Class_VfdInfo.IniData_t


        ' A Nothing array behaves like an empty one and yields sDefault.
        If Not (astIniData Is Nothing) Then
            For Each stIniData In astIniData
                ' Linear search in which the first matching key wins. The comparison ignores case,
                ' so "code" finds "Code".
                If UCase(stIniData.sKey) = UCase(sSearchKey) Then
                    Return stIniData.sValue
                End If
            Next stIniData
        End If

        Return sDefault
    End Function

    ''' <summary>
    ''' チェックサムの計算
    ''' </summary>
    ''' <param name="aData">[in]計算元データ</param>
    ''' <param name="usStart">[in]計算対象範囲の開始位置</param>
    ''' <param name="usEnd">[in]計算対象範囲の終了位置</param>
    Public Function CreateCheckSum(ByRef aData() As Byte, ByVal usStart As Integer, ByVal usEnd As Integer) As Integer
        Dim i As Integer


        CreateCheckSum = 0
        ' Both ends are inclusive. All bytes are added into an Integer, and only the low eight
        ' bits are kept at the end: 0xF0 + 0x20 = 0x110 gives 0x10.
        For i = usStart To usEnd
            CreateCheckSum += aData(i)
        Next i
        CreateCheckSum = CreateCheckSum And &HFF
    End Function

    ''' <summary>
    ''' ASCII16進数文字列データからUInt32データ取得
    ''' </summary>
    Public Function GetUintData(ByRef aFromData() As Byte, ByVal usFromIdx As Integer, ByVal usCnt As Integer) As UInt32
        ' Copies usCnt bytes starting at usFromIdx. The range must lie inside aFromData, or
        ' Array.Copy throws.
        Dim abyText(usCnt - 1) As Byte
        Dim stText As String

        Array.Copy(aFromData, usFromIdx, abyText, 0, usCnt)
        stText = Text.Encoding.ASCII.GetString(abyText)
        ' Spaces and NULs are stripped from both ends before the text is parsed as hex, so "
        ' 001A2B" gives 0x1A2B. Any character that is not hex, including an interior space, throws
        ' FormatException.
        GetUintData = Convert.ToUInt32(stText.Trim(" ", ControlChars.NullChar), 16)
    End Function

    ''' <summary>
    ''' USVFD保存内データから文字データ取得
    ''' </summary>
    Public Function GetStringData(ByRef aFromData() As Byte, ByVal usFromIdx As Integer, ByVal usCnt As Integer) As String
        Dim abyText() As Byte
        Dim stText As String = ""
        Dim i As Integer

        GetStringData = stText
        ' A count of zero or less returns "" without touching the source array.
        If usCnt > 0 Then
            ReDim abyText(usCnt - 1)
            Array.Copy(aFromData, usFromIdx, abyText, 0, usCnt)
            For i = 0 To usCnt - 1
                ' Every byte outside printable ASCII 0x20–0x7E, NUL included, becomes a space. For
                ' example, 'A','B',0,0 turns into "AB  " and then "AB". Non-printable bytes in the
                ' middle stay as spaces inside the string.
                If abyText(i) < &H20 Or &H7E < abyText(i) Then
                    abyText(i) = &H20
                End If
            Next

            stText = Text.Encoding.ASCII.GetString(abyText)
            GetStringData = stText.Trim(" ", ControlChars.NullChar)
        End If
    End Function

    ''' <summary>
    ''' コントロール言語設定
    ''' </summary>
    ''' <param name="oControl"></param>
    Public Sub SetControlLanguage(ByRef oControl As Control.ControlCollection, ByVal astIniData() As Class_VfdInfo.IniData_t)
        ' Each key is looked up as a control Name anywhere in the tree, and only the first match
        ' receives the value. Keys with no matching control are skipped, while a Nothing array
        ' makes For Each throw.
        For Each stIniData As Class_VfdInfo.IniData_t In astIniData
            Dim oCtrl = oControl.Find(stIniData.sKey, True)

            If oCtrl.Length > 0 Then
                oCtrl(0).Text = stIniData.sValue
            End If
        Next stIniData
    End Sub

    ''' <summary>
    ''' コントロール言語設定
    ''' </summary>
    ''' <param name="oControl">[in]対象コントロール</param>
    ''' <param name="sSectionName">[in]セクション名</param>
    ''' <param name="sFileName">[in]言語ファイル名</param>
    Public Sub SetControlLanguage(ByRef oControl As Control.ControlCollection, ByVal sSectionName As String, ByVal sFileName As String)
        Dim oCtrl As Control()
        ' Opens and parses the whole file on every call. Only the section matching sSectionName
        ' (ignoring case) is applied to the controls.
        Using fs = New FileStream(sFileName, FileMode.Open, FileAccess.Read)

            Dim obj = ReadIni(fs)
            For Each sectionKeyValue In obj
                For Each keyValue In sectionKeyValue.Value
                    If UCase(sectionKeyValue.Key) = UCase(sSectionName) Then
                        oCtrl = oControl.Find(keyValue.Key, True)

                        If oCtrl.Length > 0 Then
                            oCtrl(0).Text = keyValue.Value

                            ' The copy to the "_3" label happens only when "Label_Version_1"
                            ' itself was found. Every "1" character in the value is replaced, not
                            ' just one, so "Ver 1.10" would become "Ver 3.30".
                            If UCase(keyValue.Key) = UCase("Label_Version_1") Then
                                ' バージョン情報ダイアログ用特別処理（メイン画面の状態表示バーとダイアログのバージョン情報ラベルの桁数が異なる為）
                                oCtrl = oControl.Find("Label_Version_3", True)
                                If oCtrl.Length > 0 Then
                                    oCtrl(0).Text = keyValue.Value.Replace("1", "3")
                                End If

                            ElseIf UCase(keyValue.Key) = UCase("Label_Version_2") Then
                                ' バージョン情報ダイアログ用特別処理（メイン画面の状態表示バーとダイアログのバージョン情報ラベルの桁数が異なる為）
                                oCtrl = oControl.Find("Label_Version_4", True)
                                If oCtrl.Length > 0 Then
                                    oCtrl(0).Text = keyValue.Value.Replace("2", "4")
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' メニュー言語設定
    ''' </summary>
    ''' <param name="oMenuStrip"></param>
    Public Sub SetMenustripLanguage(ByRef oMenuStrip As ToolStripItemCollection, ByVal astIniData() As Class_VfdInfo.IniData_t)
        ' Items are matched by Name, and only the first match for each key receives the value.
        For Each stIniData As Class_VfdInfo.IniData_t In astIniData
            Dim oItem = oMenuStrip.Find(stIniData.sKey, True)

            If oItem.Length > 0 Then
                oItem(0).Text = stIniData.sValue
            End If
        Next stIniData
        ' Mono's Find does not look into drop-down items, so each drop-down is searched in turn.
        For Each oDropDown As ToolStripDropDownItem In oMenuStrip.OfType(Of ToolStripDropDownItem)()
            ' The recursion ends at items whose DropDownItems is empty. An item reached both ways
            ' is simply given the same text twice.
            SetMenustripLanguage(oDropDown.DropDownItems, astIniData)
        Next oDropDown
    End Sub

    ''' <summary>
    ''' IniData配列にキーおよび値を追加
    ''' </summary>
    ''' <param name="astIniData">配列</param>
    ''' <param name="sKey">キー</param>
    ''' <param name="sValue">データ</param>
    Private Sub SetIniValue(ByRef astIniData() As Class_VfdInfo.IniData_t, ByVal sKey As String, ByVal sValue As String)
        ' Grows the array by exactly one slot, either from Nothing or by preserving the existing
        ' entries. The new entry is always the last element.
        If astIniData Is Nothing Then
            ReDim astIniData(0)
        Else
            ReDim Preserve astIniData(astIniData.Length)
        End If
        astIniData(astIniData.Length - 1).sKey = sKey
        astIniData(astIniData.Length - 1).sValue = sValue
        ' VB string literals have no escapes, so "\r\n" here is the four literal characters
        ' backslash, r, backslash, n.
        If sValue.IndexOf("\r\n") >= 0 Then
            ' Ini可読性のためInput側には\r\nと記述
            ' Inputでは改行を\r\nに変換している為、出力時には改行として扱う
            astIniData(astIniData.Length - 1).sValue = sValue.Replace("\r\n", vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' メッセージ言語設定
    ''' </summary>
    ''' <param name="stLangData"></param>
    ''' <param name="sFilePath"></param>
    Public Sub SetMessageLanguage(ByRef stLangData As LanguageData_t, sFilePath As String)
        ' The path is recorded before any section is read. Sections are matched ignoring case, and
        ' sections not listed below are ignored.
        Using fs = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)

            stLangData.sLanguageFilePath = sFilePath

            ' Entries are appended rather than replaced. If a structure is loaded twice, the older
            ' entries come first, and GetIniValue returns those.
            For Each sectionKeyValue In ReadIni(fs)
                For Each keyValue In sectionKeyValue.Value
                    Select Case UCase(sectionKeyValue.Key)
                        Case "LANGUAGE"
                            SetIniValue(stLangData.astLanguage, keyValue.Key, keyValue.Value)

                        Case "MENU_ITEM_MESSAGE"
                            SetIniValue(stLangData.astMenuItemMessage, keyValue.Key, keyValue.Value)

                        Case "LISTVIEW_ITEM_MESSAGE"
                            SetIniValue(stLangData.astListViewItemMessage, keyValue.Key, keyValue.Value)

                        Case "UPDATE_STATUS_MESSAGE"
                            SetIniValue(stLangData.astUpdateStatusMessage, keyValue.Key, keyValue.Value)

                        Case "OTHER_MESSAGE"
                            SetIniValue(stLangData.astOtherMessage, keyValue.Key, keyValue.Value)

                        Case "MAIN_WINDOW"
                            SetIniValue(stLangData.astMainWindow, keyValue.Key, keyValue.Value)

                        Case "ETHERNET_ADAPTER_DIALOG"
                            SetIniValue(stLangData.astEtherAdapterDialog, keyValue.Key, keyValue.Value)

                        Case "SEARCH_NODE_SETTING_DIALOG"
                            SetIniValue(stLangData.astSearchNodeSettingDialog, keyValue.Key, keyValue.Value)

                        Case "SEARCH_NODE_DIALOG"
                            SetIniValue(stLangData.astSearchNodeDialog, keyValue.Key, keyValue.Value)

                        Case "VERSION_INFO_DIALOG"
                            SetIniValue(stLangData.astVersionDialog, keyValue.Key, keyValue.Value)

                        Case "E-MANUAL"
                            SetIniValue(stLangData.astEManual, keyValue.Key, keyValue.Value)

                    End Select
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' .Net Framework 4.8インストール確認
    ''' </summary>
    ''' <returns>True - インストール済み　/　False - 未インストール</returns>
    Public Function CheckNetFrameWork4p8() As Boolean
        ' Reads the standard .NET Framework 4.x setup values from HKEY_LOCAL_MACHINE through
        ' Class_Registry. A missing value leads to False.
        Dim oReg As Class_Registry = New Class_Registry(Class_Registry.RegTopKeyType.LocalMachine)
        Dim oData As Object

        oData = oReg.GetRegistryData("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Install")
        If (oData Is Nothing) Then
            Return (False)
        End If
        ' The full framework counts as installed only when Install reads exactly "1".
        If (oData.ToString = "1") Then
            oData = oReg.GetRegistryData("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Version")
            If (oData Is Nothing) Then
                Return (False)
            End If

            ' The major and minor parts are joined as text and then compared as a number.
            ' "4.8.03761" gives "48", so the result is True, while "4.7.2" gives 47, so False. A
            ' version string without a "." throws IndexOutOfRangeException.
            Dim sVersion() = oData.ToString.Split(CChar("."))
            If (Convert.ToInt16(sVersion(0) + sVersion(1)) >= Convert.ToInt16("48")) Then
                Return (True)
            End If
        End If

        Return (False)
    End Function


    ''' <summary>
    ''' IPアドレスデータチェック
    ''' </summary>
    ''' <param name="sIpAddr1">[in]IPアドレス1</param>
    ''' <param name="sIpAddr2">[in]IPアドレス2</param>
    ''' <param name="sSubnetMask">[in]サブネットマスク</param>
    ''' <returns>True = 範囲内　/　False = 範囲外</returns>
    Public Function IpAddrCheck(ByVal sIpAddr1 As String, ByVal sIpAddr2 As String, ByVal sSubnetMask As String) As Boolean
        Dim ulIpAddr1 As UInteger
        Dim ulIpAddr2 As UInteger
        Dim ulSubnetMask As UInteger
        Dim ulMinIpAddr As UInteger
        Dim ulMaxIpAddr As UInteger

        ulIpAddr1 = IpAddrValue(sIpAddr1)
        ulIpAddr2 = IpAddrValue(sIpAddr2)
        ulSubnetMask = IpAddrValue(sSubnetMask)
        ulMinIpAddr = (ulIpAddr1 And ulSubnetMask) + 1
        ulMaxIpAddr = (ulIpAddr1 Or (Not ulSubnetMask)) - 1

        If ulIpAddr1 < ulMinIpAddr Or ulIpAddr1 > ulMaxIpAddr Then
            Return (False)
        End If

        ' The second address is checked against the range taken from the first address's network.
        ' An address in a different subnet therefore fails, even if it is valid in its own.
        If ulIpAddr2 < ulMinIpAddr Or ulIpAddr2 > ulMaxIpAddr Then
            Return (False)
        End If

        Return (True)
    End Function


    ''' <summary>
    ''' IPアドレス→文字列
    ''' </summary>
    ''' <param name="ulIpAddr">[in]IPアドレス数値</param>
    ''' <param name="bPadLeft">[in]各オクテットを3桁に揃える場合はTrue</param>
    ''' <returns>IPアドレス文字列</returns>
    Public Function IpAddrString(ByVal ulIpAddr As UInteger, Optional bPadLeft As Boolean = False) As String
        If (bPadLeft = False) Then
            Return (Trim(Str((ulIpAddr And &HFF000000UI) >> 24)) + "." +
                    Trim(Str((ulIpAddr And &HFF0000UI) >> 16)) + "." +
                    Trim(Str((ulIpAddr And &HFF00UI) >> 8)) + "." +
                    Trim(Str((ulIpAddr And &HFFUI) >> 0)))
        Else
            ' Padding uses spaces, not zeros, so the same address gives "192.168.  0.  1".
            Return (((ulIpAddr And &HFF000000UI) >> 24).ToString("D").PadLeft(3) + "." +
                    ((ulIpAddr And &HFF0000UI) >> 16).ToString("D").PadLeft(3) + "." +
                    ((ulIpAddr And &HFF00UI) >> 8).ToString("D").PadLeft(3) + "." +
                    ((ulIpAddr And &HFFUI) >> 0).ToString("D").PadLeft(3))
        End If
    End Function


    ''' <summary>
    ''' IPアドレス（文字列→数値）
    ''' </summary>
    ''' <param name="sIpAddr">[in]IPアドレス文字列</param>
    ''' <returns>IPアドレス数値（空文字の場合は0を返す）</returns>
    Public Function IpAddrValue(ByVal sIpAddr As String) As UInteger
        ' Empty text gives 0. Text that is not a valid address makes IPAddress.Parse throw
        ' FormatException.
        If sIpAddr.Length > 0 Then
            Dim octet() As Byte = Net.IPAddress.Parse(sIpAddr).GetAddressBytes()

            ' The first octet becomes the most significant byte, matching the byte order
            ' IpAddrString expects. Only the first four address bytes are used.
            Return ((CUInt(octet(0)) << 24) + (CUInt(octet(1)) << 16) + (CUInt(octet(2)) << 8) + (CUInt(octet(3)) << 0))
        Else
            Return (0)
        End If
    End Function


    ''' <summary>
    ''' マスクビット数を取得
    ''' </summary>
    ''' <param name="sIpAddr">[in]IPアドレス文字列</param>
    ''' <returns>マスクビット数</returns>
    Public Function GetMaskValue(ByVal sIpAddr As String) As Integer
        Dim ulIpAddr As UInteger
        Dim i As Integer
        Dim jCnt As Integer


        If sIpAddr.Length > 0 Then
            ulIpAddr = IpAddrValue(sIpAddr)
            jCnt = 0
            For i = 31 To 0 Step -1
                If ulIpAddr And 1 << i Then
                    jCnt += 1
                Else
                    Exit For
                End If
            Next
            Return (jCnt)
        End If

        Return (0)
    End Function


    ''' <summary>
    ''' マスクビット数からサブネットマスク作成
    ''' </summary>
    ''' <param name="iBit">[in]マスクビット数</param>
    ''' <returns>サブネットマスク文字列</returns>
    Public Function GetMaskString(ByVal iBit As Integer) As String
        Dim ulSmVal As UInteger = 0
        Dim i As Integer

        For i = 0 To 31
            If i < iBit Then
                ulSmVal += 1
            End If

            ' Leaving before the final shift keeps exactly 32 positions. One more shift would push
            ' the first bit out of the top of the UInteger.
            If i = 31 Then
                Exit For
            End If

            ulSmVal <<= 1
        Next

        Return (Trim(Str((ulSmVal And &HFF000000UI) >> 24)) + "." +
                Trim(Str((ulSmVal And &HFF0000UI) >> 16)) + "." +
                Trim(Str((ulSmVal And &HFF00UI) >> 8)) + "." +
                Trim(Str((ulSmVal And &HFFUI) >> 0)))

    End Function


    ''' <summary>
    ''' 全コントロールリストを返す
    ''' </summary>
    Public Function GetAllControls(ByVal top As Control) As Control()
        Dim arr As New ArrayList
        ' Depth-first preorder: each control comes immediately before all of its descendants. The
        ' top control itself is not included.
        For Each ctrl As Control In top.Controls
            arr.Add(ctrl)
            arr.AddRange(GetAllControls(ctrl))
        Next
        Return DirectCast(arr.ToArray(GetType(Control)), Control())
    End Function

    ''' <summary>
    ''' ファームウェアデータとDigitalSignatureから認証
    ''' </summary>
    Public Function VerifyDigitalSignature(ByVal Index As UShort, ByRef InData As Byte(), ByRef SDat As Byte(), ByRef EDat As Byte()) As Short

        Dim pInData As IntPtr
        Dim pSDat As IntPtr
        Dim pEDat As IntPtr
        Dim retv As Short

        ' Each buffer is copied into unmanaged CoTaskMem so the native call gets fixed pointers.
        ' SDat and EDat must each hold at least 32 bytes, or Marshal.Copy throws.
        pInData = Marshal.AllocCoTaskMem(InData.Length)
        pSDat = Marshal.AllocCoTaskMem(32)
        pEDat = Marshal.AllocCoTaskMem(32)
        Marshal.Copy(InData, 0, pInData, InData.Length)
        Marshal.Copy(SDat, 0, pSDat, 32)
        Marshal.Copy(EDat, 0, pEDat, 32)
        ' CByte throws OverflowException for an Index above 255. The native result is returned
        ' without interpretation.
        retv = VerifySignature(CByte(Index), pSDat, pEDat, pInData, CUInt(InData.Length))
        Marshal.FreeCoTaskMem(pInData)
        Marshal.FreeCoTaskMem(pEDat)
        Marshal.FreeCoTaskMem(pSDat)
        Return retv

    End Function

    Public Sub Decrypt(ByRef iv As Byte(), ByRef OutData As Byte(), ByRef InData As Byte(), Optional stPos As Integer = 0)

        Dim pIVData As IntPtr
        Dim pInData As IntPtr
        ' Only the bytes from stPos to the end of InData are decrypted, so a header before stPos
        ' can be skipped.
        Dim len As Integer = InData.Length - stPos
        Dim pLen As Integer

        ' The unmanaged buffer is 16 bytes larger than the input copied into it. iv must provide
        ' at least 16 bytes for the copy below.
        pInData = Marshal.AllocCoTaskMem(len + 16)
        pIVData = Marshal.AllocCoTaskMem(16)
        Marshal.Copy(InData, stPos, pInData, len)
        Marshal.Copy(iv, 0, pIVData, 16)

        ' The native call works in the same buffer, so the output is read back from pInData using
        ' the length it returns.
        pLen = CInt(DecryptFile(pIVData, pInData, CUInt(len)))

        ' OutData is replaced with a new array of exactly that length. A returned length of 0
        ' gives an empty array.
        ReDim OutData(pLen - 1)
        Marshal.Copy(pInData, OutData, 0, pLen)
        Marshal.FreeCoTaskMem(pIVData)
        Marshal.FreeCoTaskMem(pInData)

    End Sub

    ''' <summary>
    ''' Uses the same buffer layout and in-place read-back as Decrypt, but calls the second library.
    ''' The result is returned through crypt.
    ''' </summary>
    Public Sub DecryptVfdFirmware(ByRef iv As Byte(), ByRef crypt As Byte(), ByRef InData As Byte(), Optional stPos As Integer = 0)

        Dim pIVData As IntPtr
        Dim pInData As IntPtr
        Dim len As Integer = InData.Length - stPos
        Dim pLen As Integer

        pInData = Marshal.AllocCoTaskMem(len + 16)
        pIVData = Marshal.AllocCoTaskMem(16)
        Marshal.Copy(InData, stPos, pInData, len)
        Marshal.Copy(iv, 0, pIVData, 16)

        pLen = CInt(DecryptFirmware(pIVData, pInData, CUInt(len)))

        ReDim crypt(pLen - 1)
        Marshal.Copy(pInData, crypt, 0, pLen)
        Marshal.FreeCoTaskMem(pIVData)
        Marshal.FreeCoTaskMem(pInData)

    End Sub

    Public Sub OpenEManual(ByVal sNavi As String)
        Dim psi As ProcessStartInfo = New ProcessStartInfo()
        Dim oReg As Class_Registry = New Class_Registry(Class_Registry.RegTopKeyType.LocalMachine)
        Dim oData As Object

        ' Reads the viewer's executable path from a machine-wide registry value. If it is missing
        ' or empty, the method simply returns without showing anything.
        oData = oReg.GetRegistryData("SOFTWARE\WOW6432Node\MELVIRIX\e-Manual Viewer", "AppMain")
        If (oData Is Nothing) Then
            Exit Sub
        End If

        Dim sApp As String = oData.ToString
        If (sApp.Length = 0) Then
            Exit Sub
        End If

        ' The language code comes from the LANGUAGE section and the topic id from the E-MANUAL
        ' section keyed by sNavi. Both are read from the language data that SetMessageLanguage
        ' loaded.
        Dim sLang As String = GetIniValue(Class_Main.gastLanguageData.astLanguage, "Code")
        Dim sId As String = GetIniValue(Class_Main.gastLanguageData.astEManual, sNavi)

        If ((sLang.Length = 0) Or (sId.Length = 0)) Then
            Exit Sub
        End If

        psi.FileName = sApp
        ' Passes the main window handle as upper-case hex with a trailing "H". For example, a
        ' handle of 0x1A2B gives "-H:1A2BH", followed by the language and topic id options.
        psi.Arguments = $"-H:{CUInt(CInt(Form_Main.gpHandle)):X}H -L:{sLang} -C:ID={sId}"

        psi.UseShellExecute = True
        ' The process is started through the shell, and only a reference to it is kept. Nothing
        ' here waits for it or reads its result.
        _process = Process.Start(psi)

    End Sub

End Module
