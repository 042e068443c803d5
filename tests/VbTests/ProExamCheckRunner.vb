Imports System.Diagnostics
Imports System.Reflection

''' <summary>Runs proExamCheck as the README does, from the folder the build put it and its stand-ins in.</summary>
Module ProExamCheckRunner
    Public ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly AppIni As String = IO.Path.Combine(AppDir, "DortaVel.ini")
    Private ReadOnly SampleIni As String = AppIni & ".sample"

    ''' <summary>Puts the shipped sample DortaVel.ini back beside the program and returns a fresh copy of it.</summary>
    Public Function FreshIni() As String
        If Not IO.File.Exists(SampleIni) Then IO.File.Copy(AppIni, SampleIni)
        IO.File.Copy(SampleIni, AppIni, True)
        Dim copy = IO.Path.GetTempFileName()
        IO.File.Copy(SampleIni, copy, True)
        Return copy
    End Function

    ''' <summary>Starts "mono proExamCheck.exe args"; each argument is passed as it is.</summary>
    Public Function Run(ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", "proExamCheck.exe " & String.Join(" ", args.Select(Function(a) "'" & a & "'")))
        info.WorkingDirectory = AppDir
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' What proExamCheck's windows show for these switches, read by WindowReader in a process of its own
    ''' (the program ends its process); one line a message or list row.
    ''' </summary>
    Public Function Shows(ParamArray args() As String) As String
        Dim info As New ProcessStartInfo("mono", "ProcessHost.exe VbTests.dll VbTests.WindowReader PrintWindows " & String.Join(" ", args.Select(Function(a) "'" & a & "'")))
        info.WorkingDirectory = AppDir
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p = Process.Start(info)
        Dim output = p.StandardOutput.ReadToEndAsync()
        Ends(p, 20000)
        Return output.Result
    End Function

    ''' <summary>True when the program ended by itself within the time; False when it still waits on a window.</summary>
    Public Function Ends(p As Process, ms As Integer) As Boolean
        If p.WaitForExit(ms) Then Return True
        p.Kill()
        p.WaitForExit()
        Return False
    End Function

    ''' <summary>Raises a control's event the way a user's action does (e.g. OnLostFocus).</summary>
    Public Sub Raise(target As Object, onMethod As String)
        target.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(target, {EventArgs.Empty})
    End Sub

    ''' <summary>Builds the TellaRex objects as Main does.</summary>
    Public Sub CreateTellaRexObjects()
        objCSF_W = New clsWindowsVersionINFO
        objCSF_O = New clsOfficeVersionINFO
        objCSF_C = New clsComponentChecker
    End Sub
End Module
