''' <summary>
''' Checks clsOfficeVersionINFO against registry keys the test writes itself, after first clearing
''' every Office, type library and OLEDB key it touches. One case builds a 32-bit 2016 edition under
''' Wow6432Node and checks the edition name, path, app flags, PIA flags and OLEDB bitness. It also
''' checks the "" and False answers for indexes out of range. The other case registers two native
''' editions and checks that activation follows a DigitalProductID value, not merely a Registration
''' subkey. Each assertion after a registry change reads a new object, because the class reads the
''' registry only in its constructor.
''' </summary>
Public Class OfficeVersionInfoTests
    Const OFFICE As String = HKLM & "SOFTWARE\Microsoft\Office"
    Const WOW_OFFICE As String = HKLM & "SOFTWARE\Wow6432Node\Microsoft\Office"
    Const WORD_TLB As String = HKCR & "TypeLib\{00020905-0000-0000-C000-000000000046}"
    Const ACE_CLSID As String = "{3BE786A0-0366-4F5C-9434-25CF162E475E}"

    Private Sub ClearOffice()
        ClearKey(OFFICE) : ClearKey(WOW_OFFICE) : ClearKey(WORD_TLB)
        ' All of HKCR\Wow6432Node is cleared, so no leftover InprocServer32 entry can make the
        ' OLEDB result x86.
        ClearKey(HKCR & "Microsoft.ACE.OLEDB.12.0") : ClearKey(HKCR & "CLSID\" & ACE_CLSID) : ClearKey(HKCR & "Wow6432Node")
    End Sub

    <Fact>
    Public Sub Reads32BitOffice2016On64BitWindows()
        ClearOffice()
        Dim k = WOW_OFFICE & "\16.0\"
        SetValue(k & "Common\InstallRoot", "Path", "C:\Program Files (x86)\Microsoft Office\root\Office16\")
        SetValue(k & "Word\InstallRoot", "Path", "C:\Program Files (x86)\Microsoft Office\root\Office16\")
        SetValue(k & "Excel\InstallRoot", "Path", "C:\Program Files (x86)\Microsoft Office\root\Office16\")
        ' HavePIA looks for "Version=16.0.0" in this value, so it matches Word for edition 16.0;
        ' the subkey name 8.7 is never compared.
        SetValue(WORD_TLB & "\8.7", "PrimaryInteropAssemblyName", "Microsoft.Office.Interop.Word, Version=16.0.0.0, Culture=neutral, PublicKeyToken=71e9bce111e9429c")
        SetValue(HKCR & "Microsoft.ACE.OLEDB.12.0\CLSID", "", ACE_CLSID)
        SetValue(HKCR & "Wow6432Node\CLSID\" & ACE_CLSID & "\InprocServer32", "", "C:\Program Files (x86)\Common Files\Microsoft Shared\OFFICE16\ACEOLEDB.DLL")

        Dim o As New clsOfficeVersionINFO
        Assert.Equal(1, o.OfficeVersionCount)
        Assert.Equal("2016", o.OfficeVersionList)
        Assert.Equal("Microsoft Office 2016", o.ProductName(0))
        ' Split("\")(1) of "C:\Program Files (x86)\..." is "Program Files (x86)", which shows the
        ' path was read from the Wow6432Node view.
        Assert.Contains("x86", o.InstallRootPath(0).Split("\"c)(1))
        Assert.Equal({True, True, False, False}, {o.BeInstall(0, 1), o.BeInstall(0, 2), o.BeInstall(0, 3), o.BeInstall(0, 4)})
        Assert.Equal({True, False, False, False}, {o.BePIAInstall(0, 1), o.BePIAInstall(0, 2), o.BePIAInstall(0, 3), o.BePIAInstall(0, 4)})
        Assert.Equal("x86", o.AccessOLEDB_BitVersion)
        Assert.Equal("", o.ProductName(1))
        Assert.Equal("", o.InstallRootPath(-1))
        Assert.False(o.BeInstall(1, 1))

        ' With the native CLSID entry now present as well, the native view is tried first, so on a
        ' 64-bit OS the new object reports x64.
        SetValue(HKCR & "CLSID\" & ACE_CLSID & "\InprocServer32", "", "C:\Program Files\Common Files\Microsoft Shared\OFFICE16\ACEOLEDB.DLL")
        Assert.Equal("x64", New clsOfficeVersionINFO().AccessOLEDB_BitVersion)
    End Sub

    <Fact>
    Public Sub ActivationFollowsTheRegisteredProductKey()
        ClearOffice()
        SetValue(OFFICE & "\14.0\Common\InstallRoot", "Path", "C:\Program Files\Microsoft Office\Office14\")
        SetValue(OFFICE & "\16.0\Common\InstallRoot", "Path", "C:\Program Files\Microsoft Office\root\Office16\")
        ' Edition 14.0 gets a Registration subkey that holds only ProductName, so HaveActivation
        ' finds no DigitalProductID and returns False for index 0.
        SetValue(OFFICE & "\14.0\Registration\{90140000-0011-0000-1000-0000000FF1CE}", "ProductName", "Microsoft Office Professional Plus 2010")
        SetValue(OFFICE & "\16.0\Registration\{90160000-0011-0000-1000-0000000FF1CE}", "DigitalProductID", New Byte() {1, 2, 3})

        Dim o As New clsOfficeVersionINFO
        Assert.Equal("2010|2016", o.OfficeVersionList)
        Assert.False(o.BeOfficeActivated(0))
        Assert.True(o.BeOfficeActivated(1))
        ' ClearOffice removed the ACE CLSID and nothing registers it again, so the bitness stays
        ' "".
        Assert.Equal("", o.AccessOLEDB_BitVersion)
    End Sub
End Class
