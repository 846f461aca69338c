Imports Microsoft.Win32

''' <summary>
''' modMain's first start, which records what the installer would.
''' </summary>
Public Class MainTests
    <Fact>
    Public Sub FirstStartRecordsTheProgramsFolders()
        ' Kept only for its constructor: a throwaway registry and folders, whose key is deleted
        ' next so that Main meets a registry with no record.
        Dim unused As New Install
        Registry.LocalMachine.DeleteSubKeyTree(AppRegKey)
        Main({"/x"})
        ' On a first start the folders are taken from where the running program lives, which here
        ' is the test runner's folder.
        Dim folder As String = Application.StartupPath
        Assert.Equal(folder, ReadSystemRegValue(AppRegKey, "InstallFolder"))
        Assert.Equal(Path.Combine(folder, "Images"), ReadSystemRegValue(AppRegKey & "\Settings", "ImageFolder"))
        Assert.Equal(Path.Combine(folder, "Sounds"), ReadSystemRegValue(AppRegKey & "\Settings", "SoundFolder"))
        Assert.True(Directory.Exists(Path.Combine(folder, "Images")))
        Assert.True(Directory.Exists(Path.Combine(folder, "Sounds")))
    End Sub

    <Fact>
    Public Sub LaterStartsKeepTheSettings()
        ' The install's own temp folders are already recorded, so a start must leave them in place
        ' and not replace them with the program's folder.
        Dim install As New Install
        Main({"/x"})
        Assert.Equal(install.Folder, ReadSystemRegValue(AppRegKey, "InstallFolder"))
        Assert.Equal(install.Images, ReadSystemRegValue(AppRegKey & "\Settings", "ImageFolder"))
    End Sub
End Class
