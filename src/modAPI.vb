' Wraps Win32 calls for window placement and the MCI string interface used to play one sound at a
' time. PlaySound, StopSound, GetSoundPosition and GetSoundLength all address the same alias,
' TheFile, so a caller opens and starts a file with PlaySound, polls position against length, and
' calls StopSound to close the alias before the next PlaySound opens another file.
Imports System.Text

Friend Module modAPI

    Friend Declare Function GetClientRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    Friend Declare Function GetWindowLong Lib "user32.dll" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Friend Declare Function SetWindowLong Lib "user32.dll" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewInteger As Integer) As Integer
    Friend Declare Function SetWindowPos Lib "user32.dll" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Friend Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Friend Declare Function GetDesktopWindow Lib "user32.dll" () As Integer

    ''' <summary>
    ''' Sends one MCI command string; when a buffer is given, the reply is written into the
    ''' StringBuilder up to the stated length.
    ''' </summary>
    Friend Declare Function mciSendStringA Lib "winmm.dll" (ByVal lpstrCommand As String, ByVal lpstrReturnString As StringBuilder, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    Friend Declare Function mciGetErrorStringA Lib "winmm.dll" (ByVal dwError As Integer, ByVal lpstrBuffer As StringBuilder, ByVal uLength As Integer) As Integer


    Friend Structure RECT
        Friend left As Integer
        Friend top As Integer
        Friend right As Integer
        Friend bottom As Integer
    End Structure
    Friend Const SWP_NOACTIVATE As Integer = &H10
    Friend Const SWP_NOZORDER As Integer = &H4
    Friend Const SWP_SHOWWINDOW As Integer = &H40
    Friend Const GWL_STYLE As Integer = (-16)
    Friend Const WS_CHILD As Integer = &H40000000
    Friend Const GWL_HWNDPARENT As Integer = (-8)
    Friend Const HWND_TOP As Integer = 0


    ''' <summary>
    ''' Holds the return code of the latest MCI call; each call overwrites it.
    ''' </summary>
    Private i As Integer
    Friend Sub PlaySound(ByVal File As String)
        ' The path is quoted so a name with spaces stays one argument.
        i = mciSendStringA("Open """ & File & """ alias TheFile", Nothing, 0, 0)
        i = mciSendStringA("Set TheFile Time Format ms", Nothing, 0, 0)
        ' Play is sent without the wait flag, so this returns while the sound is still playing.
        i = mciSendStringA("Play TheFile", Nothing, 0, 0)
    End Sub

    Friend Sub StopSound()
        i = mciSendStringA("Stop TheFile", Nothing, 0, 0)
        i = mciSendStringA("Close TheFile", Nothing, 0, 0)
    End Sub

    Friend Function GetSoundPosition() As Integer
        Try
            Dim sBuffer As New StringBuilder(260)
            ' The reply fills at most the 260 characters of the buffer's capacity.
            i = mciSendStringA("status TheFile position", sBuffer, sBuffer.Capacity, 0)
            ' In ms, as the time format is set. A reply that is not a number returns 0.
            Return Convert.ToInt32(sBuffer.ToString)
        Catch
            Return 0
        End Try
    End Function

    Friend Function GetSoundLength() As Integer
        Try
            Dim sBuffer As New StringBuilder(260)
            i = mciSendStringA("status TheFile length", sBuffer, sBuffer.Capacity, 0)
            ' In ms, like the position, so the play loop ends once the whole file has played.
            Return Convert.ToInt32(sBuffer.ToString)
        Catch
            Return 0
        End Try
    End Function

End Module
