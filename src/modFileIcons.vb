' Queries the Windows shell through SHGetFileInfo for the icons that go with files and folders,
' returned either as an index into the shell's system image list or as a managed Icon.
' SetListViewImageList and SetTreeViewImageList attach that same system image list to a native
' list or tree control. The indexes from the index functions then address images inside the
' control, so the list is attached before indexes are assigned. Every lookup fills a fresh
' SHFILEINFO and destroys the icon handle the shell created, because each request includes the
' icon flag.
Imports System.Runtime.InteropServices
Imports System.IntPtr
Imports System.Drawing

Module modFileIcons
    ' **********************************************************************
    ' Icon Functions Module
    ' **********************************************************************

    Private Structure SHFILEINFO
        ''' <summary>
        ''' Fields follow the native SHFILEINFO order: hIcon receives an icon handle and iIcon that
        ''' icon's position in the system image list.
        ''' </summary>
        Public hIcon As Integer
        Public iIcon As Integer
        Public dwAttributes As Integer
        ''' <summary>
        ''' The fixed lengths of MAX_PATH and 80 characters make Marshal.SizeOf count the two inline
        ''' character buffers, so the size passed as cbFileInfo matches what the shell writes.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH), VBFixedString(MAX_PATH)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80), VBFixedString(80)> Public szTypeName As String
    End Structure
    Private Const MAX_PATH As Integer = 260

    ''' <summary>
    ''' With SYSICONINDEX in the flags, the return value is the system image list handle itself,
    ''' which the Set functions pass on to the control.
    ''' </summary>
    Private Declare Function SHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As Int32
    ''' <summary>
    ''' Releases an icon handle the shell created; each function here calls it so those handles do
    ''' not accumulate.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32.dll" Alias "DestroyIcon" (ByVal hIcon As Integer) As Int32

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Private Const LVM_FIRST As Int32 = 4096
    ''' <summary>
    ''' 4096 + 3 = 4099. The wParam picks the list being set: 0 for the normal (large) icons, 1 for
    ''' the small ones.
    ''' </summary>
    Private Const LVM_SETIMAGELIST As Int32 = (LVM_FIRST + 3)
    ''' <summary>
    ''' Sent with wParam 0, which selects the tree's normal image list.
    ''' </summary>
    Private Const TVM_SETIMAGELIST As Int32 = 4361
    Private Enum SHGFI As Integer
        ATTRIBUTES = &H800
        DISPLAYNAME = &H200
        EXETYPE = &H2000
        ICON = &H100
        ICONLOCATION = &H1000
        ''' <summary>
        ''' LARGEICON is zero, so OR-ing it changes nothing; large icons are what the shell gives
        ''' when SMALLICON is absent.
        ''' </summary>
        LARGEICON = &H0
        LINKOVERLAY = &H8000
        OPENICON = &H2
        PIDL = &H8
        SELECTED = &H10000
        SHELLICONSIZE = &H4
        SMALLICON = &H1
        SYSICONINDEX = &H4000
        TYPENAME = &H400
        ''' <summary>
        ''' With USEFILEATTRIBUTES the shell does not open the path but goes by the name's extension
        ''' and the attributes argument, so the file need not exist.
        ''' </summary>
        USEFILEATTRIBUTES = &H10
    End Enum

    ''' <summary>
    ''' Returns the file type's position in the system image list, judged by extension only; a small
    ''' icon uses Flags &amp;H100 Or &amp;H1 Or &amp;H10 = &amp;H111. If the shell finds nothing,
    ''' the zeroed structure leaves 0 as the result.
    ''' </summary>
    Public Function GetAssociatedFileIconIndex(ByVal File As String, ByVal LargeIcon As Boolean) As Int32
        Dim Retval As Int32
        Dim FileInfo As New SHFILEINFO
        Dim Size As Int32
        Dim Flags As SHGFI
        Size = Marshal.SizeOf(FileInfo)
        If LargeIcon = True Then
            Flags = SHGFI.ICON Or SHGFI.LARGEICON Or SHGFI.USEFILEATTRIBUTES
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON Or SHGFI.USEFILEATTRIBUTES
        End If
        Retval = SHGetFileInfo(File, 0, FileInfo, Size, Flags)
        ' The icon flag makes the shell create a handle even though only the index is used, so it
        ' is destroyed at once; the return value is ignored.
        Retval = DestroyIcon(FileInfo.hIcon)
        Return FileInfo.iIcon
    End Function

    ''' <summary>
    ''' Same lookup as the index function, but hands back a managed Icon, or Nothing when the shell
    ''' gave no handle.
    ''' </summary>
    Public Function GetAssociatedFileIconAsIcon(ByVal File As String, ByVal LargeIcon As Boolean) As Icon
        Dim Retval As Int32
        Dim FileInfo As New SHFILEINFO
        Dim Size As Int32
        Dim Flags As SHGFI
        Dim SI As Icon
        Size = Marshal.SizeOf(FileInfo)
        If LargeIcon = True Then
            Flags = SHGFI.ICON Or SHGFI.LARGEICON Or SHGFI.USEFILEATTRIBUTES
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON Or SHGFI.USEFILEATTRIBUTES
        End If
        Retval = SHGetFileInfo(File, 0, FileInfo, Size, Flags)
        If FileInfo.hIcon = 0 Then
            SI = Nothing
        Else
            Dim NewIcon As IntPtr = New IntPtr(FileInfo.hIcon)
            ' The clone is made while the shell's handle is still valid, before DestroyIcon
            ' releases it below.
            SI = System.Drawing.Icon.FromHandle(NewIcon).Clone()
        End If
        Retval = DestroyIcon(FileInfo.hIcon)
        Return SI
    End Function

    ''' <summary>
    ''' Without USEFILEATTRIBUTES the shell reads the real item, so the path must exist, and folders
    ''' get their own icons. Large gives Flags &amp;H100; small gives &amp;H100 + &amp;H1 =
    ''' &amp;H101, where + acts like Or because the bits differ.
    ''' </summary>
    Public Function GetAssociatedFolderIconIndex(ByVal File As String, ByVal LargeIcon As Boolean) As Int32
        Dim Retval As Int32
        Dim FileInfo As New SHFILEINFO
        Dim Size As Int32
        Dim Flags As SHGFI
        Size = Marshal.SizeOf(FileInfo)
        If LargeIcon = True Then
            Flags = SHGFI.ICON
        Else
            Flags = SHGFI.ICON + SHGFI.SMALLICON
        End If
        Retval = SHGetFileInfo(File, 0, FileInfo, Size, Flags)
        Retval = DestroyIcon(FileInfo.hIcon)
        Return FileInfo.iIcon
    End Function

    ''' <summary>
    ''' Folder counterpart of GetAssociatedFileIconAsIcon, reading the real item at the path;
    ''' returns Nothing if no handle came back.
    ''' </summary>
    Public Function GetAssociatedFolderIconAsIcon(ByVal File As String, ByVal LargeIcon As Boolean) As Icon
        Dim Retval As Int32
        Dim FileInfo As New SHFILEINFO
        Dim Size As Int32
        Dim Flags As SHGFI
        Dim SI As Icon
        Size = Marshal.SizeOf(FileInfo)
        If LargeIcon = True Then
            Flags = SHGFI.ICON
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON
        End If
        Retval = SHGetFileInfo(File, 0, FileInfo, Size, Flags)
        If FileInfo.hIcon = 0 Then
            SI = Nothing
        Else
            Dim NewIcon As IntPtr = New IntPtr(FileInfo.hIcon)
            SI = System.Drawing.Icon.FromHandle(NewIcon).Clone()
        End If
        Retval = DestroyIcon(FileInfo.hIcon)
        Return SI
    End Function

    ''' <summary>
    ''' Attaches the shell's system image list to a native list view, returning False if anything
    ''' throws. The path queried is the root of the system folder's drive, which exists, and
    ''' SYSICONINDEX makes SHGetFileInfo return the list handle, sent as lParam. Large icons go to
    ''' slot 0 and small to slot 1, so one call with each flag fills both.
    ''' </summary>
    Public Function SetListViewImageList(ByVal ListViewHandle As IntPtr, ByVal LargeIcon As Boolean) As Boolean
        Dim lResult(1) As Int32
        Dim tFileInfo As New SHFILEINFO
        Dim Flags As New SHGFI
        Dim BytesSHFileInfo As Int32
        Try
            'Get File Info with largeIcon flag
            If LargeIcon = True Then
                BytesSHFileInfo = Marshal.SizeOf(tFileInfo)
                lResult(0) = SHGetFileInfo(System.IO.Path.GetPathRoot(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)), 0, tFileInfo, BytesSHFileInfo, _
                  SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.LARGEICON)
                'Setup ImageList
                SendMessage(ListViewHandle, LVM_SETIMAGELIST, 0, lResult(0))
            Else
                BytesSHFileInfo = Marshal.SizeOf(tFileInfo)
                lResult(1) = SHGetFileInfo(System.IO.Path.GetPathRoot(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)), 0, tFileInfo, BytesSHFileInfo, _
                  SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.SMALLICON)
                'Setup ImageList
                SendMessage(ListViewHandle, LVM_SETIMAGELIST, 1, lResult(1))
            End If
            ' The icon flag in the query also created an icon handle, released here.
            DestroyIcon(tFileInfo.hIcon)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tree view counterpart; both sizes are sent with wParam 0, so the tree holds one list and a
    ''' later call replaces the earlier one.
    ''' </summary>
    Public Function SetTreeViewImageList(ByVal TreeViewHandle As IntPtr, ByVal LargeIcon As Boolean) As Boolean
        Dim lResult(1) As Int32
        Dim tFileInfo As New SHFILEINFO
        Dim Flags As New SHGFI
        Dim BytesSHFileInfo As Int32
        Try
            'Get File Info with largeIcon flag
            If LargeIcon = True Then
                BytesSHFileInfo = Marshal.SizeOf(tFileInfo)
                lResult(0) = SHGetFileInfo(System.IO.Path.GetPathRoot(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)), 0, tFileInfo, BytesSHFileInfo, _
                  SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.LARGEICON)
                'Setup ImageList
                SendMessage(TreeViewHandle, TVM_SETIMAGELIST, 0, lResult(0))
            Else
                BytesSHFileInfo = Marshal.SizeOf(tFileInfo)
                lResult(0) = SHGetFileInfo(System.IO.Path.GetPathRoot(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)), 0, tFileInfo, BytesSHFileInfo, _
                  SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.SMALLICON)
                'Setup ImageList
                SendMessage(TreeViewHandle, TVM_SETIMAGELIST, 0, lResult(0))
            End If
            DestroyIcon(tFileInfo.hIcon)
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
