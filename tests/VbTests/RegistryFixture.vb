''' <summary>Writes registry fixtures into Mono's file-backed store under MONO_REGISTRY_PATH.</summary>
Module RegistryFixture
    ''' <summary>Removes the key and its subkeys under HKEY_LOCAL_MACHINE.</summary>
    Public Sub ClearKey(path As String)
        Registry.LocalMachine.DeleteSubKeyTree(path, False)
    End Sub

    ''' <summary>Sets one value under HKEY_LOCAL_MACHINE, creating the key when missing.</summary>
    Public Sub SetValue(path As String, name As String, value As Object)
        Using k = Registry.LocalMachine.CreateSubKey(path)
            k.SetValue(name, value)
        End Using
    End Sub
End Module
