Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  ローカライズされた文字列などを検索するための、厳密に型指定されたリソース クラスです。
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  このクラスで使用されているキャッシュされた ResourceManager インスタンスを返します。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("VFD_Update_Tool2.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  すべてについて、現在のスレッドの CurrentUICulture プロパティをオーバーライドします
        '''  現在のスレッドの CurrentUICulture プロパティをオーバーライドします。
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  System.Byte[] 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property A800_Boot() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("A800_Boot", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property About() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("About", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property AppIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("AppIcon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  System.Byte[] 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property D800_Boot() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("D800_Boot", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  System.Byte[] 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property E800_Boot() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("E800_Boot", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Ether() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ether", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Ether_Connect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ether_Connect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Ether_Connect2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ether_Connect2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Ethernet() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Ethernet", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property ExitApp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExitApp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property FileOpen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FileOpen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_APP_NAME() As String
            Get
                Return ResourceManager.GetString("IDS_APP_NAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_ARG_CMD_CREATE() As String
            Get
                Return ResourceManager.GetString("IDS_ARG_CMD_CREATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_ARG_CMD_MODE() As String
            Get
                Return ResourceManager.GetString("IDS_ARG_CMD_MODE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_ARG_CMD_PASSWORD() As String
            Get
                Return ResourceManager.GetString("IDS_ARG_CMD_PASSWORD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_ARG_DATA_NAGOYA() As String
            Get
                Return ResourceManager.GetString("IDS_ARG_DATA_NAGOYA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DISPLAY_AF800() As String
            Get
                Return ResourceManager.GetString("IDS_DISPLAY_AF800", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DISPLAY_E800() As String
            Get
                Return ResourceManager.GetString("IDS_DISPLAY_E800", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DISPLAY_NO_MODELNAME() As String
            Get
                Return ResourceManager.GetString("IDS_DISPLAY_NO_MODELNAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DISPLAY_NO_SERIAL() As String
            Get
                Return ResourceManager.GetString("IDS_DISPLAY_NO_SERIAL", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DLG_EXT_BIN() As String
            Get
                Return ResourceManager.GetString("IDS_DLG_EXT_BIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DLG_EXT_CSV() As String
            Get
                Return ResourceManager.GetString("IDS_DLG_EXT_CSV", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DLG_FILTER_BIN() As String
            Get
                Return ResourceManager.GetString("IDS_DLG_FILTER_BIN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_DLG_FILTER_CSV() As String
            Get
                Return ResourceManager.GetString("IDS_DLG_FILTER_CSV", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_DATE() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_DATE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_ERR_CLEAR() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_ERR_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_INTERFACE() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_INTERFACE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_INTERFACE_ETHERNET() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_INTERFACE_ETHERNET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_INTERFACE_USB() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_INTERFACE_USB", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_PR_CLEAR() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_PR_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_RESULT_FAILURE() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_RESULT_FAILURE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_RESULT_SUCCESS() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_RESULT_SUCCESS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_SERIAL1() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_SERIAL1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_SERIAL2() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_SERIAL2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_STATUS() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_STATUS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_TIME() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_TIME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_VERSION_NEW() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_VERSION_NEW", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_VERSION_OLD() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_VERSION_OLD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IDS_LOG_VFD_MODEL() As String
            Get
                Return ResourceManager.GetString("IDS_LOG_VFD_MODEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property LAN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LAN", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property LAN1() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("LAN1", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Language() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Language", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Icon 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Language1() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Language1", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Search", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property SplashScreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SplashScreen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property USB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("USB", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property USB_Connect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("USB_Connect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property USB_Connect2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("USB_Connect2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  System.Drawing.Bitmap 型のローカライズされたリソースを検索します。
        '''</summary>
        Friend ReadOnly Property アイコン() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("アイコン", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
