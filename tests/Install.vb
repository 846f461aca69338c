Imports Microsoft.Win32

''' <summary>
''' A throwaway install, as the installer leaves one: a folder with Images and Sounds, recorded in a
''' throwaway registry that this test process alone uses.
''' </summary>
Friend Class Install
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Friend ReadOnly Images As String = Path.Combine(Folder, "Images")
    Friend ReadOnly Sounds As String = Path.Combine(Folder, "Sounds")

    Shared Sub New()
        ' Mono reads MONO_REGISTRY_PATH when the registry is first used.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
    End Sub

    Friend Sub New()
        Directory.CreateDirectory(Images)
        Directory.CreateDirectory(Sounds)
        Registry.LocalMachine.DeleteSubKeyTree(AppRegKey, False)
        WriteSystemRegValue(AppRegKey, "InstallFolder", Folder)
        WriteSystemRegValue(AppRegKey & "\Settings", "ImageFolder", Images)
        WriteSystemRegValue(AppRegKey & "\Settings", "SoundFolder", Sounds)
    End Sub

    ''' <summary>
    ''' Writes a file of the given size into folder and returns its path.
    ''' </summary>
    Friend Shared Function Put(folder As String, name As String, size As Long) As String
        Dim file As String = Path.Combine(folder, name)
        Using stream As New FileStream(file, FileMode.Create)
            stream.SetLength(size)
        End Using
        Return file
    End Function
End Class
