Imports System.Linq
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The ad update of /s, against the ad service stand-in, with the program's config file pointing
''' at it as the start command does.
''' </summary>
Public Class AdTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own copy of the program,
    ''' with the ad file and config file reset to how the build leaves them.
    ''' </summary>
    Private ReadOnly _saver As New Saver
    ''' <summary>
    ''' The ad file that the program keeps in its folder; the tests compare its bytes and write time
    ''' before and after a start.
    ''' </summary>
    Private ReadOnly _ad As String = Path.Combine(_saver.Folder, "TormeRixVer2Ad.gif")
    ''' <summary>
    ''' The service's printed lines: first its Listening line, then one method name for each call it
    ''' answered. They arrive on the output reader's thread, so every access locks the list.
    ''' </summary>
    Private ReadOnly _calls As New List(Of String)
    ''' <summary>
    ''' Stays Nothing unless Serve ran, and Dispose kills it only then.
    ''' </summary>
    Private _service As Process

    ''' <summary>
    ''' Each test starts from a red image, so red on screen shows that the show has begun before the
    ''' ad is due.
    ''' </summary>
    Public Sub New()
        ' Shown for its two frames of 1 s each and 500 ms more; then the ad.
        Saver.PutGif(Path.Combine(_saver.Images, "red.gif"), "red", 100)
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system pick an unused port, which is read and then released, so
    ''' nothing listens on it until it is handed on.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Url(port As Integer) As String
        Return "http://127.0.0.1:" & port & "/WebService/ScreensaverWebService.asmx"
    End Function

    ''' <summary>
    ''' Starts the ad service stand-in serving ad, and points the program at it.
    ''' </summary>
    Private Sub Serve(ad As String)
        Dim port As Integer = FreePort()
        Dim service As String = Path.Combine(Saver.Root, "stubs", "AdService", "bin", "Debug", "net48", "AdService.exe")
        ' The ad path and the service path are quoted so that folders with spaces survive. Output
        ' is redirected so that its lines reach the handler below.
        _service = Process.Start(New ProcessStartInfo("mono", """" & service & """ " & port & " """ & ad & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler _service.OutputDataReceived, Sub(sender, e)
                                                    SyncLock _calls
                                                        ' e.Data is Nothing once the stream ends, so that
                                                        ' event adds nothing.
                                                        If e.Data IsNot Nothing Then _calls.Add(e.Data)
                                                    End SyncLock
                                                End Sub
        _service.BeginOutputReadLine()
        ' Waits for the Listening line, so the service accepts calls before the screensaver is
        ' pointed at it and started.
        Assert.True(Desktop.WaitFor(Function() Calls().Any(Function(c) c.StartsWith("Listening"))))
        _saver.PointAdServiceAt(Url(port))
    End Sub

    ''' <summary>
    ''' Hands out a copy taken under the lock, so that callers can enumerate it while new lines come
    ''' in.
    ''' </summary>
    Private Function Calls() As String()
        SyncLock _calls
            Return _calls.ToArray()
        End SyncLock
    End Function

    <Fact>
    Public Sub TheServedAdReplacesTheLocalOneAndShowsLast()
        Dim served As String = Path.Combine(_saver.Folder, "served.gif")
        ' A blue frame differs from the built ad, so its hash differs and the program has to fetch
        ' it.
        Desktop.Run("convert", "-size", "64x48", "xc:blue", served)
        Serve(served)
        _saver.Start("/s")
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.Red))
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.Blue, 8))
        Assert.Equal(File.ReadAllBytes(served), File.ReadAllBytes(_ad))
        ' Skip(1) drops the Listening line, leaving the calls in the order they came: the hash,
        ' then the ad.
        Assert.Equal({"GetVer2AdHash", "UpdateVer2Ad"}, Calls().Skip(1))
    End Sub

    <Fact>
    Public Sub AnEqualHashLeavesTheAdAsItWas()
        Dim served As String = Path.Combine(_saver.Folder, "served.gif")
        ' A byte-for-byte copy gives the same SHA-512 hash, so only the hash call is expected.
        File.Copy(_ad, served)
        Dim written As Date = File.GetLastWriteTimeUtc(_ad)
        Serve(served)
        _saver.Start("/s")
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.Red))
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.White, 8))
        Assert.Equal({"GetVer2AdHash"}, Calls().Skip(1))
        Assert.Equal(written, File.GetLastWriteTimeUtc(_ad))
    End Sub

    <Fact>
    Public Sub AServiceThatCannotBeReachedLeavesTheAdAsItWas()
        Dim before As Byte() = File.ReadAllBytes(_ad)
        Dim written As Date = File.GetLastWriteTimeUtc(_ad)
        ' A freshly freed port has no listener, so the program's calls are refused.
        _saver.PointAdServiceAt(Url(FreePort()))
        _saver.Start("/s")
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.Red))
        Assert.True(Desktop.Shows(ScreensaverTests.MainOnly, Color.White, 8))
        Assert.Equal(before, File.ReadAllBytes(_ad))
        Assert.Equal(written, File.GetLastWriteTimeUtc(_ad))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _saver.Dispose()
        If _service IsNot Nothing Then _service.Kill()
    End Sub
End Class
