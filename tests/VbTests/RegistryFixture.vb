''' <summary>Writes registry fixtures into Mono's file-backed store under MONO_REGISTRY_PATH.</summary>
Module RegistryFixture
    Public Const HKLM As String = "HKEY_LOCAL_MACHINE\"
    Public Const HKCR As String = "HKEY_CLASSES_ROOT\"

    Private Function Hive(fullKey As String) As RegistryKey
        Return If(fullKey.StartsWith(HKCR), Registry.ClassesRoot, Registry.LocalMachine)
    End Function

    ''' <summary>Removes the key (a full name such as HKEY_LOCAL_MACHINE\SOFTWARE\X) and its subkeys.</summary>
    Public Sub ClearKey(fullKey As String)
        Hive(fullKey).DeleteSubKeyTree(fullKey.Substring(fullKey.IndexOf("\"c) + 1), False)
    End Sub

    ''' <summary>Sets one value, creating the key when missing, and saves it for other processes too.</summary>
    Public Sub SetValue(fullKey As String, name As String, value As Object)
        Using k = Hive(fullKey).CreateSubKey(fullKey.Substring(fullKey.IndexOf("\"c) + 1))
            k.SetValue(name, value)
            k.Flush()
        End Using
    End Sub
End Module
