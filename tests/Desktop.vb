Imports System.Linq

''' <summary>
''' What a user does and sees on the X display: input through xdotool, and the processes running.
''' </summary>
Friend Module Desktop
    ''' <summary>
    ''' Runs xdotool with these arguments and waits for it.
    ''' </summary>
    Friend Sub Xdotool(ParamArray args As Object())
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", args)) With {.UseShellExecute = False})
            tool.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' The processes whose command line names file.
    ''' </summary>
    Friend Function ProcessesShowing(file As String) As IEnumerable(Of Process)
        Return Directory.GetDirectories("/proc").Where(Function(d) Integer.TryParse(Path.GetFileName(d), Nothing)).Where(
            Function(d)
                Try
                    Return IO.File.ReadAllText(Path.Combine(d, "cmdline")).Contains(file)
                Catch ex As IOException
                    Return False
                End Try
            End Function).Select(Function(d) Process.GetProcessById(Integer.Parse(Path.GetFileName(d)))).ToList()
    End Function
End Module
