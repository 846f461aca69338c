''' <summary>
''' Covers each screen after the first and hands all input back to the main form, whose CloseSaver
''' runs on any key, any click, or a mouse move past ten pixels.
''' </summary>
Public Class frmExtra

    Friend mainForm As frmMain

    Private _mouseLocation As Point
    Private _isActive As Boolean

    Private Sub AppMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMain.MouseMove, MyBase.MouseMove
        If Not _isActive Then
            ' The first move event only records a reference point, and later moves are measured
            ' against it; a shift of 11 pixels on either axis closes the saver, while a shift of
            ' 10 does not.
            _mouseLocation = New Point(e.X, e.Y)
            _isActive = True
        Else
            If Math.Abs(e.X - _mouseLocation.X) > 10 OrElse Math.Abs(e.Y - _mouseLocation.Y) > 10 Then mainForm.CloseSaver()
        End If
    End Sub

    Private Sub AppMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picMain.MouseDown, MyBase.MouseDown
        mainForm.CloseSaver()
    End Sub

    Private Sub AppKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles picMain.KeyDown, MyBase.KeyDown
        mainForm.CloseSaver()
    End Sub

    Private Sub AppKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles picMain.KeyPress, MyBase.KeyPress
        mainForm.CloseSaver()
    End Sub

    Private Sub AppKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles picMain.KeyUp, MyBase.KeyUp
        mainForm.CloseSaver()
    End Sub
End Class
