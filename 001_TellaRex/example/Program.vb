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
    End Sub
End Module
