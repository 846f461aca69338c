Imports System.Linq

''' <summary>
''' The screensaver run as the start command runs it, from a throwaway copy of the built program
''' with a throwaway registry of its own, so that its first start records the copy's folders.
''' </summary>
Friend Class Saver
    Implements IDisposable

    Friend Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    Private Shared ReadOnly Built As String = Path.Combine(Root, "src", "bin", New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48")
    Private ReadOnly _started As New List(Of Process)

    Friend ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Friend ReadOnly Images As String = Directory.CreateDirectory(Path.Combine(Folder, "Images")).FullName
    Friend ReadOnly Sounds As String = Directory.CreateDirectory(Path.Combine(Folder, "Sounds")).FullName

    ''' <summary>
    ''' The title of the full-screen forms, frmMain and frmExtra.
    ''' </summary>
    Friend Const Title As String = "photoshow.example Screensaver by photoshow.example"

    Friend Sub New()
        For Each file In Directory.GetFiles(Built)
            IO.File.Copy(file, Path.Combine(Folder, Path.GetFileName(file)))
        Next
        ' The ad and the config file as the build leaves them, whatever a start has made of them since.
        IO.File.Copy(Path.Combine(Root, "src", "TormeRixVer2Ad.gif"), Path.Combine(Folder, "TormeRixVer2Ad.gif"), True)
        IO.File.Copy(Path.Combine(Folder, "TormeRixScreensaver.exe.config"), Path.Combine(Folder, "TormeRixScreensaver.scr.config"), True)
    End Sub

    ''' <summary>
    ''' Points the copy's ad service client at url through its config file, as the start command does.
    ''' </summary>
    Friend Sub PointAdServiceAt(url As String)
        Dim config As String = IO.File.ReadAllText(Path.Combine(Folder, "TormeRixScreensaver.exe.config"))
        IO.File.WriteAllText(Path.Combine(Folder, "TormeRixScreensaver.scr.config"), config.Replace("</configuration>",
            "<appSettings><add key=""TormeRixWeb.TormeRixWebService"" value=""" & url & """ /></appSettings></configuration>"))
    End Sub

    Friend Function Start(ParamArray args As Object()) As Process
        Dim info As New ProcessStartInfo(Path.Combine(Root, "stubs", "bin", "TormeRixScreensaver.scr"), """" & Path.Combine(Folder, "TormeRixScreensaver.scr") & """ " & String.Join(" ", args)) With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Folder, "registry")
        Dim saver As Process = Process.Start(info)
        _started.Add(saver)
        Return saver
    End Function

    ''' <summary>
    ''' Writes an animated GIF of one colour: two frames, each shown for delay hundredths of a second.
    ''' </summary>
    Friend Shared Sub PutGif(file As String, colour As String, delay As Integer)
        Desktop.Run("convert", "-delay", delay, "-size", "64x48", "xc:" & colour, "xc:" & colour, file)
    End Sub

    ''' <summary>
    ''' Writes a silent WAV of the given length in ms: 8 kHz, 16-bit mono.
    ''' </summary>
    Friend Shared Sub PutWav(file As String, milliseconds As Integer)
        Dim data As Integer = milliseconds * 16
        Using writer As New BinaryWriter(IO.File.Create(file))
            writer.Write("RIFF".ToCharArray()) : writer.Write(36 + data) : writer.Write("WAVEfmt ".ToCharArray())
            writer.Write(16) : writer.Write(CShort(1)) : writer.Write(CShort(1)) : writer.Write(8000) : writer.Write(16000)
            writer.Write(CShort(2)) : writer.Write(CShort(16)) : writer.Write("data".ToCharArray()) : writer.Write(data)
            writer.Write(New Byte(data - 1) {})
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each saver In _started.Where(Function(p) Not p.HasExited)
            saver.Kill()
            saver.WaitForExit()
        Next
    End Sub
End Class
