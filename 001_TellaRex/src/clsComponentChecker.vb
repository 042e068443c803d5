' Probes the local machine for installed web-related software when an instance is constructed, and
' caches the results for read-only properties. It first reads TellaRex_Config.xml, which sits
' beside the executing assembly and lists registry checks for Framework and component entries. It
' then queries the Windows registry for IIS, the configured .NET Framework versions, the DHTMLEdit
' control, the Internet Explorer version and the configured components. The properties only read
' the cached fields and do not query the registry again. The constructor fixes the call order: the
' config must load before the Framework and component probes, and _SystemRoot must be set before
' the IIS and Framework probes.
Imports System.Xml
Imports Microsoft.Win32

Public Class clsComponentChecker
#Region "私有變數 =============================================================================="
    ''' <summary>
    ''' Windows folder path; it stays "" until the constructor sets it after GetConfig, and the IIS
    ''' and Framework probes read it to expand %windir% and build default install paths.
    ''' </summary>
    Dim _SystemRoot As String = ""
    '取得IIS資訊時需要的變數
    Dim _IISProductName As String = ""
    Dim _IISVersion As String = ""
    Dim _IISInstallPath As String = ""
    Dim _IISLibraryPath As String = ""

    '取得Microsoft DHTMLEdit Control資訊時需要的變數
    Dim _DHTMLedProductName As String = ""
    Dim _DHTMLedVersion As String = ""
    Dim _DHTMLedInstallPath As String = ""
    Dim _IEVersion As String = ""

    '取得Framework資訊時需要的變數；註：因為一台Server可以安裝多個Framework，故需以陣列記錄
    Dim _ConfigFrameworkCount As Integer = 0
    ''' <summary>
    ''' Framework check entries parsed from the config, with _ConfigFrameworkCount entries;
    ''' GetFrameworkInformation walks them in file order.
    ''' </summary>
    Private _ConfigFrameworkArray() As typeConfig
    Dim _FrameworkVersionCount As Integer = 0
    ''' <summary>
    ''' Declared with one slot, so a machine with no matching Framework has array length 1 but
    ''' _FrameworkVersionCount 0; every reader bounds its loop by the count rather than the array
    ''' length.
    ''' </summary>
    Private _FrameworkVersionArray(0) As typeComponent

    '需比對的component
    Dim _ConfigCount As Integer = 0
    ''' <summary>
    ''' Component check entries from the config; only ComponentName, hKey and KeyNode are used when
    ''' probing.
    ''' </summary>
    Private _ConfigArray() As typeConfig
    Dim _ComponentCount As Integer = 0
    ''' <summary>
    ''' Same sizing rule as _FrameworkVersionArray: _ComponentCount, not the array length, tells how
    ''' many entries are valid.
    ''' </summary>
    Private _ComponentArray(0) As typeComponent
#End Region
#Region "IIS ==================================================================================="
    Public ReadOnly Property IISProductName As String
        Get
            Return _IISProductName
        End Get
    End Property
    Public ReadOnly Property IISVersion As String
        Get
            Return _IISVersion
        End Get
    End Property
    Public ReadOnly Property IISInstallPath As String
        Get
            Return _IISInstallPath
        End Get
    End Property
    Public ReadOnly Property IISLibraryPath As String
        Get
            Return _IISLibraryPath
        End Get
    End Property


    Public ReadOnly Property DHTMLedProductName As String
        Get
            Return _DHTMLedProductName
        End Get
    End Property
    Public ReadOnly Property DHTMLedVersion As String
        Get
            Return _DHTMLedVersion
        End Get
    End Property
    Public ReadOnly Property DHTMLedInstallPath As String
        Get
            Return _DHTMLedInstallPath
        End Get
    End Property
    Public ReadOnly Property IEVersion As String
        Get
            Return _IEVersion
        End Get
    End Property


#End Region
#Region "Framework ============================================================================="
    ''' <summary>
    ''' The Integer count is returned as text through implicit conversion, so two detected versions
    ''' give "2".
    ''' </summary>
    Public ReadOnly Property FrameworkVersionCount() As String
        Get
            Return _FrameworkVersionCount
        End Get
    End Property
    ''' <summary>
    ''' Joins the configured version labels of the detected Frameworks with "|", so labels "2.0" and
    ''' "4.0" give "2.0|4.0"; with none detected the result is "".
    ''' </summary>
    Public ReadOnly Property FrameworkVersionList() As String
        Get
            Dim lvReturn As String = ""
            Dim lvI As Integer
            For lvI = 0 To _FrameworkVersionCount - 1
                If lvReturn <> "" Then lvReturn = lvReturn & "|"
                lvReturn = lvReturn & _FrameworkVersionArray(lvI).ConfigVersionName
            Next
            Return lvReturn
        End Get
    End Property
    ''' <summary>(IIndex)
    ''' 讀取Framework產品名稱
    ''' </summary>
    ''' <value>String</value>
    Default Public ReadOnly Property FrameworkProductName(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _FrameworkVersionCount Then
                    Return _FrameworkVersionArray(mIndex).ProductName
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Framework產品名稱 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>(IIndex)
    ''' 讀取Framework版本名稱
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property FrameworkVersion(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _FrameworkVersionCount Then
                    Return _FrameworkVersionArray(mIndex).ConfigVersionName
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Framework版本名稱 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>(IIndex)
    ''' 讀取Framework安裝路徑
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property FrameworkInstallPath(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _FrameworkVersionCount Then
                    Return _FrameworkVersionArray(mIndex).InstallPath
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Framework安裝路徑 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Matches the version string read from the registry, not the configured label used by
    ''' FrameworkBeInstall, so the caller must pass the full registry value.
    ''' </summary>
    Public ReadOnly Property FrameworkInstallPath(ByVal Version As String) As String
        Get
            Try
                Dim lvI As Integer
                For lvI = 0 To _FrameworkVersionCount - 1
                    If _FrameworkVersionArray(lvI).Version = Version Then
                        Return _FrameworkVersionArray(lvI).InstallPath
                    End If
                Next
                ' This not-installed exception is raised inside the Try, so the Catch below wraps
                ' it again and the final message contains both texts.
                Throw New System.Exception("無法讀取Framework安裝路徑 : Version=" & Version & " 未安裝")
            Catch ex As Exception
                Throw New System.Exception("無法讀取Framework安裝路徑 : Version=" & Version & ex.Message)
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Compares against the configured label, so it answers whether a config entry's install flag
    ''' read "1" when the instance was built.
    ''' </summary>
    Public ReadOnly Property FrameworkBeInstall(ByVal Version As String) As Boolean
        Get
            Try
                Dim lvI As Integer
                For lvI = 0 To _FrameworkVersionCount - 1
                    If _FrameworkVersionArray(lvI).ConfigVersionName = Version Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New System.Exception("無法讀取Framework是否安裝 : Version=" & Version & ex.Message)
            End Try
        End Get

    End Property
#End Region

#Region "component ============================================================================="
    ''' <summary>
    ''' Number of configured components whose registry value was non-empty, returned as text.
    ''' </summary>
    Public ReadOnly Property ComponentCount() As String
        Get
            Return _ComponentCount
        End Get
    End Property
    Public ReadOnly Property ComponentProductName(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _ComponentCount Then
                    Return _ComponentArray(mIndex).ProductName
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Component名稱 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The Version slot of a component holds the raw registry value found at its KeyNode, which is
    ''' what this returns.
    ''' </summary>
    Public ReadOnly Property ComponentKeyNodeValue(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _ComponentCount Then
                    Return _ComponentArray(mIndex).Version
                Else
                    Return ""
                End If
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組元件KeyNode的值 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The first entry whose name matches wins if the config repeats a name; an unknown name gives
    ''' "".
    ''' </summary>
    Public ReadOnly Property ComponentKeyNodeValue(ByVal ComponentName As String) As String
        Get
            Try
                Dim lvI As Integer
                For lvI = 0 To _ComponentCount - 1
                    If _ComponentArray(lvI).ProductName = ComponentName Then
                        Return _ComponentArray(lvI).Version
                    End If
                Next
                Return ""
            Catch ex As Exception
                Throw New System.Exception("無法讀取" & ComponentName & "元件KeyNode的值 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' True only if the component's registry value was non-empty when the instance was built.
    ''' </summary>
    Public ReadOnly Property ComponentBeInstall(ByVal ComponentName As String) As Boolean
        Get
            Try
                Dim lvI As Integer
                For lvI = 0 To _ComponentCount - 1
                    If _ComponentArray(lvI).ProductName = ComponentName Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New System.Exception("無法讀取" & ComponentName & "元件KeyNode的值 : " & ex.Message)
            End Try
        End Get
    End Property
#End Region

#Region "Methods ==============================================================================="
    Private Sub GetConfig()
        Const ConfigFileName As String = "TellaRex_Config.xml"

        ' The config path is built from the directory of the running assembly, so the working
        ' directory has no effect.
        Dim ConfigFile As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\" + ConfigFileName
        If Not IO.File.Exists(ConfigFile) Then
            ' Raised before the Try, so this message skips the generic load-error wrapping below
            ' and is wrapped only by the constructor.
            Throw New Exception("找不到設定檔：" + ConfigFile)
        End If
        Dim lvI As Integer
        Try
            Dim lvXR As XmlDocument
            Dim lvXN As XmlNodeList
            lvXR = New XmlDocument()
            Try
                lvXR.Load(ConfigFile)
            Catch ex As Exception
                Throw New Exception("無法載入設定檔 " + ConfigFileName + "，原因是：" + ex.Message)
            End Try
            Rem Framework
            lvXN = lvXR.SelectNodes("//FrameworkList/Framework")
            ' The "//" XPath matches FrameworkList/Framework elements at any depth in the
            ' document.
            _ConfigFrameworkCount = lvXN.Count
            _ConfigFrameworkArray = Nothing
            ' ReDim to count-1 sizes the array exactly; with zero matching nodes this is
            ' ReDim(-1), which gives an empty array, and the loop does not run.
            ReDim _ConfigFrameworkArray(_ConfigFrameworkCount - 1)
            For lvI = 0 To _ConfigFrameworkCount - 1
                ' A missing child element leaves that field Nothing; present values are trimmed.
                If lvXN(lvI).SelectSingleNode("./Version") IsNot Nothing Then _ConfigFrameworkArray(lvI).Version = Trim(lvXN(lvI).SelectSingleNode("./Version").InnerText & "")
                If lvXN(lvI).SelectSingleNode("./hKey") IsNot Nothing Then _ConfigFrameworkArray(lvI).hKey = Trim(lvXN(lvI).SelectSingleNode("./hKey").InnerText & "")
                If lvXN(lvI).SelectSingleNode("./KeyNode") IsNot Nothing Then _ConfigFrameworkArray(lvI).KeyNode = Trim(lvXN(lvI).SelectSingleNode("./KeyNode").InnerText & "")
            Next
            lvXN = Nothing
            Rem Component
            lvXN = lvXR.SelectNodes("//ComponentList/Component")
            _ConfigCount = lvXN.Count
            _ConfigArray = Nothing
            ' Same sizing as the Framework list, so an empty ComponentList yields zero component
            ' checks.
            ReDim _ConfigArray(_ConfigCount - 1)
            For lvI = 0 To _ConfigCount - 1
                If lvXN(lvI).SelectSingleNode("./ComponentName") IsNot Nothing Then _ConfigArray(lvI).ComponentName = Trim(lvXN(lvI).SelectSingleNode("./ComponentName").InnerText & "")
                If lvXN(lvI).SelectSingleNode("./Version") IsNot Nothing Then _ConfigArray(lvI).Version = Trim(lvXN(lvI).SelectSingleNode("./Version").InnerText & "")
                If lvXN(lvI).SelectSingleNode("./hKey") IsNot Nothing Then _ConfigArray(lvI).hKey = Trim(lvXN(lvI).SelectSingleNode("./hKey").InnerText & "")
                If lvXN(lvI).SelectSingleNode("./KeyNode") IsNot Nothing Then _ConfigArray(lvI).KeyNode = Trim(lvXN(lvI).SelectSingleNode("./KeyNode").InnerText & "")
            Next
            lvXN = Nothing
            lvXR = Nothing
        Catch ex As Exception
            Throw New System.Exception("載入設定檔發生意外錯誤：" + ConfigFile + "," + ex.Message)
        End Try
    End Sub

    Private Sub GetIISInformation()
        Try
            ' MajorVersion is stored as a number in the registry and becomes text through implicit
            ' conversion, so 10 becomes "10"; a missing value or key leaves it blank and skips the
            ' rest.
            _IISVersion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\W3SVC\Parameters\", "MajorVersion", "")
            If _IISVersion <> "" Then
                ' The product name is a fixed label; only the version and paths come from the
                ' registry.
                _IISProductName = "Internet Information Services (IIS)"
                _IISInstallPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\W3SVC\Parameters\", "InstallPath", "")
                If _IISInstallPath <> "" Then
                    ' String.Replace is case-sensitive, so only the exact token %windir% is
                    ' expanded to the Windows folder.
                    _IISInstallPath = _IISInstallPath.Replace("%windir%", _SystemRoot)
                End If
                _IISLibraryPath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\W3SVC\Performance\", "Library", "")
                If _IISLibraryPath <> "" Then
                    _IISLibraryPath = _IISLibraryPath.Replace("%windir%", _SystemRoot)
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception("GetIISInformation錯誤:" & ex.Message)
        End Try
    End Sub
    Private Sub GetDHTMLedInformation()
        Try
            '取得CLSID
            Dim mClassKey As String = "HKEY_CLASSES_ROOT\DHTMLEdit.DHTMLEdit\CLSID\"
            ' Reads the default value of the ProgID's CLSID subkey to get the class identifier
            ' used in the lookups below.
            Dim mCLSID As String = My.Computer.Registry.GetValue(mClassKey, "", "")
            If mCLSID <> "" Then
                mClassKey = "HKEY_CLASSES_ROOT\CLSID\" & mCLSID
                _DHTMLedProductName = My.Computer.Registry.GetValue(mClassKey, "", "")
                ' An empty default under the native CLSID key triggers a second try under
                ' Wow6432Node, but only on a 64-bit OS.
                If _DHTMLedProductName = "" Then
                    If Environment.Is64BitOperatingSystem Then
                        mClassKey = "HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" & mCLSID
                        _DHTMLedProductName = My.Computer.Registry.GetValue(mClassKey, "", "")
                    End If
                End If


                ' mClassKey still holds whichever CLSID path was tried last, so on a 64-bit OS
                ' where the native lookup was empty, the version and the server path also come
                ' from the Wow6432Node branch.
                _DHTMLedVersion = My.Computer.Registry.GetValue(mClassKey & "\Version\", "", "")
                _DHTMLedInstallPath = My.Computer.Registry.GetValue(mClassKey & "\InprocServer32\", "", "")
            End If
        Catch ex As Exception
            Throw New System.Exception("GetDHTMLedInformation錯誤:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' 讀取IE版本
    ''' </summary>
    Private Sub GetIEInformation()
        Try
            Dim mKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Internet Explorer\"
            Dim mValue As String = "svcVersion"
            ' Prefers svcVersion; appending "" turns a Nothing result into "" so the fallback test
            ' below works.
            _IEVersion = My.Computer.Registry.GetValue(mKey, mValue, "") & ""
            If _IEVersion = "" Then
                ' Falls back to the Version value when svcVersion is absent or empty.
                mValue = "Version"
                _IEVersion = My.Computer.Registry.GetValue(mKey, mValue, "") & ""
            End If
        Catch ex As Exception
            Throw New System.Exception("GetIEInformation錯誤:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' 讀取Framework資訊
    ''' </summary>
    Private Sub GetFrameworkInformation()
        Dim Framework32Path As String

        Dim mInst As String = ""
        Dim mVersion As String = ""
        Dim mSP As String = ""

        ' Despite the variable name, on a 64-bit OS the fallback base path is the Framework64
        ' folder.
        Framework32Path = _SystemRoot & "\Microsoft.NET\Framework\"
        If Environment.Is64BitOperatingSystem Then Framework32Path = _SystemRoot & "\Microsoft.NET\Framework64\"
        Dim lvI As Integer
        Try
            For lvI = 0 To _ConfigFrameworkCount - 1
                mInst = My.Computer.Registry.GetValue(_ConfigFrameworkArray(lvI).hKey, _ConfigFrameworkArray(lvI).KeyNode, "")
                ' An entry counts as installed only when its KeyNode value reads exactly "1" (a
                ' stored number 1 converts to "1"); any other value or a missing key skips it.
                If mInst = "1" Then
                    ' ReDim Preserve grows the array by exactly one slot for the entry about to be
                    ' filled. The array starts with one empty slot, so its length is not the
                    ' count; only _FrameworkVersionCount says how many entries are valid.
                    ReDim Preserve _FrameworkVersionArray(_FrameworkVersionCount)
                    mSP = My.Computer.Registry.GetValue(_ConfigFrameworkArray(lvI).hKey, "SP", "")
                    mVersion = My.Computer.Registry.GetValue(_ConfigFrameworkArray(lvI).hKey, "Version", "")
                    _FrameworkVersionArray(_FrameworkVersionCount).ConfigVersionName = _ConfigFrameworkArray(lvI).Version
                    _FrameworkVersionArray(_FrameworkVersionCount).Version = mVersion
                    ' The service pack is appended only when present, so version "2.0.50727.4927"
                    ' with SP "2" gives ".NET Framework 2.0.50727.4927 (SP2)".
                    _FrameworkVersionArray(_FrameworkVersionCount).ProductName = ".NET Framework " & mVersion & IIf(mSP <> "", " (SP" & mSP & ")", "")
                    _FrameworkVersionArray(_FrameworkVersionCount).InstallPath = My.Computer.Registry.GetValue(_ConfigFrameworkArray(lvI).hKey, "InstallPath", "")
                    ' When the registry gives no InstallPath, a folder name is derived under the
                    ' base path chosen above.
                    If _FrameworkVersionArray(_FrameworkVersionCount).InstallPath = "" Then
                        ' The "3.0" label gets the fixed folder v3.0; the registry version string
                        ' is not used for it.
                        If _ConfigFrameworkArray(lvI).Version = "3.0" Then
                            _FrameworkVersionArray(_FrameworkVersionCount).InstallPath = Framework32Path & "v3.0"
                        Else
                            ' Keeps the first nine characters of the version, so "4.0.30319.xxxx"
                            ' becomes v4.0.30319 and "2.0.50727.4927" becomes v2.0.50727.
                            _FrameworkVersionArray(_FrameworkVersionCount).InstallPath = Framework32Path & "v" & Mid(mVersion, 1, 9)
                        End If
                    End If
                    ' The count goes up only after the slot is filled, so the slot index used
                    ' above always equals the old count.
                    _FrameworkVersionCount = _FrameworkVersionCount + 1
                End If
            Next
        Catch ex As Exception
            Throw New System.Exception("GetFrameworkInformation錯誤:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' 讀取Component資訊
    ''' </summary>
    Private Sub GetComponentInformation()
        Dim mValue As String = ""
        Dim lvI As Integer
        Try
            ' Counts are not reset here; they start from zero because the constructor calls this
            ' once per instance.
            For lvI = 0 To _ConfigCount - 1
                mValue = My.Computer.Registry.GetValue(_ConfigArray(lvI).hKey, _ConfigArray(lvI).KeyNode, "")
                ' Any non-empty value means the component is present, and that value is stored as
                ' its Version.
                If mValue <> "" Then
                    ' Grows the array to hold index _ComponentCount, the slot filled just below.
                    ReDim Preserve _ComponentArray(_ComponentCount)
                    _ComponentArray(_ComponentCount).ProductName = _ConfigArray(lvI).ComponentName
                    _ComponentArray(_ComponentCount).Version = mValue
                    _ComponentCount = _ComponentCount + 1
                End If
            Next
        Catch ex As Exception
            Throw New System.Exception("GetComponentformation錯誤:" & ex.Message)
        End Try
    End Sub
#End Region
    Public Sub New()
        Try
            ' GetConfig runs first because the Framework and component probes iterate its arrays.
            GetConfig()
            ' Set after GetConfig and before the IIS and Framework probes, which read it.
            _SystemRoot = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
            GetIISInformation()                     '取得IIS資訊
            GetFrameworkInformation()       '取得Framework資訊
            GetDHTMLedInformation()         '取得Microsoft DHTMLEdit Control資訊
            GetIEInformation()              '讀取IE資訊
            GetComponentInformation()       '讀取Component資訊
        Catch ex As Exception
            ' Any failure in the probes aborts construction, so no instance exists with partly
            ' gathered data.
            Throw New System.Exception("clsComponentChecker初始化發生意外錯誤:" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Used for both config lists: Framework entries leave ComponentName unset, and component
    ''' entries use it as the display name.
    ''' </summary>
    Private Structure typeConfig
        Dim Version As String
        Dim ComponentName As String
        Dim hKey As String
        Dim KeyNode As String
    End Structure
    ''' <summary>
    ''' ConfigVersionName keeps the label from the config, while Version holds what the registry
    ''' reported (for components, the raw KeyNode value).
    ''' </summary>
    Private Structure typeComponent
        Dim ConfigVersionName As String
        Dim ProductName As String
        Dim Version As String
        Dim InstallPath As String
    End Structure
End Class
