''' <summary>Prints what TellaRex finds on this machine.</summary>
Module Program
    Sub Main()
        Dim win As New clsWindowsVersionINFO
        Console.WriteLine("Computer: " & win.ComputerName)
        Console.WriteLine("OS: " & win.OSProductName & " " & win.OSVersion)
        Console.WriteLine("UAC enabled: " & win.bEnabledUAC)
        Console.WriteLine("LMCompatibilityLevel: " & win.LMCompatibilityLevel)
        For i = 0 To CInt(win.NetworkCount) - 1
            Console.WriteLine("Address: " & win.NetworkName(i) & " " & win.IP(i))
        Next

        Dim comp As New clsComponentChecker
        For i = 0 To CInt(comp.FrmaeworkVersionCount) - 1
            Console.WriteLine("Framework " & comp.FrmaeworkVersion(i) & ": " & comp.FrameworkProductName(i) & " at " & comp.FrameworkInstallPath(i))
        Next
        For i = 0 To CInt(comp.ComponentCount) - 1
            Console.WriteLine("Component " & comp.ComponentProductName(i) & ": " & comp.ComponentKeyNodeValue(i))
        Next

        Dim office As New clsOfficeVersionINFO
        Dim apps = {"Word", "Excel", "PowerPoint", "Access"}
        For i = 0 To office.OfficeVersionCount - 1
            Console.WriteLine("Office " & office.OfficeVersionList.Split("|"c)(i) & ": " & office.ProductName(i) & " at " & office.InstallRootPath(i) & ", activated: " & office.BeOfficeActivated(i))
            For a = 1 To 4
                Console.WriteLine("  " & apps(a - 1) & ": installed " & office.BeInstall(i, a) & ", PIA " & office.BePIAInstall(i, a))
            Next
        Next
        Console.WriteLine("Access OLEDB: " & office.AccessOLEDB_BitVersion)
    End Sub
End Module
