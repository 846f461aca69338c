Imports System.Linq

''' <summary>
''' The settings dialog (/c), as modMain creates it, on a throwaway install.
''' </summary>
Public Class OptionsTests
    ''' <summary>
    ''' A new install for each test: the constructor clears the app's registry key and writes fresh
    ''' folder settings.
    ''' </summary>
    Private ReadOnly _install As New Install

    Private Shared Function Open() As frmOptions
        Dim form As New frmOptions
        ' DoEvents lets the form's Load work run, so that the list is filled before the test reads
        ' it.
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Rows(form As frmOptions) As String()
        ' Joins the file name and the second column, the size text; for example, a 1536-byte file
        ' gives "b.png 1.50 KB".
        Return form.lvwFiles.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & " " & i.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub ListsImagesAndSoundsWithSizeAndIcon()
        Install.Put(_install.Images, "b.png", 1536)
        Install.Put(_install.Images, "c.PNG", 10)
        Install.Put(_install.Sounds, "a.wav", 100)
        Using form As frmOptions = Open()
            ' Rows from both folders come sorted by name, a.wav first. b.png and c.PNG share an
            ' icon, so the extension's case does not change the icon chosen.
            Assert.Equal({"a.wav 100 bytes", "b.png 1.50 KB", "c.PNG 10 bytes"}, Rows(form))
            Dim items = form.lvwFiles.Items
            Assert.Equal(Path.Combine(_install.Sounds, "a.wav"), items(0).Tag)
            Assert.Equal(items(1).ImageIndex, items(2).ImageIndex)
            Assert.NotEqual(items(0).ImageIndex, items(1).ImageIndex)
        End Using
    End Sub

    <Fact>
    Public Sub SizeTextTakesTheUnitThatFits()
        ' Each size lies just past a boundary. 1024 still reads "1,024 bytes", while 1025 / 1024 ≈
        ' 1.001 reads "1.00 KB". So a unit takes over only above its power of 1024, and the same
        ' holds for MB and GB.
        For Each size In {1024L, 1025L, 1024L * 1024 + 1, 1024L * 1024 * 1024 + 1}
            Install.Put(_install.Images, size & ".png", size)
        Next
        Using form As frmOptions = Open()
            Assert.Equal({"1024.png 1,024 bytes", "1025.png 1.00 KB", "1048577.png 1.00 MB", "1073741825.png 1.00 GB"}, Rows(form))
        End Using
    End Sub

    <Fact>
    Public Sub AddFileCopiesByTypeAndSkipsOthers()
        Dim chosen As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Install.Put(chosen, "new.gif", 5)
        Install.Put(chosen, "song.wav", 6)
        Install.Put(chosen, "notes.txt", 7)
        ' Every chosen path is quoted and the paths are joined by spaces, the form an open dialog
        ' takes for several files. The text goes into the dialog's editable box, and Open is
        ' clicked.
        Using form As frmOptions = Open(), dialogs As New Dialogs({"Open", """" & String.Join(""" """, Directory.GetFiles(chosen)) & """"})
            form.btnAddFile.PerformClick()
            ' The .txt file is passed over without a message, since only the open dialog was
            ' answered.
            Assert.Equal({"Select the files to include in your screensaver:"}, dialogs.Captions)
            Assert.Equal({"new.gif 5 bytes", "song.wav 6 bytes"}, Rows(form))
        End Using
        Assert.Equal({Path.Combine(_install.Images, "new.gif")}, Directory.GetFiles(_install.Images))
        Assert.Equal({Path.Combine(_install.Sounds, "song.wav")}, Directory.GetFiles(_install.Sounds))
    End Sub

    <Fact>
    Public Sub AddFileAsksBeforeOverwriting()
        Dim existing As String = Install.Put(_install.Images, "a.png", 1)
        Dim chosen As String = Install.Put(Path.GetTempPath(), "a.png", 2)
        ' The first pass answers No to the overwrite question, so the 1-byte file stays. The
        ' second answers Yes, and the 2-byte file takes its place.
        Using form As frmOptions = Open(), dialogs As New Dialogs({"Open", chosen}, {"No"})
            form.btnAddFile.PerformClick()
            Assert.Equal({"Select the files to include in your screensaver:", "Overwrite"}, dialogs.Captions)
            Assert.Equal(1, New FileInfo(existing).Length)
        End Using
        Using form As frmOptions = Open(), dialogs As New Dialogs({"Open", chosen}, {"Yes"})
            form.btnAddFile.PerformClick()
            Assert.Equal({"a.png 2 bytes"}, Rows(form))
        End Using
    End Sub

    <Fact>
    Public Sub RemoveFileAsksThenDeletesTheSelectedFile()
        Dim kept As String = Install.Put(_install.Images, "a.png", 1)
        Dim removed As String = Install.Put(_install.Sounds, "b.wav", 1)
        Using form As frmOptions = Open(), dialogs As New Dialogs({"No"}, {"Yes"})
            ' Rows are sorted a.png, b.wav, so index 1 is the sound file. The first confirmation
            ' is refused, so the file must still exist; the second accepts it.
            form.lvwFiles.Items(1).Selected = True
            form.btnRemoveFile.PerformClick()
            Assert.True(File.Exists(removed))
            form.lvwFiles.Items(1).Selected = True
            form.btnRemoveFile.PerformClick()
            Assert.Equal({"Remove file", "Remove file"}, dialogs.Captions)
            Assert.Equal({"a.png 1 bytes"}, Rows(form))
        End Using
        Assert.False(File.Exists(removed))
        Assert.True(File.Exists(kept))
    End Sub

    <Fact>
    Public Sub RemoveFileWithNothingSelectedOnlyShowsAnError()
        Dim kept As String = Install.Put(_install.Images, "a.png", 1)
        Using form As frmOptions = Open(), dialogs As New Dialogs({"OK"})
            ' With no row selected, a single message is answered with OK and no file goes.
            form.btnRemoveFile.PerformClick()
            Assert.Equal({"Remove file"}, dialogs.Captions)
        End Using
        Assert.True(File.Exists(kept))
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheFileInTheDesktopsProgram()
        Dim image As String = Path.Combine(_install.Images, "red.png")
        Using red As New Bitmap(40, 30), g As Graphics = Graphics.FromImage(red)
            g.Clear(Color.Red)
            red.Save(image)
        End Using
        Using form As frmOptions = Open()
            Dim item As ListViewItem = form.lvwFiles.Items(0)
            Dim point As Point = form.lvwFiles.PointToScreen(New Point(item.Bounds.X + 5, item.Bounds.Y + item.Bounds.Height \ 2))
            ' Two clicks 50 ms apart, 5 pixels inside the row's left edge and halfway down it,
            ' make the double click.
            Desktop.Xdotool("mousemove", point.X, point.Y, "click", "--repeat", 2, "--delay", 50, 1)
            ' xdg-open hands an image on to ImageMagick's display.
            Assert.True(Desktop.WaitFor(Function() Desktop.Run("pgrep", "-f", "display.*" & image) <> ""))
        End Using
        ' Ends the viewer that the double click opened, found by the image path in its command
        ' line.
        Desktop.Run("pkill", "-f", image)
    End Sub

    <Fact>
    Public Sub ImageSettingsStartAtTheirDefaultsAndAreStoredAndReadBack()
        Using form As frmOptions = Open()
            ' On opening, the interval already reads 5 s and is stored as 5000 ms. OK stores 7 s
            ' as 7000, and a new form reads every choice back.
            Assert.Equal(5D, form.nudSeconds.Value)
            Assert.Equal("5000", ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval"))
            Assert.True(form.chkScaleImages.Checked)
            Assert.True(form.rbnWholeGif.Checked)
            form.nudSeconds.Value = 7
            form.chkScaleImages.Checked = False
            form.rbnDefaultTime.Checked = True
            form.btnOK.PerformClick()
        End Using
        Assert.Equal("7000", ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval"))
        Using form As frmOptions = Open()
            Assert.Equal(7D, form.nudSeconds.Value)
            Assert.False(form.chkScaleImages.Checked)
            Assert.True(form.rbnDefaultTime.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub IntervalIsHeldAtTwoSecondsAtLeast()
        Using form As frmOptions = Open()
            ' Setting 1 leaves the control at 2, and 2000 ms is what is stored.
            form.nudSeconds.Value = 1
            Assert.Equal(2D, form.nudSeconds.Value)
            Assert.Equal("2000", ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval"))
        End Using
    End Sub

    <Fact>
    Public Sub OnlyFalseSelectsTheTimedGifChoice()
        ' A lowercase "false" still leaves the whole-GIF choice selected, and opening the form
        ' writes the value back as "True".
        WriteSystemRegValue(AppRegKey & "\Settings", "WholeGif", "false")
        Using form As frmOptions = Open()
            Assert.True(form.rbnWholeGif.Checked)
            Assert.Equal("True", ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif"))
        End Using
    End Sub
End Class
