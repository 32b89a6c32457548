Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("All")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("D-NOE")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-USA")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("F-NOE")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("H-HOL")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("I-ITA")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("K-KOR")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("J-JPN")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("P-EUR")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("S-SPA")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("X-EUU")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Y-EUU")
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("By Region", New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12})
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("5 Stars")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("4 Stars")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("3 Stars")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2 Stars")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("1 Star")
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("0 Stars")
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Unrated")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("By Rating", New System.Windows.Forms.TreeNode() {TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19, TreeNode20})
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("8MB")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16MB")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32MB")
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("64MB")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("128MB")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("By Card Size", New System.Windows.Forms.TreeNode() {TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26})
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Custom")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("My Library", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode13, TreeNode21, TreeNode27, TreeNode28})
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("DS-X")
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sync List")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Search")
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ctxtmnuCustomNode = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.fbdRomFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveDataBaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.tslSelected = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslAvailable = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslNeeded = New System.Windows.Forms.ToolStripStatusLabel()
        Me.bwCopyDSX = New System.ComponentModel.BackgroundWorker()
        Me.bwRefreshROMs = New System.ComponentModel.BackgroundWorker()
        Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel()
        Me.lblFilter = New System.Windows.Forms.Label()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.chkTrimonCopy = New System.Windows.Forms.CheckBox()
        Me.btnCopyDSX = New System.Windows.Forms.Button()
        Me.btnRefreshDSX = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboDSX = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtROMPath = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.chkSubFolders = New System.Windows.Forms.CheckBox()
        Me.btnROMRefresh = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListViewQueue = New System.Windows.Forms.ListView()
        Me.colQueueName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colQueueStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colQueuePercent = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.pnlSearch = New System.Windows.Forms.Panel()
        Me.btnQueue = New System.Windows.Forms.Button()
        Me.ctxtmnuROMListCell = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToMyLibraryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendToSyncListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveProfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxtmnuSaveProfile = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMoreInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RatingMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Stars1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnratedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxtmnuROMListCol = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GameIconToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GameTitleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GameCodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZIPRARToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FullPathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveProfileToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RatingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.bwTreeViewSelect = New System.ComponentModel.BackgroundWorker()
        Me.colGameIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colGameTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGameCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFileName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFolder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colZipRar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFullPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSaveProfile = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRating = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComments = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTrimSizeLong = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFileSizeLong = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ctxtmnuCustomNode.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlSearch.SuspendLayout()
        Me.ctxtmnuROMListCell.SuspendLayout()
        Me.ctxtmnuSaveProfile.SuspendLayout()
        Me.ctxtmnuROMListCol.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctxtmnuCustomNode
        '
        Me.ctxtmnuCustomNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.ctxtmnuCustomNode.Name = "ctxtmnuCustomNode"
        Me.ctxtmnuCustomNode.Size = New System.Drawing.Size(106, 26)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(105, 22)
        Me.ToolStripMenuItem1.Text = "Add..."
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(992, 24)
        Me.MenuStrip1.TabIndex = 15
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveDataBaseToolStripMenuItem, Me.QuitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'SaveDataBaseToolStripMenuItem
        '
        Me.SaveDataBaseToolStripMenuItem.Name = "SaveDataBaseToolStripMenuItem"
        Me.SaveDataBaseToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SaveDataBaseToolStripMenuItem.Text = "Override Database"
        '
        'QuitToolStripMenuItem
        '
        Me.QuitToolStripMenuItem.Name = "QuitToolStripMenuItem"
        Me.QuitToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.QuitToolStripMenuItem.Text = "Exit"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.tsProgressBar, Me.tslSelected, Me.tslAvailable, Me.tslNeeded})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 651)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(992, 22)
        Me.StatusStrip1.TabIndex = 16
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = False
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(200, 17)
        Me.StatusLabel.Text = "Ready"
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsProgressBar
        '
        Me.tsProgressBar.Name = "tsProgressBar"
        Me.tsProgressBar.Size = New System.Drawing.Size(150, 16)
        '
        'tslSelected
        '
        Me.tslSelected.AutoSize = False
        Me.tslSelected.Name = "tslSelected"
        Me.tslSelected.Size = New System.Drawing.Size(120, 17)
        Me.tslSelected.Text = "0.00 MB Selected"
        Me.tslSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tslAvailable
        '
        Me.tslAvailable.AutoSize = False
        Me.tslAvailable.Name = "tslAvailable"
        Me.tslAvailable.Size = New System.Drawing.Size(120, 17)
        Me.tslAvailable.Text = "0.00 MB Available"
        '
        'tslNeeded
        '
        Me.tslNeeded.AutoSize = False
        Me.tslNeeded.Name = "tslNeeded"
        Me.tslNeeded.Size = New System.Drawing.Size(120, 17)
        Me.tslNeeded.Text = "0.00 MB Needed"
        Me.tslNeeded.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'bwCopyDSX
        '
        Me.bwCopyDSX.WorkerReportsProgress = True
        Me.bwCopyDSX.WorkerSupportsCancellation = True
        '
        'bwRefreshROMs
        '
        Me.bwRefreshROMs.WorkerReportsProgress = True
        Me.bwRefreshROMs.WorkerSupportsCancellation = True
        '
        'BottomToolStripPanel
        '
        Me.BottomToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
        Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.BottomToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'TopToolStripPanel
        '
        Me.TopToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopToolStripPanel.Name = "TopToolStripPanel"
        Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.TopToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'RightToolStripPanel
        '
        Me.RightToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.RightToolStripPanel.Name = "RightToolStripPanel"
        Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.RightToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'LeftToolStripPanel
        '
        Me.LeftToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
        Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LeftToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'ContentPanel
        '
        Me.ContentPanel.Size = New System.Drawing.Size(984, 587)
        '
        'lblFilter
        '
        Me.lblFilter.AutoSize = True
        Me.lblFilter.Location = New System.Drawing.Point(643, 12)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(32, 13)
        Me.lblFilter.TabIndex = 24
        Me.lblFilter.Text = "Filter:"
        '
        'txtFilter
        '
        Me.txtFilter.Location = New System.Drawing.Point(681, 9)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(137, 20)
        Me.txtFilter.TabIndex = 23
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToOrderColumns = True
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colGameIcon, Me.colGameTitle, Me.colVersion, Me.colSize, Me.colGameCode, Me.colFileName, Me.colFolder, Me.colZipRar, Me.colFullPath, Me.colSaveProfile, Me.colRating, Me.colComments, Me.colTrimSizeLong, Me.colFileSizeLong})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.Location = New System.Drawing.Point(3, 66)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowHeadersWidth = 32
        Me.DataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridView1.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Arial Unicode MS", 9.0!)
        Me.DataGridView1.RowTemplate.Height = 55
        Me.DataGridView1.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(824, 543)
        Me.DataGridView1.TabIndex = 22
        '
        'chkTrimonCopy
        '
        Me.chkTrimonCopy.AutoSize = True
        Me.chkTrimonCopy.Location = New System.Drawing.Point(96, 255)
        Me.chkTrimonCopy.Name = "chkTrimonCopy"
        Me.chkTrimonCopy.Size = New System.Drawing.Size(46, 17)
        Me.chkTrimonCopy.TabIndex = 20
        Me.chkTrimonCopy.Text = "Trim"
        Me.chkTrimonCopy.UseVisualStyleBackColor = True
        '
        'btnCopyDSX
        '
        Me.btnCopyDSX.Location = New System.Drawing.Point(3, 252)
        Me.btnCopyDSX.Name = "btnCopyDSX"
        Me.btnCopyDSX.Size = New System.Drawing.Size(88, 21)
        Me.btnCopyDSX.TabIndex = 19
        Me.btnCopyDSX.Text = "Copy to Device"
        Me.btnCopyDSX.UseVisualStyleBackColor = True
        '
        'btnRefreshDSX
        '
        Me.btnRefreshDSX.Location = New System.Drawing.Point(174, 28)
        Me.btnRefreshDSX.Name = "btnRefreshDSX"
        Me.btnRefreshDSX.Size = New System.Drawing.Size(75, 21)
        Me.btnRefreshDSX.TabIndex = 17
        Me.btnRefreshDSX.Text = "Refresh"
        Me.btnRefreshDSX.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "ROM Folder:"
        '
        'cboDSX
        '
        Me.cboDSX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDSX.FormattingEnabled = True
        Me.cboDSX.Location = New System.Drawing.Point(72, 3)
        Me.cboDSX.Name = "cboDSX"
        Me.cboDSX.Size = New System.Drawing.Size(177, 21)
        Me.cboDSX.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "DS-X Drive:"
        '
        'txtROMPath
        '
        Me.txtROMPath.Location = New System.Drawing.Point(76, 1)
        Me.txtROMPath.Name = "txtROMPath"
        Me.txtROMPath.Size = New System.Drawing.Size(245, 20)
        Me.txtROMPath.TabIndex = 1
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(126, 29)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'chkSubFolders
        '
        Me.chkSubFolders.AutoSize = True
        Me.chkSubFolders.Location = New System.Drawing.Point(6, 33)
        Me.chkSubFolders.Name = "chkSubFolders"
        Me.chkSubFolders.Size = New System.Drawing.Size(114, 17)
        Me.chkSubFolders.TabIndex = 3
        Me.chkSubFolders.Text = "Include Subfolders"
        Me.chkSubFolders.UseVisualStyleBackColor = True
        '
        'btnROMRefresh
        '
        Me.btnROMRefresh.Enabled = False
        Me.btnROMRefresh.Location = New System.Drawing.Point(207, 29)
        Me.btnROMRefresh.Name = "btnROMRefresh"
        Me.btnROMRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnROMRefresh.TabIndex = 4
        Me.btnROMRefresh.Text = "Refresh"
        Me.btnROMRefresh.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 27)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListViewQueue)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkTrimonCopy)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnCopyDSX)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlSearch)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridView1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtFilter)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblFilter)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnQueue)
        Me.SplitContainer1.Size = New System.Drawing.Size(984, 612)
        Me.SplitContainer1.SplitterDistance = 150
        Me.SplitContainer1.TabIndex = 17
        '
        'ListViewQueue
        '
        Me.ListViewQueue.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colQueueName, Me.colQueueStatus, Me.colQueuePercent})
        Me.ListViewQueue.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewQueue.Location = New System.Drawing.Point(3, 285)
        Me.ListViewQueue.Name = "ListViewQueue"
        Me.ListViewQueue.Size = New System.Drawing.Size(139, 324)
        Me.ListViewQueue.TabIndex = 22
        Me.ListViewQueue.UseCompatibleStateImageBehavior = False
        Me.ListViewQueue.View = System.Windows.Forms.View.Details
        '
        'colQueueName
        '
        Me.colQueueName.Text = "File Name"
        Me.colQueueName.Width = 151
        '
        'colQueueStatus
        '
        Me.colQueueStatus.Text = "Status"
        '
        'colQueuePercent
        '
        Me.colQueuePercent.Text = "%"
        Me.colQueuePercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colQueuePercent.Width = 49
        '
        'TreeView1
        '
        Me.TreeView1.HideSelection = False
        Me.TreeView1.LabelEdit = True
        Me.TreeView1.Location = New System.Drawing.Point(3, 3)
        Me.TreeView1.Name = "TreeView1"
        TreeNode1.Name = "nodeAll"
        TreeNode1.Text = "All"
        TreeNode2.Name = "nodeRegD"
        TreeNode2.Text = "D-NOE"
        TreeNode3.Name = "nodeRegE"
        TreeNode3.Text = "E-USA"
        TreeNode4.Name = "nodeRegF"
        TreeNode4.Text = "F-NOE"
        TreeNode5.Name = "nodeRegH"
        TreeNode5.Text = "H-HOL"
        TreeNode6.Name = "nodeRegI"
        TreeNode6.Text = "I-ITA"
        TreeNode7.Name = "nodeRegK"
        TreeNode7.Text = "K-KOR"
        TreeNode8.Name = "nodeRegJ"
        TreeNode8.Text = "J-JPN"
        TreeNode9.Name = "nodeRegP"
        TreeNode9.Text = "P-EUR"
        TreeNode10.Name = "nodeRegS"
        TreeNode10.Text = "S-SPA"
        TreeNode11.Name = "nodeRegX"
        TreeNode11.Text = "X-EUU"
        TreeNode12.Name = "nodeRegY"
        TreeNode12.Text = "Y-EUU"
        TreeNode13.Name = "Node13"
        TreeNode13.Text = "By Region"
        TreeNode14.Name = "nodeStars5"
        TreeNode14.Text = "5 Stars"
        TreeNode15.Name = "nodeStars4"
        TreeNode15.Text = "4 Stars"
        TreeNode16.Name = "nodeStars3"
        TreeNode16.Text = "3 Stars"
        TreeNode17.Name = "nodeStars2"
        TreeNode17.Text = "2 Stars"
        TreeNode18.Name = "nodeStars1"
        TreeNode18.Text = "1 Star"
        TreeNode19.Name = "nodeStars0"
        TreeNode19.Text = "0 Stars"
        TreeNode20.Name = "nodeStarsNull"
        TreeNode20.Text = "Unrated"
        TreeNode21.Name = "Node18"
        TreeNode21.Text = "By Rating"
        TreeNode22.Name = "Node1"
        TreeNode22.Text = "8MB"
        TreeNode23.Name = "Node2"
        TreeNode23.Text = "16MB"
        TreeNode24.Name = "Node3"
        TreeNode24.Text = "32MB"
        TreeNode25.Name = "Node4"
        TreeNode25.Text = "64MB"
        TreeNode26.Name = "Node5"
        TreeNode26.Text = "128MB"
        TreeNode27.Name = "Node0"
        TreeNode27.Text = "By Card Size"
        TreeNode28.ContextMenuStrip = Me.ctxtmnuCustomNode
        TreeNode28.Name = "nodeCustom"
        TreeNode28.Text = "Custom"
        TreeNode29.Name = "nodeMyLib"
        TreeNode29.Text = "My Library"
        TreeNode30.Name = "nodeDSX"
        TreeNode30.Text = "DS-X"
        TreeNode31.Name = "nodeSync"
        TreeNode31.Text = "Sync List"
        TreeNode32.Name = "nodeSearch"
        TreeNode32.Text = "Search"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode29, TreeNode30, TreeNode31, TreeNode32})
        Me.TreeView1.Size = New System.Drawing.Size(139, 243)
        Me.TreeView1.TabIndex = 26
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnDelete)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.btnRefreshDSX)
        Me.Panel2.Controls.Add(Me.cboDSX)
        Me.Panel2.Location = New System.Drawing.Point(348, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(289, 58)
        Me.Panel2.TabIndex = 27
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(72, 27)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 18
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'pnlSearch
        '
        Me.pnlSearch.Controls.Add(Me.Label1)
        Me.pnlSearch.Controls.Add(Me.chkSubFolders)
        Me.pnlSearch.Controls.Add(Me.btnBrowse)
        Me.pnlSearch.Controls.Add(Me.btnROMRefresh)
        Me.pnlSearch.Controls.Add(Me.txtROMPath)
        Me.pnlSearch.Location = New System.Drawing.Point(3, 3)
        Me.pnlSearch.Name = "pnlSearch"
        Me.pnlSearch.Size = New System.Drawing.Size(339, 57)
        Me.pnlSearch.TabIndex = 26
        '
        'btnQueue
        '
        Me.btnQueue.Location = New System.Drawing.Point(743, 35)
        Me.btnQueue.Name = "btnQueue"
        Me.btnQueue.Size = New System.Drawing.Size(75, 23)
        Me.btnQueue.TabIndex = 25
        Me.btnQueue.Text = "Queue"
        Me.btnQueue.UseVisualStyleBackColor = True
        '
        'ctxtmnuROMListCell
        '
        Me.ctxtmnuROMListCell.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToMyLibraryToolStripMenuItem, Me.SendToSyncListToolStripMenuItem, Me.SaveProfileToolStripMenuItem, Me.ViewMoreInfoToolStripMenuItem, Me.RatingMenuItem1})
        Me.ctxtmnuROMListCell.Name = "ctxtmnuROMList"
        Me.ctxtmnuROMListCell.Size = New System.Drawing.Size(160, 114)
        '
        'AddToMyLibraryToolStripMenuItem
        '
        Me.AddToMyLibraryToolStripMenuItem.Name = "AddToMyLibraryToolStripMenuItem"
        Me.AddToMyLibraryToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.AddToMyLibraryToolStripMenuItem.Text = "Add to My Library"
        '
        'SendToSyncListToolStripMenuItem
        '
        Me.SendToSyncListToolStripMenuItem.Name = "SendToSyncListToolStripMenuItem"
        Me.SendToSyncListToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.SendToSyncListToolStripMenuItem.Text = "Send to Sync List"
        '
        'SaveProfileToolStripMenuItem
        '
        Me.SaveProfileToolStripMenuItem.DropDown = Me.ctxtmnuSaveProfile
        Me.SaveProfileToolStripMenuItem.Name = "SaveProfileToolStripMenuItem"
        Me.SaveProfileToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.SaveProfileToolStripMenuItem.Text = "Save Profile"
        '
        'ctxtmnuSaveProfile
        '
        Me.ctxtmnuSaveProfile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiNone})
        Me.ctxtmnuSaveProfile.Name = "ctxtmnuSaveProfile"
        Me.ctxtmnuSaveProfile.OwnerItem = Me.SaveProfileToolStripMenuItem
        Me.ctxtmnuSaveProfile.Size = New System.Drawing.Size(100, 26)
        '
        'tsmiNone
        '
        Me.tsmiNone.Checked = True
        Me.tsmiNone.CheckOnClick = True
        Me.tsmiNone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmiNone.Name = "tsmiNone"
        Me.tsmiNone.Size = New System.Drawing.Size(99, 22)
        Me.tsmiNone.Text = "None"
        '
        'ViewMoreInfoToolStripMenuItem
        '
        Me.ViewMoreInfoToolStripMenuItem.Name = "ViewMoreInfoToolStripMenuItem"
        Me.ViewMoreInfoToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.ViewMoreInfoToolStripMenuItem.Text = "View More Info..."
        '
        'RatingMenuItem1
        '
        Me.RatingMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Stars5ToolStripMenuItem, Me.Stars4ToolStripMenuItem, Me.Stars3ToolStripMenuItem, Me.Stars2ToolStripMenuItem, Me.Stars0ToolStripMenuItem, Me.Stars1ToolStripMenuItem, Me.ToolStripSeparator1, Me.UnratedToolStripMenuItem})
        Me.RatingMenuItem1.Name = "RatingMenuItem1"
        Me.RatingMenuItem1.Size = New System.Drawing.Size(159, 22)
        Me.RatingMenuItem1.Text = "Rating"
        '
        'Stars5ToolStripMenuItem
        '
        Me.Stars5ToolStripMenuItem.Name = "Stars5ToolStripMenuItem"
        Me.Stars5ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars5ToolStripMenuItem.Text = "5 Stars"
        '
        'Stars4ToolStripMenuItem
        '
        Me.Stars4ToolStripMenuItem.Name = "Stars4ToolStripMenuItem"
        Me.Stars4ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars4ToolStripMenuItem.Text = "4 Stars"
        '
        'Stars3ToolStripMenuItem
        '
        Me.Stars3ToolStripMenuItem.Name = "Stars3ToolStripMenuItem"
        Me.Stars3ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars3ToolStripMenuItem.Text = "3 Stars"
        '
        'Stars2ToolStripMenuItem
        '
        Me.Stars2ToolStripMenuItem.Name = "Stars2ToolStripMenuItem"
        Me.Stars2ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars2ToolStripMenuItem.Text = "2 Stars"
        '
        'Stars0ToolStripMenuItem
        '
        Me.Stars0ToolStripMenuItem.Name = "Stars0ToolStripMenuItem"
        Me.Stars0ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars0ToolStripMenuItem.Text = "1 Star"
        '
        'Stars1ToolStripMenuItem
        '
        Me.Stars1ToolStripMenuItem.Name = "Stars1ToolStripMenuItem"
        Me.Stars1ToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.Stars1ToolStripMenuItem.Text = "0 Stars"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(110, 6)
        '
        'UnratedToolStripMenuItem
        '
        Me.UnratedToolStripMenuItem.Name = "UnratedToolStripMenuItem"
        Me.UnratedToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.UnratedToolStripMenuItem.Text = "Unrated"
        '
        'ctxtmnuROMListCol
        '
        Me.ctxtmnuROMListCol.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GameIconToolStripMenuItem, Me.GameTitleToolStripMenuItem, Me.VersionToolStripMenuItem, Me.SizeToolStripMenuItem, Me.GameCodeToolStripMenuItem, Me.FileNameToolStripMenuItem, Me.FolderToolStripMenuItem, Me.ZIPRARToolStripMenuItem, Me.FullPathToolStripMenuItem, Me.SaveProfileToolStripMenuItem2, Me.RatingToolStripMenuItem, Me.CommentsToolStripMenuItem})
        Me.ctxtmnuROMListCol.Name = "ctxtmnuROMListCol"
        Me.ctxtmnuROMListCol.ShowCheckMargin = True
        Me.ctxtmnuROMListCol.ShowImageMargin = False
        Me.ctxtmnuROMListCol.Size = New System.Drawing.Size(136, 268)
        '
        'GameIconToolStripMenuItem
        '
        Me.GameIconToolStripMenuItem.CheckOnClick = True
        Me.GameIconToolStripMenuItem.Name = "GameIconToolStripMenuItem"
        Me.GameIconToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.GameIconToolStripMenuItem.Text = "Game Icon"
        '
        'GameTitleToolStripMenuItem
        '
        Me.GameTitleToolStripMenuItem.CheckOnClick = True
        Me.GameTitleToolStripMenuItem.Name = "GameTitleToolStripMenuItem"
        Me.GameTitleToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.GameTitleToolStripMenuItem.Text = "Game Title"
        '
        'VersionToolStripMenuItem
        '
        Me.VersionToolStripMenuItem.CheckOnClick = True
        Me.VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        Me.VersionToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.VersionToolStripMenuItem.Text = "ROM Version"
        '
        'SizeToolStripMenuItem
        '
        Me.SizeToolStripMenuItem.CheckOnClick = True
        Me.SizeToolStripMenuItem.Name = "SizeToolStripMenuItem"
        Me.SizeToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.SizeToolStripMenuItem.Text = "Size"
        '
        'GameCodeToolStripMenuItem
        '
        Me.GameCodeToolStripMenuItem.CheckOnClick = True
        Me.GameCodeToolStripMenuItem.Name = "GameCodeToolStripMenuItem"
        Me.GameCodeToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.GameCodeToolStripMenuItem.Text = "Game Code"
        '
        'FileNameToolStripMenuItem
        '
        Me.FileNameToolStripMenuItem.CheckOnClick = True
        Me.FileNameToolStripMenuItem.Name = "FileNameToolStripMenuItem"
        Me.FileNameToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.FileNameToolStripMenuItem.Text = "File Name"
        '
        'FolderToolStripMenuItem
        '
        Me.FolderToolStripMenuItem.CheckOnClick = True
        Me.FolderToolStripMenuItem.Name = "FolderToolStripMenuItem"
        Me.FolderToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.FolderToolStripMenuItem.Text = "Folder"
        '
        'ZIPRARToolStripMenuItem
        '
        Me.ZIPRARToolStripMenuItem.CheckOnClick = True
        Me.ZIPRARToolStripMenuItem.Name = "ZIPRARToolStripMenuItem"
        Me.ZIPRARToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.ZIPRARToolStripMenuItem.Text = "ZIP/RAR"
        '
        'FullPathToolStripMenuItem
        '
        Me.FullPathToolStripMenuItem.CheckOnClick = True
        Me.FullPathToolStripMenuItem.Name = "FullPathToolStripMenuItem"
        Me.FullPathToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.FullPathToolStripMenuItem.Text = "Full Path"
        '
        'SaveProfileToolStripMenuItem2
        '
        Me.SaveProfileToolStripMenuItem2.CheckOnClick = True
        Me.SaveProfileToolStripMenuItem2.Name = "SaveProfileToolStripMenuItem2"
        Me.SaveProfileToolStripMenuItem2.Size = New System.Drawing.Size(135, 22)
        Me.SaveProfileToolStripMenuItem2.Text = "Save Profile"
        '
        'RatingToolStripMenuItem
        '
        Me.RatingToolStripMenuItem.CheckOnClick = True
        Me.RatingToolStripMenuItem.Name = "RatingToolStripMenuItem"
        Me.RatingToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.RatingToolStripMenuItem.Text = "Rating"
        '
        'CommentsToolStripMenuItem
        '
        Me.CommentsToolStripMenuItem.CheckOnClick = True
        Me.CommentsToolStripMenuItem.Name = "CommentsToolStripMenuItem"
        Me.CommentsToolStripMenuItem.Size = New System.Drawing.Size(135, 22)
        Me.CommentsToolStripMenuItem.Text = "Comments"
        '
        'bwTreeViewSelect
        '
        Me.bwTreeViewSelect.WorkerReportsProgress = True
        Me.bwTreeViewSelect.WorkerSupportsCancellation = True
        '
        'colGameIcon
        '
        Me.colGameIcon.HeaderText = "Game Icon"
        Me.colGameIcon.Name = "colGameIcon"
        Me.colGameIcon.ReadOnly = True
        Me.colGameIcon.Width = 40
        '
        'colGameTitle
        '
        Me.colGameTitle.HeaderText = "Game Title"
        Me.colGameTitle.Name = "colGameTitle"
        Me.colGameTitle.ReadOnly = True
        Me.colGameTitle.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colGameTitle.Width = 150
        '
        'colVersion
        '
        Me.colVersion.HeaderText = "Ver."
        Me.colVersion.Name = "colVersion"
        Me.colVersion.ReadOnly = True
        Me.colVersion.Width = 30
        '
        'colSize
        '
        DataGridViewCellStyle2.NullValue = Nothing
        Me.colSize.DefaultCellStyle = DataGridViewCellStyle2
        Me.colSize.HeaderText = "Size"
        Me.colSize.Name = "colSize"
        Me.colSize.ReadOnly = True
        Me.colSize.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSize.Width = 120
        '
        'colGameCode
        '
        Me.colGameCode.HeaderText = "Game Code"
        Me.colGameCode.Name = "colGameCode"
        Me.colGameCode.ReadOnly = True
        Me.colGameCode.Visible = False
        Me.colGameCode.Width = 88
        '
        'colFileName
        '
        Me.colFileName.HeaderText = "File Name"
        Me.colFileName.Name = "colFileName"
        Me.colFileName.ReadOnly = True
        Me.colFileName.Visible = False
        Me.colFileName.Width = 79
        '
        'colFolder
        '
        Me.colFolder.HeaderText = "Folder"
        Me.colFolder.Name = "colFolder"
        Me.colFolder.ReadOnly = True
        Me.colFolder.Visible = False
        Me.colFolder.Width = 61
        '
        'colZipRar
        '
        Me.colZipRar.HeaderText = "ZIP/RAR File"
        Me.colZipRar.Name = "colZipRar"
        Me.colZipRar.ReadOnly = True
        Me.colZipRar.Visible = False
        Me.colZipRar.Width = 96
        '
        'colFullPath
        '
        Me.colFullPath.HeaderText = "Full Path"
        Me.colFullPath.Name = "colFullPath"
        Me.colFullPath.ReadOnly = True
        Me.colFullPath.Visible = False
        '
        'colSaveProfile
        '
        Me.colSaveProfile.HeaderText = "Save Profile"
        Me.colSaveProfile.Name = "colSaveProfile"
        Me.colSaveProfile.ReadOnly = True
        '
        'colRating
        '
        Me.colRating.HeaderText = "Rating"
        Me.colRating.Name = "colRating"
        Me.colRating.ReadOnly = True
        '
        'colComments
        '
        Me.colComments.HeaderText = "Comments"
        Me.colComments.Name = "colComments"
        Me.colComments.ReadOnly = True
        '
        'colTrimSizeLong
        '
        Me.colTrimSizeLong.HeaderText = "Trim Size Long"
        Me.colTrimSizeLong.Name = "colTrimSizeLong"
        Me.colTrimSizeLong.ReadOnly = True
        Me.colTrimSizeLong.Visible = False
        '
        'colFileSizeLong
        '
        Me.colFileSizeLong.HeaderText = "File Size Long"
        Me.colFileSizeLong.Name = "colFileSizeLong"
        Me.colFileSizeLong.ReadOnly = True
        Me.colFileSizeLong.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(992, 673)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1000, 700)
        Me.MinimumSize = New System.Drawing.Size(1000, 700)
        Me.Name = "Form1"
        Me.Text = "DS-X Manager"
        Me.ctxtmnuCustomNode.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlSearch.ResumeLayout(False)
        Me.pnlSearch.PerformLayout()
        Me.ctxtmnuROMListCell.ResumeLayout(False)
        Me.ctxtmnuSaveProfile.ResumeLayout(False)
        Me.ctxtmnuROMListCol.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
