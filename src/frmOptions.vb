Imports System.ComponentModel
Imports System.IO
Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the file list imagelist
        SetListViewImageList(lvwFiles.Handle, False)
        'Load the file list
        LoadFileList()
        'Load the rest of the settings
        If ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval") = "" Then
            ' Setting Value raises ValueChanged, so loading the form also writes the default of
            ' "5000" into the registry.
            nudSeconds.Value = 5
        Else
            ' The registry keeps the interval in milliseconds and integer division turns it back
            ' into seconds, e.g. "7000" gives 7. The stored value must lie between 0 and 60000,
            ' since the control's Maximum is 60.
            nudSeconds.Value = Convert.ToInt32(ReadSystemRegValue(AppRegKey & "\Settings", "ImageInterval")) \ 1000
        End If
        If ReadSystemRegValue(AppRegKey & "\Settings", "ScaleImages") = "" Then
            chkScaleImages.Checked = True
        Else
            ' This reads the "True" or "False" text written by chkScaleImages_CheckedChanged.
            chkScaleImages.Checked = Convert.ToBoolean(ReadSystemRegValue(AppRegKey & "\Settings", "ScaleImages"))
        End If
        ' Only the exact text "False" selects the timed option. An empty or missing value selects
        ' the whole animation, and checking the radio button writes that choice back.
        If ReadSystemRegValue(AppRegKey & "\Settings", "WholeGif") = "False" Then
            rbnDefaultTime.Checked = True
        Else
            rbnWholeGif.Checked = True
        End If
    End Sub

    Private Sub nudSeconds_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSeconds.ValueChanged
        ' The control itself allows 0, so this clamp is what keeps the interval at 2 seconds or
        ' more. Setting Value here raises this handler again, and that inner call writes "2000".
        If nudSeconds.Value < 2 Then
            nudSeconds.Value = 2
        End If
        ' Seconds are stored as milliseconds, e.g. 7 is stored as "7000".
        WriteSystemRegValue(AppRegKey & "\Settings", "ImageInterval", (nudSeconds.Value * 1000).ToString)
    End Sub

    Private Sub chkScaleImages_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkScaleImages.CheckedChanged
        WriteSystemRegValue(AppRegKey & "\Settings", "ScaleImages", chkScaleImages.Checked.ToString)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub rbnWholeGif_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbnWholeGif.CheckedChanged
        ' Both radio handlers run when the choice changes, so only the one becoming checked
        ' writes, giving one write per change.
        If rbnWholeGif.Checked = True Then
            WriteSystemRegValue(AppRegKey & "\Settings", "WholeGif", "True")
        End If
    End Sub

    Private Sub rbnDefaultTime_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbnDefaultTime.CheckedChanged
        If rbnDefaultTime.Checked = True Then
            WriteSystemRegValue(AppRegKey & "\Settings", "WholeGif", "False")
        End If
    End Sub

    'Add a file to the screensaver
    Private Sub AddFile()
        Dim dlgFile As New OpenFileDialog
        With dlgFile
            'Set dialog properties
            .Filter = "All Supported Files (*.wav;*.mp3;*.mid;*.wma;*.jpg;*.bmp;*.gif;*.wmf;*.png)|*.wav;*.mp3;*.mid;*.wma;*.jpg;*.bmp;*.gif;*.wmf;*.png"
            .Multiselect = True
            .Title = "Select the files to include in your screensaver:"
            'If they press cancel, do nothing
            If .ShowDialog = DialogResult.OK Then
                ' A file whose extension matches neither list is skipped without notice, even if
                ' the user typed it past the filter.
                For i As Integer = 0 To .FileNames.Length - 1
                    'Get information for each file selected
                    Dim info As New FileInfo(.FileNames(i))
                    'Get the file extension
                    Dim ext As String = info.Extension.ToLower
                    'If it's a sound file, add it to the screensaver sounds folder
                    If ext = ".wav" OrElse ext = ".mp3" OrElse ext = ".mid" OrElse ext = ".wma" Then
                        'Here we will check if the file already exists, and if it does, do we want to overwrite?
                        If IO.File.Exists(ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Sounds\" & info.Name) = True Then
                            'Overwrite code here
                            If MessageBox.Show("The file '" & info.Name & "' already exists. Do you want to overwrite it?", "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                ' The overwrite flag is needed here. Answering No leaves the
                                ' existing copy untouched.
                                IO.File.Copy(info.FullName, ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Sounds\" & info.Name, True)
                            End If
                        Else
                            'Just copy the file
                            IO.File.Copy(info.FullName, ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Sounds\" & info.Name)
                        End If
                        'If it's an image file, add it to the images folder
                    ElseIf ext = ".jpg" OrElse ext = ".bmp" OrElse ext = ".gif" OrElse ext = ".wmf" OrElse ext = ".png" Then
                        'Here we will check if the file already exists, and if it does, do we want to overwrite?
                        If IO.File.Exists(ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Images\" & info.Name) = True Then
                            'Overwrite code here
                            If MessageBox.Show("The file '" & info.Name & "' already exists. Do you want to overwrite it?", "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                IO.File.Copy(info.FullName, ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Images\" & info.Name, True)
                            End If
                        Else
                            'Just copy the file
                            IO.File.Copy(info.FullName, ReadSystemRegValue(AppRegKey, "InstallFolder") & "\Images\" & info.Name)
                        End If
                    End If
                Next
                ' The list is rebuilt once, after all selected files are copied.
                LoadFileList()
            End If
        End With
    End Sub

    Private Sub RemoveFile()
        If lvwFiles.SelectedItems.Count = 0 Then
            MessageBox.Show("You have to select a file to remove first.", "Remove file", MessageBoxButtons.OK, MessageBoxIcon.Error)
            lvwFiles.Focus()
            Exit Sub
        End If
        'Get file information
        Dim info As New FileInfo(lvwFiles.SelectedItems(0).Tag.ToString)
        ' The list is reloaded even when the user answers No.
        If MessageBox.Show("Are you sure you want to remove '" & info.Name & "'?", "Remove file", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            info.Attributes = FileAttributes.Archive 'Leave only the archive attribute so a read-only file can be deleted
            'Delete the file
            IO.File.Delete(lvwFiles.SelectedItems(0).Tag.ToString)
        End If
        'Clean up
        info = Nothing
        LoadFileList()
    End Sub

    Private Sub LoadFileList()
        ' Clearing first keeps repeated reloads from duplicating rows.
        lvwFiles.Items.Clear()
        Dim info As FileInfo
        'Load Images
        Dim files() As String = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "ImageFolder"))
        For a As Integer = 0 To files.Length - 1
            info = New FileInfo(files(a))
            Dim newitem As New ListViewItem(info.Name) 'File Name
            ' Sizes up to 1024 show as bytes, e.g. "1,024 bytes". Larger sizes use 1024-based
            ' units, e.g. 1536 gives "1.50 KB" and 5242880 gives "5.00 MB". A file above 1024 GB
            ' gets no size column.
            If info.Length <= 1024 Then 'Bytes
                newitem.SubItems.Add(info.Length.ToString("#,##0") & " bytes")
            ElseIf info.Length / 1024 <= 1024 Then 'Kilobytes
                newitem.SubItems.Add((info.Length / 1024).ToString("#,##0.00") & " KB")
            ElseIf info.Length / 1024 / 1024 <= 1024 Then 'Megabytes
                newitem.SubItems.Add((info.Length / 1024 / 1024).ToString("#,##0.00") & " MB")
            ElseIf info.Length / 1024 / 1024 / 1024 <= 1024 Then 'Gigabytes
                newitem.SubItems.Add((info.Length / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB")
            End If
            ' The list sorts ascending by name, so images and sounds end up interleaved.
            lvwFiles.Items.Add(newitem)
            'Set the imageindex(icon) of this new listitem
            newitem.ImageIndex = GetAssociatedFileIconIndex(info.FullName, False)
            ' RemoveFile and the double-click preview both rely on Tag holding the full path.
            newitem.Tag = info.FullName
        Next
        'Load Sounds
        files = Directory.GetFiles(ReadSystemRegValue(AppRegKey & "\Settings", "SoundFolder"))
        For a As Integer = 0 To files.Length - 1
            info = New FileInfo(files(a))
            Dim newitem As New ListViewItem(info.Name) 'File Name
            If info.Length <= 1024 Then 'Bytes
                newitem.SubItems.Add(info.Length.ToString("#,##0") & " bytes")
            ElseIf info.Length / 1024 <= 1024 Then 'Kilobytes
                newitem.SubItems.Add((info.Length / 1024).ToString("#,##0.00") & " KB")
            ElseIf info.Length / 1024 / 1024 <= 1024 Then 'Megabytes
                newitem.SubItems.Add((info.Length / 1024 / 1024).ToString("#,##0.00") & " MB")
            ElseIf info.Length / 1024 / 1024 / 1024 <= 1024 Then 'Gigabytes
                newitem.SubItems.Add((info.Length / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB")
            End If
            lvwFiles.Items.Add(newitem)
            'Set the imageindex(icon) of this new listitem
            newitem.ImageIndex = GetAssociatedFileIconIndex(info.FullName, False)
            newitem.Tag = info.FullName
        Next
    End Sub

    Private Sub btnAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFile.Click
        AddFile()
    End Sub

    Private Sub btnRemoveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFile.Click
        RemoveFile()
    End Sub

    Private Sub lvwFiles_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFiles.ItemActivate
        ' MultiSelect is off, so there is only one selected item. The file opens in its associated
        ' program. Mono on Linux does not hand a data file on to the desktop's opener, so a refusal
        ' passes it to xdg-open.
        Try
            Process.Start(lvwFiles.SelectedItems(0).Tag.ToString)
        Catch ex As Win32Exception
            Process.Start("xdg-open", """" & lvwFiles.SelectedItems(0).Tag.ToString & """")
        End Try
    End Sub
End Class
