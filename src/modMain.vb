' Starts the screensaver: it exits if another copy of the executable is running, records the
' install folders on first start, then picks a form from the first command-line switch. /s, the
' default, shows frmMain over the desktop window; /c shows frmOptions. /p embeds frmPreview in the
' window whose handle is the second argument.
Option Strict On
Option Explicit On

Module modMain
    Public Sub Main(ByVal args() As String)

        Dim preview As frmPreview
        Dim main As frmMain
        ' GetUpperBound(0) > 0 means the search found at least two processes, this one and
        ' another.
        If Process.GetProcessesByName(System.IO.Path.GetFileName(Application.ExecutablePath)).GetUpperBound(0) > 0 Then
            Application.Exit()
        Else
            Application.EnableVisualStyles()
            Application.DoEvents()
            Dim cmd As String = "/s"
            If args IsNot Nothing AndAlso args.Length > 0 Then
                ' Only the first two characters count, lowercased, so "/C:5678" becomes "/c". A
                ' switch that matches no case ends Main without running any form.
                cmd = args(0).ToLower().Substring(0, 2)
            End If
            ' The installer's part: the first start records the program's folder and its Images
            ' and Sounds folders as the settings that every switch reads.
            If ReadSystemRegValue(AppRegKey, "InstallFolder") = "" Then
                Dim installFolder As String = Application.StartupPath
                WriteSystemRegValue(AppRegKey, "InstallFolder", installFolder)
                ' CreateDirectory also returns the folder when it already exists, so FullName
                ' yields the absolute path either way.
                WriteSystemRegValue(AppRegKey & "\Settings", "ImageFolder", System.IO.Directory.CreateDirectory(System.IO.Path.Combine(installFolder, "Images")).FullName)
                WriteSystemRegValue(AppRegKey & "\Settings", "SoundFolder", System.IO.Directory.CreateDirectory(System.IO.Path.Combine(installFolder, "Sounds")).FullName)
            End If
            Select Case cmd

                Case "/s"
                    main = New frmMain
                    SetForm(CType(main, System.Windows.Forms.Form), modAPI.GetDesktopWindow)
                    System.Windows.Forms.Application.Run(main)

                Case "/c"
                    Application.Run(New frmOptions)

                Case "/p"
                    preview = New frmPreview
                    ' args(1) must hold the preview window's handle as a decimal number, or
                    ' Int32.Parse throws.
                    SetForm(CType(preview, System.Windows.Forms.Form), Int32.Parse(args(1)))
                    System.Windows.Forms.Application.Run(preview)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Makes Form a child window that fills the client area of hWnd; the /s case passes the desktop
    ''' window.
    ''' </summary>
    Private Sub SetForm(ByRef Form As System.Windows.Forms.Form, ByRef hWnd As Integer)

        'Parent the form to this window, and modify it's style appropriately
        Dim windowRect As modAPI.RECT
        Dim windowStyle As Integer

        GetClientRect(hWnd, windowRect)

        With Form
            ' A client rectangle starts at 0,0, so right and bottom are the width and height.
            .Width = windowRect.right
            .Height = windowRect.bottom
        End With
        windowStyle = GetWindowLong(Form.Handle.ToInt32, modAPI.GWL_STYLE)
        ' OR-ing WS_CHILD into the current style keeps the form's other style bits while marking
        ' it as a child window.
        windowStyle = windowStyle Or WS_CHILD
        SetWindowLong(Form.Handle.ToInt32, GWL_STYLE, windowStyle)
        SetParent(Form.Handle.ToInt32, hWnd)
        ' Setting GWL_HWNDPARENT as well makes hWnd the form's owner, not only its parent.
        SetWindowLong(Form.Handle.ToInt32, GWL_HWNDPARENT, hWnd)
        ' SWP_NOZORDER makes the HWND_TOP insert-after handle ignored; SWP_NOACTIVATE leaves focus
        ' where it was.
        SetWindowPos(Form.Handle.ToInt32, HWND_TOP, windowRect.left, 0, windowRect.right, windowRect.bottom, SWP_NOACTIVATE Or SWP_NOZORDER Or SWP_SHOWWINDOW)
    End Sub
End Module
