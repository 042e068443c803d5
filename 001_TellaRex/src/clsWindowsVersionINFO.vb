''' <summary>取得Windows系統資訊的Class</summary>
Public Class clsWindowsVersionINFO

    ''' <summary>電腦名稱</summary>
    Public ReadOnly Property ComputerName As String = ""
    ''' <summary>OS產品名稱</summary>
    Public ReadOnly Property OSProductName As String = ""
    ''' <summary>OS版本</summary>
    Public ReadOnly Property OSVersion As String = ""
    ''' <summary>地區及語系</summary>
    Public ReadOnly Property UICulture As String = ""
    ''' <summary>已安裝TWN曆</summary>
    Public ReadOnly Property bInstalledTWNCalendar As Boolean = False

    ''' <summary>是否為x64 Windows OS</summary>
    Public ReadOnly Property IS_x64_OS As Boolean = False
    ''' <summary>系統根目錄路徑</summary>
    Public ReadOnly Property SystemRoot As String = ""
    ''' <summary>Shell名稱</summary>
    Public ReadOnly Property ShellName As String = ""
    ''' <summary>已啟動UAC</summary>
    Public ReadOnly Property bEnabledUAC As Boolean = False
    ''' <summary>LMCompatibilityLevel</summary>
    Public ReadOnly Property LMCompatibilityLevel As String = ""
    ''' <summary>IRPStackSize</summary>
    Public ReadOnly Property IRPStackSize As String = ""

    ''' <summary>網路數量</summary>
    Public ReadOnly Property NetworkCount As String
        Get
            ' Counts one entry per kept IPv4 or other non-IPv6 unicast address, not one per
            ' adapter, so one adapter with two such addresses adds 2.
            Return _NetworkCount
        End Get
    End Property
    ''' <summary>網路名稱陣列</summary>
    Default Public ReadOnly Property NetworkName(NetIndex As Integer) As String
        Get
            Try
                ' Both bounds are checked before the array is touched, so an index outside 0 to
                ' count minus 1 returns "" instead of throwing. This also covers the case where no
                ' address was kept and the array is still Nothing.
                If NetIndex >= 0 And NetIndex < _NetworkCount Then
                    Return _NetworkArray(NetIndex).AdapterName
                Else
                    Return ""
                End If
            Catch ex As Exception
                ' Any failure is rethrown with the index put into the message, and the original
                ' exception is not attached.
                Throw New Exception("無法讀取第" & NetIndex & "組NetworkName : " & ex.Message)
            End Try
        End Get
    End Property
    'IP陣列
    Public ReadOnly Property IP(mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _NetworkCount Then
                    ' Uses the same index space as NetworkName and DHCPServerIP, so index i of
                    ' each refers to the same kept address.
                    Return _NetworkArray(mIndex).IP
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New Exception("無法讀取第" & mIndex & "組IP : " & ex.Message)
            End Try
        End Get
    End Property
    'DHCPServerIP陣列
    Public ReadOnly Property DHCPServerIP(mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _NetworkCount Then
                    ' Holds Nothing rather than "" for an entry whose adapter reported no DHCP
                    ' server, because the constructor never sets the field in that case.
                    Return _NetworkArray(mIndex).DHCPServerIP
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New Exception("無法讀取第" & mIndex & "組DHCPServerIP : " & ex.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Number of filled slots in _NetworkArray. The indexers use it as their upper bound because
    ''' the array itself may be Nothing.
    ''' </summary>
    Private _NetworkCount As Integer = 0
    ''' <summary>
    ''' Starts with one slot, but the constructor sets it to Nothing and regrows it one element per
    ''' kept address.
    ''' </summary>
    Private _NetworkArray(0) As typeNetwork

    ''' <summary>
    ''' One record per kept unicast address. The adapter name and DHCP server repeat across records
    ''' from the same adapter.
    ''' </summary>
    Private Structure typeNetwork
        Public AdapterName As String
        Public IP As String
        Public DHCPServerIP As String
    End Structure

    'LsaCompatibilityLevel 值
    ''' <summary>
    ''' These map the LMCompatibilityLevel registry values 0 to 5 to the descriptions below.
    ''' </summary>
    Private Const USE_LM_NTLM As Integer = 0
    Private Const USE_NTLMv2 As Integer = 1
    Private Const ONLY_NTLM As Integer = 2
    Private Const ONLY_NTLMv2 As Integer = 3
    Private Const ONLY_NTLMv2_REJECT_LM As Integer = 4
    Private Const ONLY_NTLMv2_REJECT_LM_NTLM As Integer = 5

    ''' <summary>
    ''' Gathers every value once, when the object is built, so the properties are a snapshot. Any
    ''' failure goes to the single handler at the end, and the caller gets an exception instead of a
    ''' partly filled object.
    ''' </summary>
    Public Sub New()

        Try
            '電腦名稱
            _ComputerName = Environment.MachineName
            '作業系統
            _OSProductName = My.Computer.Info.OSFullName & " " & Environment.OSVersion.ServicePack
            _OSVersion = My.Computer.Info.OSVersion
            '地區及語系
            _UICulture = My.Computer.Info.InstalledUICulture.EnglishName

            '已安裝TWN曆
            For Each Calendar In My.Computer.Info.InstalledUICulture.OptionalCalendars
                ' Matches on the calendar's type name, so the flag only ever turns on and a second
                ' match changes nothing.
                If Calendar.GetType().Name = "TaiwanCalendar" Then
                    _bInstalledTWNCalendar = True
                End If
            Next

            '是否為x64 Windows系統
            If Environment.Is64BitOperatingSystem = True Then
                _IS_x64_OS = True
            Else
                _IS_x64_OS = False
            End If
            'windows目錄
            _SystemRoot = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
            'SHELL
            _ShellName = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\MICROSOFT\WINDOWS NT\CURRENTVERSION\Winlogon\", "Shell", "")
            'UAC設定
            If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System\", "ConsentPromptBehaviorAdmin", "0").ToString = "0" AndAlso My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System\", "PromptOnSecureDesktop", "0").ToString = "0" Then
                ' UAC is reported off only when both policy values read "0". A missing value
                ' defaults to "0", so ConsentPromptBehaviorAdmin 5 with PromptOnSecureDesktop
                ' missing still gives True.
                _bEnabledUAC = False
            Else
                _bEnabledUAC = True
            End If
            'LMCompatibilityLevel
            Dim vLMCompat As Double = Val(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa\", "LMCompatibilityLevel", "-1"))
            ' The default "-1" marks an absent value and leaves the text empty. A value outside 0
            ' to 5, such as 7, matches no branch and also leaves it "". For example, 3 maps to
            ' ONLY_NTLMv2.
            If vLMCompat = -1 Then
                _LMCompatibilityLevel = ""
            ElseIf vLMCompat = USE_LM_NTLM Then
                _LMCompatibilityLevel = "傳送LM和NTLM回應"
            ElseIf vLMCompat = USE_NTLMv2 Then
                _LMCompatibilityLevel = "傳送LM和NTLM - 如有交涉，使用NTLMv2工作階段安全性"
            ElseIf vLMCompat = ONLY_NTLM Then
                _LMCompatibilityLevel = "只傳送NTLM回應"
            ElseIf vLMCompat = ONLY_NTLMv2 Then
                _LMCompatibilityLevel = "只傳送NTLMv2回應"
            ElseIf vLMCompat = ONLY_NTLMv2_REJECT_LM Then
                _LMCompatibilityLevel = "只傳送NTLMv2回應。拒絕LM"
            ElseIf vLMCompat = ONLY_NTLMv2_REJECT_LM_NTLM Then
                _LMCompatibilityLevel = "只傳送NTLMv2回應。拒絕LM和NTLM"
            End If
            'IRPStackSize
            _IRPStackSize = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\System\CurrentControlSet\Services\LanmanServer\Parameters", "IRPStackSize", "")

            'NetworkInfo
            Dim adapters As System.Net.NetworkInformation.NetworkInterface()
            adapters = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces() '陣列處理。
            ' Resets the list before filling it. If no address is kept, the array stays Nothing
            ' and the count stays 0.
            _NetworkArray = Nothing
            _NetworkCount = 0
            For Each adapter As System.Net.NetworkInformation.NetworkInterface In adapters '列出所有網卡。
                Dim adapterProperties As System.Net.NetworkInformation.IPInterfaceProperties
                adapterProperties = adapter.GetIPProperties() '取得網卡屬性
                Dim DhcpServers As System.Net.NetworkInformation.IPAddressCollection
                DhcpServers = adapterProperties.DhcpServerAddresses() '取得DHCP Server位置
                For Each unicastAddr As System.Net.NetworkInformation.UnicastIPAddressInformation In adapterProperties.UnicastAddresses
                    If System.Net.IPAddress.IsLoopback(unicastAddr.Address) Then
                        'skip loopback
                    Else
                        If unicastAddr.Address.AddressFamily <> System.Net.Sockets.AddressFamily.InterNetworkV6 Then '去掉IPv6
                            ' Grows the array by one, keeping earlier entries. On the first pass
                            ' the array is Nothing, and ReDim creates it with a single slot.
                            ReDim Preserve _NetworkArray(_NetworkCount)
                            _NetworkArray(_NetworkCount).AdapterName = adapter.Name '取得NIC名稱
                            If DhcpServers.Count > 0 Then
                                For Each dhcpInfo As System.Net.IPAddress In DhcpServers
                                    ' Each server overwrites the previous one, so an adapter
                                    ' listing several DHCP servers keeps only the last in its
                                    ' entry.
                                    _NetworkArray(_NetworkCount).DHCPServerIP = dhcpInfo.ToString '取得DHCP Server IP
                                Next
                            End If
                            _NetworkArray(_NetworkCount).IP = unicastAddr.Address.ToString '取得該NIC的IP
                            ' The count advances only after the slot is filled, so it always
                            ' equals the array length once the loop ends.
                            _NetworkCount += 1
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            ' Wraps any failure from the registry, environment or network calls, keeping only the
            ' inner message text.
            Throw New Exception("clsWindowsINFO初始化發生意外錯誤:" & ex.Message)
        End Try

    End Sub

End Class
