Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>
''' What a user does and sees on the X display, and the processes running.
''' </summary>
Friend Module Desktop
    ''' <summary>
    ''' Runs a tool with these arguments, waits for it and returns what it printed.
    ''' </summary>
    Friend Function Run(tool As String, ParamArray args As Object()) As String
        Dim info As New ProcessStartInfo(tool, String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using process As Process = Process.Start(info)
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Friend Sub Xdotool(ParamArray args As Object())
        Run("xdotool", args)
    End Sub

    ''' <summary>
    ''' The colour shown at x, y of the screen.
    ''' </summary>
    Friend Function ColorAt(x As Integer, y As Integer) As Color
        Using shot As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(shot)
            g.CopyFromScreen(x, y, 0, 0, New Size(1, 1))
            Return Color.FromArgb(shot.GetPixel(0, 0).ToArgb())
        End Using
    End Function

    ''' <summary>
    ''' Whether the screen comes to show colour at point within seconds.
    ''' </summary>
    Friend Function Shows(point As Point, colour As Color, Optional seconds As Double = 10) As Boolean
        Return WaitFor(Function() ColorAt(point.X, point.Y).ToArgb() = colour.ToArgb(), seconds)
    End Function

    ''' <summary>
    ''' The bounds of the X windows named title, by their ids.
    ''' </summary>
    Friend Function Windows(title As String) As Dictionary(Of String, Rectangle)
        Dim pattern As String = "(0x[0-9a-f]+) """ & Regex.Escape(title) & """: \(.*\)\s+(\d+)x(\d+)\+(-?\d+)\+(-?\d+)"
        Return Regex.Matches(Run("xwininfo", "-root", "-children"), pattern).Cast(Of Match)().ToDictionary(
            Function(m) m.Groups(1).Value, Function(m) New Rectangle(CInt(m.Groups(4).Value), CInt(m.Groups(5).Value), CInt(m.Groups(2).Value), CInt(m.Groups(3).Value)))
    End Function

    ''' <summary>
    ''' Lets the forms of this process run until done, for at most seconds.
    ''' </summary>
    Friend Function WaitFor(done As Func(Of Boolean), Optional seconds As Double = 10) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        While Not done() AndAlso watch.Elapsed.TotalSeconds < seconds
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return done()
    End Function
End Module
