Imports System.ComponentModel
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudSeconds As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkScaleImages As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbnWholeGif As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDefaultTime As System.Windows.Forms.RadioButton
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tbpFiles As System.Windows.Forms.TabPage
    Friend WithEvents tbpImageSettings As System.Windows.Forms.TabPage
    Friend WithEvents lvwFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAddFile As System.Windows.Forms.Button
    Friend WithEvents btnRemoveFile As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmOptions))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nudSeconds = New System.Windows.Forms.NumericUpDown()
        Me.chkScaleImages = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbnDefaultTime = New System.Windows.Forms.RadioButton()
        Me.rbnWholeGif = New System.Windows.Forms.RadioButton()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tbpFiles = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnRemoveFile = New System.Windows.Forms.Button()
        Me.btnAddFile = New System.Windows.Forms.Button()
        Me.lvwFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.tbpImageSettings = New System.Windows.Forms.TabPage()
        CType(Me.nudSeconds, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tbpFiles.SuspendLayout()
        Me.tbpImageSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(8, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(215, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Time to display images (in seconds):"
        '
        'nudSeconds
        '
        Me.nudSeconds.Location = New System.Drawing.Point(16, 32)
        Me.nudSeconds.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nudSeconds.Name = "nudSeconds"
        Me.nudSeconds.ReadOnly = True
        Me.nudSeconds.Size = New System.Drawing.Size(92, 21)
        Me.nudSeconds.TabIndex = 4
        Me.nudSeconds.ThousandsSeparator = True
        '
        'chkScaleImages
        '
        Me.chkScaleImages.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkScaleImages.Location = New System.Drawing.Point(12, 64)
        Me.chkScaleImages.Name = "chkScaleImages"
        Me.chkScaleImages.Size = New System.Drawing.Size(356, 24)
        Me.chkScaleImages.TabIndex = 5
        Me.chkScaleImages.Text = "Scale images to fit screen"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(604, 392)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbnDefaultTime)
        Me.GroupBox1.Controls.Add(Me.rbnWholeGif)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 92)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 64)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Animated Gif Images"
        '
        'rbnDefaultTime
        '
        Me.rbnDefaultTime.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDefaultTime.Location = New System.Drawing.Point(8, 40)
        Me.rbnDefaultTime.Name = "rbnDefaultTime"
        Me.rbnDefaultTime.Size = New System.Drawing.Size(344, 20)
        Me.rbnDefaultTime.TabIndex = 1
        Me.rbnDefaultTime.Text = "Use the time setting above and continue"
        '
        'rbnWholeGif
        '
        Me.rbnWholeGif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnWholeGif.Location = New System.Drawing.Point(8, 20)
        Me.rbnWholeGif.Name = "rbnWholeGif"
        Me.rbnWholeGif.Size = New System.Drawing.Size(344, 20)
        Me.rbnWholeGif.TabIndex = 0
        Me.rbnWholeGif.Text = "Show the entire animation before continuing"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tbpFiles)
        Me.tabMain.Controls.Add(Me.tbpImageSettings)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(686, 424)
        Me.tabMain.TabIndex = 8
        '
        'tbpFiles
        '
        Me.tbpFiles.Controls.Add(Me.Label3)
        Me.tbpFiles.Controls.Add(Me.btnRemoveFile)
        Me.tbpFiles.Controls.Add(Me.btnAddFile)
        Me.tbpFiles.Controls.Add(Me.lvwFiles)
        Me.tbpFiles.Location = New System.Drawing.Point(4, 22)
        Me.tbpFiles.Name = "tbpFiles"
        Me.tbpFiles.Size = New System.Drawing.Size(678, 398)
        Me.tbpFiles.TabIndex = 0
        Me.tbpFiles.Text = "Files"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(8, 344)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(222, 17)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Double click an item to preview it!"
        '
        'btnRemoveFile
        '
        Me.btnRemoveFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemoveFile.Location = New System.Drawing.Point(116, 368)
        Me.btnRemoveFile.Name = "btnRemoveFile"
        Me.btnRemoveFile.Size = New System.Drawing.Size(100, 23)
        Me.btnRemoveFile.TabIndex = 2
        Me.btnRemoveFile.Text = "Remove File"
        '
        'btnAddFile
        '
        Me.btnAddFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddFile.Location = New System.Drawing.Point(12, 368)
        Me.btnAddFile.Name = "btnAddFile"
        Me.btnAddFile.Size = New System.Drawing.Size(100, 23)
        Me.btnAddFile.TabIndex = 1
        Me.btnAddFile.Text = "Add File"
        '
        'lvwFiles
        '
        Me.lvwFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvwFiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.lvwFiles.FullRowSelect = True
        Me.lvwFiles.GridLines = True
        Me.lvwFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwFiles.Location = New System.Drawing.Point(0, 0)
        Me.lvwFiles.MultiSelect = False
        Me.lvwFiles.Name = "lvwFiles"
        Me.lvwFiles.Size = New System.Drawing.Size(678, 340)
        Me.lvwFiles.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvwFiles.TabIndex = 0
        Me.lvwFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "File:"
        Me.ColumnHeader1.Width = 518
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Size:"
        Me.ColumnHeader2.Width = 140
        '
        'tbpImageSettings
        '
        Me.tbpImageSettings.Controls.Add(Me.chkScaleImages)
        Me.tbpImageSettings.Controls.Add(Me.GroupBox1)
        Me.tbpImageSettings.Controls.Add(Me.Label2)
        Me.tbpImageSettings.Controls.Add(Me.nudSeconds)
        Me.tbpImageSettings.Location = New System.Drawing.Point(4, 22)
        Me.tbpImageSettings.Name = "tbpImageSettings"
        Me.tbpImageSettings.Size = New System.Drawing.Size(678, 398)
        Me.tbpImageSettings.TabIndex = 1
        Me.tbpImageSettings.Text = "Image Settings"
        '
        'frmOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(686, 424)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tabMain)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TormeRix.com Screensaver Options"
        CType(Me.nudSeconds, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tbpFiles.ResumeLayout(False)
        Me.tbpImageSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
