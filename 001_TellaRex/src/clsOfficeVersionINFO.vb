''' <summary>
''' 取得Office版本資訊的Class。Every registry read happens once in New; the properties return that
''' snapshot. Editions are found under HKLM\SOFTWARE\Microsoft\Office\{11.0..16.0}, and a 32-bit
''' edition on 64-bit Windows under the Wow6432Node view.
''' </summary>
Public Class clsOfficeVersionINFO
#Region "私有變數 =============================================================================="
    Private ReadOnly _OfficeVersions As String(,) = {{"11.0", "2003"}, {"12.0", "2007"}, {"14.0", "2010"}, {"15.0", "2013"}, {"16.0", "2016"}}
    ''' <summary>Registry folder names of the apps, in the order of the app argument 1 to 4.</summary>
    Private ReadOnly _AppNames As String() = {"Word", "Excel", "PowerPoint", "Access"}
    ''' <summary>Type library GUIDs of Word, Excel, PowerPoint and Access, whose version subkeys name their PIA.</summary>
    Private ReadOnly _AppTypeLibs As String() = {"{00020905-0000-0000-C000-000000000046}", "{00020813-0000-0000-C000-000000000046}", "{91493440-5A91-11CF-8700-00AA0060263B}", "{4AFFC9A0-5F99-101B-AF4E-00AA003F0F07}"}

    Dim _OfficeVersionCount As Integer = 0
    Private _OfficeArray(0) As typeOffice
    Dim _AccessOLEDB_BitVersion As String = ""
#End Region

#Region "Properties ============================================================================"
    ''' <summary>已安裝的Office版本數量</summary>
    Public ReadOnly Property OfficeVersionCount As Integer
        Get
            Return _OfficeVersionCount
        End Get
    End Property
    ''' <summary>Joins the edition names with "|" in index order, for example "2010|2016".</summary>
    Public ReadOnly Property OfficeVersionList As String
        Get
            Dim lvReturn As String = ""
            For lvI = 0 To _OfficeVersionCount - 1
                If lvReturn <> "" Then lvReturn = lvReturn & "|"
                lvReturn = lvReturn & _OfficeArray(lvI).VersionName
            Next
            Return lvReturn
        End Get
    End Property
    ''' <summary>Office安裝路徑; an out-of-range index returns "".</summary>
    Public ReadOnly Property InstallRootPath(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _OfficeVersionCount Then Return _OfficeArray(mIndex).InstallRoot
                Return ""
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Office安裝路徑 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>Office產品名稱, for example "Microsoft Office 2016"; an out-of-range index returns "".</summary>
    Public ReadOnly Property ProductName(ByVal mIndex As Integer) As String
        Get
            Try
                If mIndex >= 0 And mIndex < _OfficeVersionCount Then Return _OfficeArray(mIndex).ProductName
                Return ""
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Office產品名稱 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>是否安裝該應用程式: app 1 Word, 2 Excel, 3 PowerPoint, 4 Access.</summary>
    Public ReadOnly Property BeInstall(ByVal mIndex As Integer, ByVal mApp As Integer) As Boolean
        Get
            Try
                If mIndex >= 0 And mIndex < _OfficeVersionCount And mApp >= 1 And mApp <= 4 Then Return _OfficeArray(mIndex).AppInstalled(mApp - 1)
                Return False
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Office應用程式是否安裝 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>是否安裝該應用程式的PIA (Primary Interop Assembly): app 1 Word, 2 Excel, 3 PowerPoint, 4 Access.</summary>
    Public ReadOnly Property BePIAInstall(ByVal mIndex As Integer, ByVal mApp As Integer) As Boolean
        Get
            Try
                If mIndex >= 0 And mIndex < _OfficeVersionCount And mApp >= 1 And mApp <= 4 Then Return _OfficeArray(mIndex).PIAInstalled(mApp - 1)
                Return False
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Office PIA是否安裝 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>Office是否已啟用</summary>
    Public ReadOnly Property BeOfficeActivated(ByVal mIndex As Integer) As Boolean
        Get
            Try
                If mIndex >= 0 And mIndex < _OfficeVersionCount Then Return _OfficeArray(mIndex).Activated
                Return False
            Catch ex As Exception
                Throw New System.Exception("無法讀取第" & mIndex & "組Office是否啟用 : " & ex.Message)
            End Try
        End Get
    End Property
    ''' <summary>Access OLEDB的位元版本: "x64", "x86", or "" when the provider is not registered.</summary>
    Public ReadOnly Property AccessOLEDB_BitVersion As String
        Get
            Return _AccessOLEDB_BitVersion
        End Get
    End Property
#End Region

#Region "Methods ==============================================================================="
    Private Sub GetOfficeInformation()
        Try
            For lvI = 0 To _OfficeVersions.GetUpperBound(0)
                Dim mVersion As String = _OfficeVersions(lvI, 0)
                ' The native view first; a 32-bit edition on 64-bit Windows is recorded under Wow6432Node.
                Dim mKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\" & mVersion & "\"
                Dim mRoot As String = My.Computer.Registry.GetValue(mKey & "Common\InstallRoot\", "Path", "")
                If mRoot = "" And Environment.Is64BitOperatingSystem Then
                    mKey = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" & mVersion & "\"
                    mRoot = My.Computer.Registry.GetValue(mKey & "Common\InstallRoot\", "Path", "")
                End If
                If mRoot <> "" Then
                    ReDim Preserve _OfficeArray(_OfficeVersionCount)
                    With _OfficeArray(_OfficeVersionCount)
                        .VersionName = _OfficeVersions(lvI, 1)
                        .ProductName = "Microsoft Office " & .VersionName
                        .InstallRoot = mRoot
                        ReDim .AppInstalled(3)
                        ReDim .PIAInstalled(3)
                        For lvApp = 0 To 3
                            .AppInstalled(lvApp) = My.Computer.Registry.GetValue(mKey & _AppNames(lvApp) & "\InstallRoot\", "Path", "") <> ""
                            .PIAInstalled(lvApp) = HavePIA(_AppTypeLibs(lvApp), mVersion)
                        Next
                        .Activated = HaveActivation(mKey & "Registration")
                    End With
                    _OfficeVersionCount = _OfficeVersionCount + 1
                End If
            Next
        Catch ex As Exception
            Throw New System.Exception("GetOfficeInformation錯誤:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A PIA is installed when a version subkey of the app's type library names a
    ''' PrimaryInteropAssemblyName of this Office version, e.g. "Microsoft.Office.Interop.Word, Version=16.0.0.0, ...".
    ''' </summary>
    Private Function HavePIA(ByVal mTypeLib As String, ByVal mVersion As String) As Boolean
        Using lvKey = My.Computer.Registry.ClassesRoot.OpenSubKey("TypeLib\" & mTypeLib)
            If lvKey Is Nothing Then Return False
            For Each lvSub As String In lvKey.GetSubKeyNames()
                Using lvVer = lvKey.OpenSubKey(lvSub)
                    If InStr(lvVer.GetValue("PrimaryInteropAssemblyName", "") & "", "Version=" & mVersion & ".0.0") > 0 Then Return True
                End Using
            Next
        End Using
        Return False
    End Function

    ''' <summary>
    ''' The activation source: the edition's Registration\{product code} subkeys, where Office records
    ''' the DigitalProductID of an installed and activated product key. (WMI's SoftwareLicensingProduct
    ''' is not available under Mono, so it is not used.)
    ''' </summary>
    Private Function HaveActivation(ByVal mRegistrationKey As String) As Boolean
        Using lvKey = My.Computer.Registry.LocalMachine.OpenSubKey(mRegistrationKey.Substring("HKEY_LOCAL_MACHINE\".Length))
            If lvKey Is Nothing Then Return False
            For Each lvSub As String In lvKey.GetSubKeyNames()
                Using lvProduct = lvKey.OpenSubKey(lvSub)
                    If lvProduct.GetValue("DigitalProductID") IsNot Nothing Then Return True
                End Using
            Next
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Reads the Access OLEDB provider's CLSID, then its InprocServer32 in the native view (x64 on a
    ''' 64-bit OS) or in the Wow6432Node view (x86), as GetDHTMLedInformation does.
    ''' </summary>
    Private Sub GetAccessOLEDBInformation()
        Try
            Dim mCLSID As String = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Microsoft.ACE.OLEDB.12.0\CLSID\", "", "")
            If mCLSID <> "" Then
                If My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" & mCLSID & "\InprocServer32\", "", "") <> "" Then
                    _AccessOLEDB_BitVersion = IIf(Environment.Is64BitOperatingSystem, "x64", "x86")
                ElseIf Environment.Is64BitOperatingSystem AndAlso My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" & mCLSID & "\InprocServer32\", "", "") <> "" Then
                    _AccessOLEDB_BitVersion = "x86"
                End If
            End If
        Catch ex As Exception
            Throw New System.Exception("GetAccessOLEDBInformation錯誤:" & ex.Message)
        End Try
    End Sub
#End Region

    Public Sub New()
        Try
            GetOfficeInformation()          '取得Office資訊
            GetAccessOLEDBInformation()     '取得Access OLEDB位元版本
        Catch ex As Exception
            Throw New System.Exception("clsOfficeVersionINFO初始化發生意外錯誤:" & ex.Message)
        End Try
    End Sub

    Private Structure typeOffice
        Dim VersionName As String
        Dim ProductName As String
        Dim InstallRoot As String
        Dim AppInstalled() As Boolean
        Dim PIAInstalled() As Boolean
        Dim Activated As Boolean
    End Structure
End Class
