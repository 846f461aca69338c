' Runs a preview that cycles pictures and plays sounds until the form closes. Load reads the sound
' folder, image folder and display settings through ReadSystemRegValue, appends the ad GIF from
' the install folder as the last image, and starts one thread for pictures and one for sounds. At
' the same time a thread-pool call to GetNewAd compares the local ad with a hash from the web
' service and rewrites the file when they differ. Closing aborts both threads, stops the sound and
' ends the process.
Imports System.IO
Imports System.Threading
Imports System.ComponentModel

Public Class frmPreview

    Private _wholeGIF As Boolean
    Private _imageInterval As Integer
    Private _images() As String
    Private _sounds() As String
    Private _imageThread As Thread
    Private _soundThread As Thread

    ''' <summary>
    ''' Lets GetNewAd run through BeginInvoke on a thread-pool thread, so the download does not hold
    ''' up Load; no callback is given.
    ''' </summary>
    Private Delegate Sub UpdateAd()

    Private Sub frmPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _imageThread = New Thread(AddressOf DrawImages)
        _soundThread = New Thread(AddressOf PlaySounds)

        Dim UpdateHandler As New UpdateAd(AddressOf GetNewAd)
        UpdateHandler.BeginInvoke(Nothing, Nothing)

        ' GetFiles returns every file, whatever its type; DrawImages passes over files that are
        ' not images, and PlaySounds hands each file to the player as it is.
        _sounds = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "SoundFolder"))
        _images = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "ImageFolder"))

        ' Adds one slot for the ad; with an empty image folder GetUpperBound is -1, so the array
        ' becomes one slot holding only the ad.
        ReDim Preserve _images(_images.GetUpperBound(0) + 1)
        _images(_images.GetUpperBound(0)) = Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif")

        ' An empty setting keeps True; Convert.ToBoolean accepts True or False in any case and
        ' throws on other text.
        If ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif") <> "" Then
            _wholeGIF = Convert.ToBoolean(ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif"))
        Else
            _wholeGIF = True
        End If

        If ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval") <> "" Then
            _imageInterval = Convert.ToInt32(ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval"))
        Else
            _imageInterval = 5000
        End If

        ' Neither thread sets IsBackground, so both are foreground threads that keep the process
        ' alive until Closing stops them.
        _soundThread.Start()
        _imageThread.Start()
    End Sub

    Private Sub GetNewAd()
        ' Any exception, from the service, Base64 decoding or the file, is caught and dropped, so
        ' the preview goes on with whatever ad file is on disk.
        Try
            Dim ver2AdBase64 As String
            Dim ver2AdBytes() As Byte
            Dim ver2AdFileStream As FileStream
            Dim tormeRixWebService As New TormeRixWeb.TormeRixWebService

            ' A missing file hashes to an empty string, which never equals an 88-character SHA-512
            ' digest, so the ad is fetched; a matching hash ends the method with no download.
            If HashSHA512FileToBase64String(Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif")) = tormeRixWebService.GetVer2AdHash Then
                Exit Sub
            End If

            ver2AdBase64 = tormeRixWebService.UpdateVer2Ad
            tormeRixWebService.Dispose()

            If ver2AdBase64 Is Nothing Then
                Exit Sub
            End If

            ver2AdBytes = Convert.FromBase64String(ver2AdBase64)
            ' FileMode.Create truncates an existing ad before the new bytes are written.
            ver2AdFileStream = New FileStream(Path.Combine(ReadSystemRegValue(AppRegKey, "InstallFolder"), "TormeRixVer2Ad.gif"), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            ver2AdFileStream.Write(ver2AdBytes, 0, ver2AdBytes.Length)
            ver2AdFileStream.Close()
            Array.Clear(ver2AdBytes, 0, ver2AdBytes.Length)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DrawImages()
        If _images.Length = 0 Then
            Exit Sub
        End If

        Dim shown As Bitmap = Nothing
        While True
            Dim i As Integer
            Dim bmp As Bitmap

            ' Every entry but the last shows for _imageInterval ms, and the last one (the ad)
            ' shows for 15000 ms. With 3 folder images at 5000 ms, one cycle takes 3*5000 + 15000
            ' = 30000 ms. A file that is no image is passed over; an ad that is no image leaves
            ' the preview blank for its time. The picture box is changed on the form's own
            ' thread, and the image it showed before is disposed once it holds the next.
            For i = 0 To _images.Length - 2
                Try
                    bmp = New Bitmap(_images(i))
                Catch
                    Continue For
                End Try
                Me.Invoke(New MethodInvoker(Sub() picPreview.Image = bmp))
                If shown IsNot Nothing Then shown.Dispose()
                shown = bmp
                Thread.Sleep(_imageInterval)
            Next
            Try
                bmp = New Bitmap(_images(_images.Length - 1))
            Catch
                bmp = Nothing
            End Try
            Me.Invoke(New MethodInvoker(Sub() picPreview.Image = bmp))
            If shown IsNot Nothing Then shown.Dispose()
            shown = bmp
            Thread.Sleep(15000)
        End While
    End Sub

    Private Sub PlaySounds()
        If _sounds.Length = 0 Then
            Exit Sub
        End If

        While True
            Dim i As Integer
            For i = 0 To _sounds.Length - 1
                PlaySound(_sounds(i))
                ' Position and length are in ms, polled every 250 ms; both read 0 on error,
                ' which ends the wait.
                While GetSoundPosition() < GetSoundLength()
                    Thread.Sleep(250)
                End While
                StopSound()
            Next
        End While
    End Sub

    ''' <summary>
    ''' Abort raises ThreadAbortException in each thread, wherever it sleeps or waits on Invoke;
    ''' Kill then ends the process.
    ''' </summary>
    Private Sub frmPreview_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        _imageThread.Abort()
        _soundThread.Abort()
        StopSound()
        Process.GetCurrentProcess().Kill()
    End Sub

End Class
