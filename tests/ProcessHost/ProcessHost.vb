''' <summary>
''' Runs one Public Shared method of a test assembly in a process of its own, for the jobs that end
''' their process (VB's End, Environment.Exit), from the folder it is copied to:
'''   mono ProcessHost.exe Tests.dll Namespace.Type Method [arguments handed to the method]
''' </summary>
Module ProcessHost
    <STAThread>
    Sub Main(ByVal sArgs() As String)
        Dim objMethod As Reflection.MethodInfo = Reflection.Assembly.LoadFrom(sArgs(0)).GetType(sArgs(1)).GetMethod(sArgs(2))
        objMethod.Invoke(Nothing, If(objMethod.GetParameters().Length = 0, Nothing, New Object() {sArgs.Skip(3).ToArray()}))
    End Sub
End Module
