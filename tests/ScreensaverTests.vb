Imports System.Linq
Imports System.Reflection

''' <summary>
''' The full-screen show (/s) and the preview (/p), run as the start command runs them, on an X
''' display with two screens, as .ci/run starts it.
''' </summary>
Public Class ScreensaverTests
    Implements IDisposable

    Private ReadOnly _saver As New Saver
    ' Covered by frmMain alone, and by frmExtra too on the second screen: Xvfb puts both at 0,0.
    Friend Shared ReadOnly MainOnly As New Point(900, 700)
    Private Shared ReadOnly Both As New Point(400, 300)

    Private Function StartShown() As Process
        Saver.PutGif(Path.Combine(_saver.Images, "red.gif"), "red", 500)
        Dim shown As Process = _saver.Start("/s")
        Assert.True(Desktop.Shows(MainOnly, Color.Red))
        Return shown
    End Function

    ''' <summary>
    ''' Raises the second screen's window, which Xvfb puts over the first, and returns its bounds.
    ''' </summary>
    Private Shared Function RaiseExtra() As Rectangle
        Dim extra = Desktop.Windows(Saver.Title).First(Function(w) w.Value = Screen.AllScreens(1).Bounds)
        Desktop.Xdotool("windowraise", extra.Key)
        Return extra.Value
    End Function

    <Fact>
    Public Sub ShowsEachImageThenTheAdOnEveryScreen()
        ' Shown for its two frames of 3 s each, and 500 ms more.
        Saver.PutGif(Path.Combine(_saver.Images, "red.gif"), "red", 300)
        _saver.Start("/s")
        Assert.True(Desktop.Shows(MainOnly, Color.Red))
        Assert.Equal(Screen.AllScreens.Select(Function(s) s.Bounds).OrderBy(Function(b) b.Width), Desktop.Windows(Saver.Title).Values.OrderBy(Function(b) b.Width))
        RaiseExtra()
        Assert.True(Desktop.Shows(Both, Color.Red, 3))
        Assert.True(Desktop.Shows(MainOnly, Color.White, 8))
        Assert.True(Desktop.Shows(Both, Color.White, 3))
    End Sub

    <Fact>
    Public Sub AKeyOrAClickOnAnyScreenEndsIt()
        Desktop.Xdotool("mousemove", MainOnly.X, MainOnly.Y)
        Dim shown As Process = StartShown()
        Desktop.Xdotool("key", "a")
        Assert.True(shown.WaitForExit(5000))
        shown = StartShown()
        RaiseExtra()
        Desktop.Xdotool("mousemove", Both.X, Both.Y, "click", 1)
        Assert.True(shown.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub AMoveOfMoreThanTenPixelsEndsIt()
        Dim start As Point = MainOnly
        Desktop.Xdotool("mousemove", start.X, start.Y)
        Dim shown As Process = StartShown()
        ' The pointer starts from where it stood, or from where it first moves to: each move below
        ' is 10 pixels from one of the two and no more from the other, and the last is 11 from both.
        Desktop.Xdotool("mousemove", start.X + 10, start.Y + 10)
        Desktop.Xdotool("mousemove", start.X, start.Y)
        Assert.False(shown.WaitForExit(1000))
        Desktop.Xdotool("mousemove", start.X - 1, start.Y + 11)
        Assert.True(shown.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub AFileThatIsNoImageIsPassedOverAndAMissingAdLeavesTheScreensBlank()
        Saver.PutGif(Path.Combine(_saver.Images, "red.gif"), "red", 100)
        Install.Put(_saver.Images, "notes.txt", 10)
        File.Delete(Path.Combine(_saver.Folder, "TormeRixVer2Ad.gif"))
        Dim shown As Process = _saver.Start("/s")
        Assert.True(Desktop.Shows(MainOnly, Color.Red))
        Assert.True(Desktop.Shows(MainOnly, Color.Black, 8))
        Assert.False(shown.WaitForExit(1000))
    End Sub

    <Fact>
    Public Sub ASecondStartQuitsWhileOneRuns()
        Dim first As Process = StartShown()
        Dim second As Process = _saver.Start("/s")
        Assert.True(second.WaitForExit(10000))
        Assert.False(first.HasExited)
    End Sub

    <Fact>
    Public Sub SoundsPlayInTurnEachForItsLength()
        Saver.PutWav(Path.Combine(_saver.Sounds, "one.wav"), 1000)
        Saver.PutWav(Path.Combine(_saver.Sounds, "two.wav"), 2400)
        Dim shown As Process = _saver.Start("/s")
        ' The MCI stand-in holds the playing file open, as a device does.
        Dim turns As New List(Of String), starts As New List(Of TimeSpan), watch As Stopwatch = Stopwatch.StartNew()
        Desktop.WaitFor(
            Function()
                Dim playing As String = Path.GetFileName(Desktop.Run("find", "/proc/" & shown.Id & "/fd", "-lname", "*.wav", "-printf", "%l"))
                If playing <> "" AndAlso (turns.Count = 0 OrElse turns.Last() <> playing) Then
                    turns.Add(playing)
                    starts.Add(watch.Elapsed)
                End If
                Return turns.Count = 4
            End Function)
        Assert.Equal(4, turns.Count)
        Assert.Equal(turns(1), turns(3))
        ' The first turn was under way before it was seen. The program polls the position every
        ' 250 ms; this test sees a turn's start late by as much as one of its own polls takes on a
        ' busy machine.
        Dim lengths As New Dictionary(Of String, Double) From {{"one.wav", 1}, {"two.wav", 2.4}}
        For turn As Integer = 1 To 2
            Assert.InRange((starts(turn + 1) - starts(turn)).TotalSeconds, lengths(turns(turn)) - 0.55, lengths(turns(turn)) + 0.5)
        Next
    End Sub

    <Fact>
    Public Sub PreviewTakesTheHostsSizeAndShowsTheImagesThenTheAd()
        Saver.PutGif(Path.Combine(_saver.Images, "red.gif"), "red", 100)
        Using host As New Form With {.FormBorderStyle = FormBorderStyle.None, .Size = New Size(320, 240)}
            host.Show()
            Application.DoEvents()
            _saver.Start("/p", host.Handle.ToInt32())
            Dim title As String = "TormeRix.example Screensaver by TormeRix.example - Preview Window"
            Assert.True(Desktop.WaitFor(Function() Desktop.Windows(title).Count = 1))
            Dim preview As Rectangle = Desktop.Windows(title).Values.Single()
            ' Mono then scales the form by its font's measure, as its AutoScaleBaseSize asks.
            Assert.Equal(320, preview.Width)
            Assert.InRange(preview.Height, 240, 245)
            Dim middle As New Point(preview.X + preview.Width \ 2, preview.Y + preview.Height \ 2)
            Assert.True(Desktop.Shows(middle, Color.Red))
            Assert.True(Desktop.Shows(middle, Color.White))
        End Using
    End Sub

    <Fact>
    Public Sub GifTimeIsTheSumOfItsFrameDelaysElseTheInterval()
        Dim frames As String = Path.Combine(_saver.Folder, "frames.gif")
        Desktop.Run("convert", "-size", "8x8", "-delay", 10, "xc:red", "-delay", 50, "xc:green", "-delay", 70, "xc:blue", frames)
        Dim still As String = Path.Combine(_saver.Folder, "still.png")
        Desktop.Run("convert", "-size", "8x8", "xc:red", still)
        Using form As New frmMain, gif As New Bitmap(frames), png As New Bitmap(still)
            Dim getGifTime As MethodInfo = GetType(frmMain).GetMethod("GetGifTime", BindingFlags.NonPublic Or BindingFlags.Instance)
            GetType(frmMain).GetField("_imageInterval", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, 4321)
            Assert.Equal(1300, getGifTime.Invoke(form, {gif}))
            Assert.Equal(4321, getGifTime.Invoke(form, {png}))
        End Using
    End Sub

    <Fact>
    Public Sub ThePreviewChangesItsImageOnItsOwnThreadAndPaintsNoDisposedOne()
        ' Run in this process, so that its picture box can be watched and repainted at any time.
        Dim install As New Install
        ' Each takes a while to read, while the one shown before stays up; there is no ad.
        For Each colour In {"red", "blue"}
            Desktop.Run("convert", "-size", "6000x6000", "xc:" & colour, Path.Combine(install.Images, colour & ".jpg"))
        Next
        Install.Put(install.Images, "notes.txt", 10)
        WriteSystemRegValue(AppRegKey & "\Settings", "ImageInterval", "500")
        Dim shown As New List(Of Image), offThread As Boolean, errors As New List(Of Exception)
        Dim onError As New Threading.ThreadExceptionEventHandler(Sub(sender, e) errors.Add(e.Exception))
        AddHandler Application.ThreadException, onError
        Dim preview As New frmPreview
        AddHandler preview.picPreview.Invalidated, Sub() offThread = offThread OrElse preview.picPreview.InvokeRequired
        preview.Show()
        Dim blankAfterBoth As Boolean = Desktop.WaitFor(Function()
                                                            preview.picPreview.Refresh()
                                                            If preview.picPreview.Image IsNot Nothing AndAlso Not shown.Contains(preview.picPreview.Image) Then shown.Add(preview.picPreview.Image)
                                                            Return shown.Count = 2 AndAlso preview.picPreview.Image Is Nothing
                                                        End Function, 20)
        For Each thread In {"_imageThread", "_soundThread"}
            CType(GetType(frmPreview).GetField(thread, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(preview), Threading.Thread).Abort()
        Next
        RemoveHandler Application.ThreadException, onError
        preview.Dispose()
        Assert.Equal(2, shown.Count)
        Assert.True(blankAfterBoth)
        Assert.False(offThread)
        Assert.Empty(errors)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _saver.Dispose()
    End Sub
End Class
