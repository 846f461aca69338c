Imports System.IO
Imports System.Threading
Imports System.Drawing.Imaging

Public Class frmMain

    ' Used to monitor for mouse movement to close screensaver.
    Private _mouseLocation As Point, _isActive As Boolean

    ' Used for screen size and GIF time.
    Private _scale As Boolean

    ' Image Settings
    Private _wholeGIF As Boolean, _imageInterval As Integer

    ' Image and Sound Arrays.
    Private _images(), _sounds() As String

    ' Threads to run the image display and sound independantly.
    Private _imageThread As Thread, _soundThread As Thread

    'Asynchronous Code Starts Here
    Private Delegate Sub ImageDelegate()
    Private Delegate Sub SoundDelegate()
    Private Delegate Sub UpdateAd()

    ' Extra Screen Forms
    Private forms As frmExtra()

    ''' <summary>
    ''' Ends the whole process, so no form closing or cleanup code runs after this line.
    ''' </summary>
    Friend Sub CloseSaver()
        _imageThread.Abort()
        _soundThread.Abort()
        StopSound()
        Process.GetCurrentProcess.Kill()
    End Sub

    ''' <summary>
    ''' The first move only records a starting point. Moving more than 10 pixels on either axis from
    ''' it closes the saver.
    ''' </summary>
    Private Sub AppMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMain.MouseMove, MyBase.MouseMove
        If Not _isActive Then
            _mouseLocation = New Point(e.X, e.Y)
            _isActive = True
        Else
            If Math.Abs(e.X - _mouseLocation.X) > 10 OrElse Math.Abs(e.Y - _mouseLocation.Y) > 10 Then CloseSaver()
        End If
    End Sub

    Private Sub AppMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMain.MouseDown, MyBase.MouseDown
        CloseSaver()
    End Sub

    Private Sub AppKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles picMain.KeyDown, MyBase.KeyDown
        CloseSaver()
    End Sub

    Private Sub AppKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles picMain.KeyPress, MyBase.KeyPress
        CloseSaver()
    End Sub

    Private Sub AppKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles picMain.KeyUp, MyBase.KeyUp
        CloseSaver()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Create thread to display images.
        _imageThread = New Thread(AddressOf Me.DrawImages)

        ' Create thread to play sounds.
        _soundThread = New Thread(AddressOf Me.PlaySounds)

        ' Set the mouse pointer to NULL
        Cursor.Dispose()

        ' Start the thread for downloading and replacing the ad.
        Dim adUpdater As New UpdateAd(AddressOf Me.GetNewAd)
        ' GetNewAd runs on a pool thread and its result is never collected. Load carries on while
        ' the download is in progress.
        adUpdater.BeginInvoke(Nothing, Nothing)

        ' Copy the sounds and the images from the registry settings.
        _sounds = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "SoundFolder"))
        ' A folder that is missing or not configured throws here, before any window is placed.
        ' Every file in the folder is taken, whatever its type.
        _images = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "ImageFolder"))

        ' Add the newly downloaded Ver2 ad to the images.
        ReDim Preserve _images(_images.GetUpperBound(0) + 1)
        ' The ad is always the last element. DrawImages relies on that position to give it its own
        ' longer slot.
        _images(_images.GetUpperBound(0)) = Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif")

        ' Image Settings
        If ReadSystemRegValue(AppRegKey & "\Settings", "ScaleImages") <> "" Then _scale = Convert.ToBoolean(ReadSystemRegValue(AppRegKey & "\Settings", "ScaleImages")) Else _scale = True
        If _scale = True Then picMain.SizeMode = PictureBoxSizeMode.StretchImage Else picMain.SizeMode = PictureBoxSizeMode.CenterImage
        If ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif") <> "" Then _wholeGIF = Convert.ToBoolean(ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif")) Else _wholeGIF = True
        ' When a value is missing, the defaults are scaling on, whole GIF on and 5000 ms. A value
        ' that is present but not a valid Boolean or integer throws.
        If ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval") <> "" Then _imageInterval = Convert.ToInt32(ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval")) Else _imageInterval = 5000

        ' The main form covers the first screen in AllScreens. Each further screen gets one
        ' frmExtra.
        SetDesktopBounds(System.Windows.Forms.Screen.AllScreens(0).Bounds.Left, Screen.AllScreens(0).Bounds.Top, Screen.AllScreens(0).Bounds.Width, Screen.AllScreens(0).Bounds.Height)
        ' The upper bound is the screen count minus 2. With one monitor the array is empty and the
        ' loop is skipped; with 3 monitors, forms(0) and forms(1) cover screens 1 and 2.
        ReDim forms(Screen.AllScreens.Length - 2)
        For lngCount As Integer = 0 To Screen.AllScreens.Length - 2
            forms(lngCount) = New frmExtra
            With forms(lngCount)
                ' Set mainform to THIS form (easy access to shutting down, sounds, etc.)
                .mainForm = Me
                ' Show the new window. We have to show it before SetBounds.
                .Show()
                ' Copied after _scale is settled above, so extra screens scale the same way as the
                ' main one.
                .picMain.SizeMode = picMain.SizeMode
                ' Set the bounds of the newly created form.
                .Left = Screen.AllScreens(lngCount + 1).Bounds.Left
                .Top = Screen.AllScreens(lngCount + 1).Bounds.Top
                .Width = Screen.AllScreens(lngCount + 1).Bounds.Width
                .Height = Screen.AllScreens(lngCount + 1).Bounds.Height
            End With
        Next

        ' In case of future additions - we want to have the order we created them.
        _soundThread.Start()
        ' Started only after forms is filled, because DrawImages walks that array.
        _imageThread.Start()
    End Sub

    ' This will download the latest Ver2 Ad and overwrite the old one.
    Private Sub GetNewAd()
        ' Downloads only when the SHA-512 Base64 hash of the local ad differs from GetVer2AdHash.
        ' Any failure leaves the existing file as it was.
        Try
            Dim tormeRixWebService As New TormeRixWeb.TormeRixWebService

            ' Check to see if downloading is necessary. Return if not necessary.
            If HashSHA512FileToBase64String(Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif")) = tormeRixWebService.GetVer2AdHash Then Return

            ' Get the new file.
            Dim file As String = tormeRixWebService.UpdateVer2Ad
            tormeRixWebService.Dispose()
            ' Nothing means no ad was sent, so the current file is kept.
            If file Is Nothing Then Exit Sub

            ' Decode the file contents.
            Dim ret As Byte() = Convert.FromBase64String(file)

            ' Write the file
            Dim myFile As New FileStream(Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif"), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            ' The stream was opened with FileMode.Create, so these bytes fully replace the
            ' previous ad.
            myFile.Write(ret, 0, ret.Length)
            myFile.Close()
            Array.Clear(ret, 0, ret.Length)

        Catch ex As Exception
            Return
        End Try
    End Sub

    ' Displays the images to the screen. Should be used asynchronously.
    ' The picture boxes are changed on the form's own thread, and the image they showed before is
    ' disposed once they hold the next.
    Private Sub DrawImages()
        Dim img As Bitmap
        Dim shown As Bitmap = Nothing
        If _images.Length = 0 Then Exit Sub
        While True
            ' Show the images for the specified time; a file that is no image is passed over.
            For lngImage As Integer = 0 To _images.Length - 2
                Try
                    img = New Bitmap(_images(lngImage))
                Catch
                    Continue For
                End Try
                Me.Invoke(New MethodInvoker(Sub()
                                                picMain.Image = img
                                                Me.TopMost = True

                                                For lngForm As Integer = 0 To forms.Length - 1
                                                    forms(lngForm).picMain.Image = img
                                                    forms(lngForm).TopMost = True
                                                Next
                                            End Sub))
                If shown IsNot Nothing Then shown.Dispose()
                shown = img

                ' Check to see if we need to display the images for the specified time, or the length of the GIF
                If Path.GetExtension(_images(lngImage)).ToLower = ".gif" AndAlso _wholeGIF = True Then
                    ' Adds 500 ms after the GIF's total frame time, e.g. a 300 ms GIF stays up for
                    ' 800 ms.
                    Thread.Sleep(GetGifTime(img) + 500)
                Else
                    Thread.Sleep(_imageInterval)
                End If
            Next

            ' Show the ad for a longer time and continue; an ad that is no image leaves the screens
            ' blank for its time.
            Try
                img = New Bitmap(_images(_images.Length - 1))
            Catch
                img = Nothing
            End Try
            Me.Invoke(New MethodInvoker(Sub()
                                            picMain.Image = img
                                            For lngForm As Integer = 0 To forms.Length - 1
                                                forms(lngForm).picMain.Image = img
                                            Next
                                        End Sub))
            If shown IsNot Nothing Then shown.Dispose()
            shown = img
            ' The ad stays up for 15000 ms, regardless of _imageInterval or GIF length.
            Thread.Sleep(15000)
        End While
    End Sub

    ' This will play the sounds. Should be used asynchronously
    Private Sub PlaySounds()
        ' An empty sound folder ends only this thread; the images keep running.
        If _sounds.Length = 0 Then Exit Sub
        While True
            For lngSound As Integer = 0 To _sounds.Length - 1
                PlaySound(_sounds(lngSound))
                ' Polls every 250 ms until playback reaches the end. After the last file the outer
                ' loop starts again from the first.
                While GetSoundPosition() < GetSoundLength()
                    Thread.Sleep(250)
                End While
                StopSound()
            Next
        End While
    End Sub

    ' Gets the length of the GIF in milliseconds from its frame delays.
    Private Function GetGifTime(ByVal gif As Bitmap) As Integer
        Dim i, frames As Integer, f As Single
        Dim dimension As FrameDimension, value() As Byte
        Try
            ' &H5100 is the GDI+ frame delay tag: one 4-byte integer per frame, in hundredths of a
            ' second.
            Dim prop As System.Drawing.Imaging.PropertyItem = gif.GetPropertyItem(&H5100)
            value = prop.Value
            dimension = New FrameDimension(gif.FrameDimensionsList(0))
            frames = gif.GetFrameCount(System.Drawing.Imaging.FrameDimension.Time)
            For i = 0 To frames - 1
                ' libgdiplus holds only the active frame's delay, so each frame is made active and
                ' its delay read at i * 4 where every frame's stands, else at 0.
                gif.SelectActiveFrame(dimension, i)
                value = gif.GetPropertyItem(&H5100).Value
                f = f + BitConverter.ToInt32(value, (i * 4) Mod value.Length)
            Next
            ' Hundredths times 10 gives milliseconds, e.g. 3 frames of 10 each sum to 30, which is
            ' 300 ms.
            Return Convert.ToInt32(f * 10)
        Catch
            ' A GIF without the delay property, or any read error, falls back to the normal
            ' interval.
            Return _imageInterval
        End Try
    End Function
End Class
