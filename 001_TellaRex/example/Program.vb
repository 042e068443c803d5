''' <summary>Prints what TellaRex finds on this machine.</summary>
Module Program
    ''' <summary>
    ''' Each class here is built once and the loops only read its properties; clsOfficeVersionINFO,
    ''' for one, reads the registry in its constructor and not again.
    ''' </summary>
    Sub Main()
        Dim objWindows As New clsWindowsVersionINFO
        Console.WriteLine("Computer: " & objWindows.ComputerName)
        Console.WriteLine("OS: " & objWindows.OSProductName & " " & objWindows.OSVersion)
        Console.WriteLine("UAC enabled: " & objWindows.bEnabledUAC)
        Console.WriteLine("LMCompatibilityLevel: " & objWindows.LMCompatibilityLevel)
        ' CInt turns NetworkCount into the loop bound; a count of 0 gives an upper bound of -1, so
        ' no address line prints.
        For lvI = 0 To CInt(objWindows.NetworkCount) - 1
            Console.WriteLine("Address: " & objWindows.NetworkName(lvI) & " " & objWindows.IP(lvI))
        Next

        Dim objComponent As New clsComponentChecker
        For lvI = 0 To CInt(objComponent.FrameworkVersionCount) - 1
            Console.WriteLine("Framework " & objComponent.FrameworkVersion(lvI) & ": " & objComponent.FrameworkProductName(lvI) & " at " & objComponent.FrameworkInstallPath(lvI))
        Next
        For lvI = 0 To CInt(objComponent.ComponentCount) - 1
            Console.WriteLine("Component " & objComponent.ComponentProductName(lvI) & ": " & objComponent.ComponentKeyNodeValue(lvI))
        Next

        Dim objOffice As New clsOfficeVersionINFO
        Dim sApps() As String = {"Word", "Excel", "PowerPoint", "Access"}
        ' Split("|")(lvI) lines up with ProductName(lvI) because OfficeVersionList joins the
        ' editions in the same index order; with 2010 and 2016 found, index 1 prints 2016.
        For lvI = 0 To objOffice.OfficeVersionCount - 1
            Console.WriteLine("Office " & objOffice.OfficeVersionList.Split("|"c)(lvI) & ": " & objOffice.ProductName(lvI) & " at " & objOffice.InstallRootPath(lvI) & ", activated: " & objOffice.BeOfficeActivated(lvI))
            ' The app argument runs 1 to 4 while sApps is zero-based, hence sApps(lvApp - 1): 1 is
            ' Word and 4 is Access.
            For lvApp = 1 To 4
                Console.WriteLine("  " & sApps(lvApp - 1) & ": installed " & objOffice.BeInstall(lvI, lvApp) & ", PIA " & objOffice.BePIAInstall(lvI, lvApp))
            Next
        Next
        ' The OLEDB bitness belongs to no edition, so it prints once, after the edition loop.
        Console.WriteLine("Access OLEDB: " & objOffice.AccessOLEDB_BitVersion)
    End Sub
End Module
