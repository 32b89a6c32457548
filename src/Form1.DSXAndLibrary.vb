' Manages a DS-X drive's game list, a transfer queue file, the grid's columns, ratings and a saved
' library for the main form. On load, Transfer.lst is reset, column visibility and order are
' restored from settings, and the queue and drive list are filled. Choosing a drive in cboDSX sets
' the shared DriveLetter, which ShowDSX, RefreshStatusBarLabels and the copy button all read.
' Selected rows are appended to Transfer.lst as "<#>"-separated lines, which RefreshQueue and
' ShowSyncList read back and bwCopyDSX works through in the background. MyLibrary, a
' column-by-game string array, is loaded on first use, edited by the menus and written to Cache by
' BinaryFormatter.
Imports System.IO
Imports System.ComponentModel
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "DS-X Manager v" & My.Application.Info.Version.ToString

        Try
            ' The relative paths here resolve against the working directory. Transfer.lst is
            ' emptied on every start.
            File.Delete("temp")
        Catch

        End Try
        File.WriteAllText("Transfer.lst", "")

        ' The Cache folder must exist before the library file in it can be written.
        If Not Directory.Exists("Cache") Then
            Directory.CreateDirectory("Cache")
        End If

        ' Each column's visibility comes from its own setting, and ColumnchkboxRefresh then copies
        ' that visibility onto the column menu's check marks.
        colGameIcon.Visible = My.Settings.colGameIconVisible
        colGameTitle.Visible = My.Settings.colGameTitleVisible
        colVersion.Visible = My.Settings.colVersionVisible
        colSize.Visible = My.Settings.colSizeVisible
        colGameCode.Visible = My.Settings.colGameCodeVisible
        colFileName.Visible = My.Settings.colFileNameVisible
        colFolder.Visible = My.Settings.colFolderVisible
        colZipRar.Visible = My.Settings.colZipRarVisible
        colFullPath.Visible = My.Settings.colFullPathVisible
        colSaveProfile.Visible = My.Settings.colSaveProfileVisible
        colRating.Visible = My.Settings.colRatingVisible
        colComments.Visible = My.Settings.colCommentsVisible
        ColumnchkboxRefresh()
        ' columnOrder must hold at least 12 comma-separated integers. Only the first 12 columns
        ' are reordered: each goes to the end, lowest saved DisplayIndex first, so they stand in the
        ' saved order. Setting the saved values one by one moves columns already placed, and
        ' Mono's grid breaks ties between equal DisplayIndex values by column index.
        Dim Order() As String = My.Settings.columnOrder.Split(",")
        For Each intI As Integer In Enumerable.Range(0, 12).OrderBy(Function(i) CInt(Order(i)))
            DataGridView1.Columns(intI).DisplayIndex = DataGridView1.ColumnCount - 1
        Next

        txtROMPath.Text = My.Settings.ROMPath
        ' RefreshQueue needs Transfer.lst, which was just emptied, so the queue list starts empty
        ' on every start.
        RefreshQueue()
        ' RefreshDSX sets cboDSX.SelectedIndex, which raises SelectedIndexChanged and so sets
        ' DriveLetter before the tree is focused.
        RefreshDSX()

        TreeView1.Nodes.Item("nodeMyLib").Nodes.Item("nodeAll").EnsureVisible()
        TreeView1.SelectedNode = TreeView1.Nodes.Item("nodeMyLib").Nodes.Item("nodeAll")
        TreeView1.Focus()

    End Sub

#Region "DS-X"

    Private Sub ShowSyncList()
        ' Fields are placed by their position in QueueColumns, so field 0 goes to colGameTitle and
        ' field 6 to colFileName. Columns not in that list stay empty, and field 10 is not shown.
        ' A line with fewer than 10 fields throws on Fields(intI).
        DataGridView1.Rows.Clear()
        Dim Columns() As DataGridViewColumn = QueueColumns()
        For Each Queued As String In File.ReadAllLines("Transfer.lst")
            Dim Fields() As String = Split(Queued, "<#>")
            Dim row(DataGridView1.ColumnCount - 1) As Object
            For intI As Integer = 0 To Columns.Length - 1
                row(Columns(intI).Index) = Fields(intI)
            Next
            DataGridView1.Rows.Add(row)
        Next
    End Sub

    ''' <summary>
    ''' The columns that fields 0 to 9 of a Transfer.lst line hold; field 10 is the percent done.
    ''' </summary>
    Private Function QueueColumns() As DataGridViewColumn()
        Return New DataGridViewColumn() {colGameTitle, colVersion, colFullPath, colFileSizeLong, colTrimSizeLong, colGameCode, colFileName, colFolder, colZipRar, colSaveProfile}
    End Function

    Private Sub btnQueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQueue.Click, SendToSyncListToolStripMenuItem.Click
        ' One line a game. Line breaks and "<" would break the line and field format, so they are
        ' left out of the text.
        For Each odrRow As DataGridViewRow In DataGridView1.SelectedRows
            Dim Fields As New List(Of String)
            For Each Column As DataGridViewColumn In QueueColumns()
                ' Joining with "" turns a Nothing cell into an empty string. Because "<" is
                ' removed, a field can never contain the "<#>" separator.
                Fields.Add(("" & odrRow.Cells(Column.Index).Value).Replace(vbCr, " ").Replace(vbLf, " ").Replace("<", ""))
            Next
            ' Each new line ends with a percent-done field of 0, so it shows as Queued until that
            ' field reads "100".
            File.AppendAllText("Transfer.lst", String.Join("<#>", Fields) & "<#>0" & vbNewLine)
        Next
        RefreshQueue()
    End Sub

    ''' <summary>
    ''' One ListViewQueue item a Transfer.lst line, in the file's order, since bwCopyDSX uses the
    ''' line number as the item index.
    ''' </summary>
    Private Sub RefreshQueue()
        ListViewQueue.Items.Clear()
        For Each Queued As String In File.ReadAllLines("Transfer.lst")
            Dim Fields() As String = Split(Queued, "<#>")
            ' Fields(6) is the file name, and Fields(10) is the percent done. Every line needs at
            ' least 11 fields, or the index throws.
            ListViewQueue.Items.Add(New ListViewItem(New String() {Fields(6), IIf(Fields(10) = "100", "Finished", "Queued"), Fields(10)}))
        Next
    End Sub


    Private Sub ShowDSX()
        ' DriveLetter holds a drive root such as "E:\", so DriveLetter & "apps" gives "E:\apps".
        ' Every .nds file under it, in any subfolder, becomes one grid row.
        If DriveLetter <> Nothing Then
            If Directory.Exists(DriveLetter & "apps") Then
                DataGridView1.Rows.Clear()
                Dim DSXRomDir As New DirectoryInfo(DriveLetter & "apps")
                For Each foundFile As FileInfo In DSXRomDir.GetFiles("*.nds", SearchOption.AllDirectories)

                    Dim row(DataGridView1.ColumnCount) As Object

                    ROMReader = foundFile.OpenRead
                    Dim Header(510) As Byte
                    Dim Banner(2111) As Byte

                    ' Reads the 4-byte game code at 0xC into the shared GameCode array. That code
                    ' and the version are the key for the header and banner cache.
                    ROMReader.Position = &HC
                    ROMReader.Read(GameCode, 0, 4)
                    ROMReader.Position = &H1E
                    ' ReadByte returns an Integer, so & joins the two byte values as decimal text.
                    ' For example, bytes 0 and 3 give "03", which becomes 3, and bytes 1 and 2
                    ' give "12", which is 10 or more and so is divided by 10.
                    RomVersion = Convert.ToInt32(ROMReader.ReadByte & ROMReader.ReadByte)
                    If RomVersion >= 10 Then
                        RomVersion /= 10
                    End If
                    row(DataGridView1.Columns("colVersion").Index) = "1." & RomVersion

                    ' Only a game and version not yet in the cache has its header and banner read
                    ' from the file and stored with AppendDB. Otherwise both come from the cache,
                    ' and the file is never read past the version bytes.
                    If IsInDb(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion) = False Then
                        ROMReader.Position = &H0
                        ROMReader.Read(Header, 0, Header.Length)
                        ReDim BannerOffsetA(3)
                        For intI As Integer = 0 To 3
                            BannerOffsetA(intI) = Hex(Header(intI + &H68))
                            If BannerOffsetA(intI).Length = 1 Then
                                BannerOffsetA(intI) = "0" & BannerOffsetA(intI)
                            End If
                        Next
                        ' The four bytes at 0x68 are joined as two-digit hex in reverse order,
                        ' which reads them little-endian. For example, bytes 00 0A 01 00 give
                        ' "00010A00", so the banner starts at 0x10A00, which is 68096.
                        BannerOffset = Convert.ToInt64(BannerOffsetA(3) & BannerOffsetA(2) & BannerOffsetA(1) & BannerOffsetA(0), 16)
                        ROMReader.Position = BannerOffset
                        ROMReader.Read(Banner, 0, Banner.Length)
                        ROMReader.Close()
                        AppendDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion, Header, Banner)
                    Else
                        Header = GetHeaderDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion)
                        Banner = GetBannerDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion)
                    End If

                    ' The icon is 512 tile bytes at offset 32 of the banner and a 32-byte palette
                    ' at 544, which GetIcon turns into an image.
                    Array.Copy(Banner, 32, IconTile, 0, 512)
                    Array.Copy(Banner, 544, IconPalette, 0, 32)
                    GameIcon = GetIcon(IconTile, IconPalette)
                    row(DataGridView1.Columns("colGameIcon").Index) = GameIcon

                    Array.Copy(Banner, 832, TitleA, 0, 256)
                    ' The 256 title bytes at 832 are decoded as UTF-16. Null padding is removed
                    ' and CR becomes CRLF, so multi-line titles break inside the grid cell.
                    GameTitle = System.Text.Encoding.Unicode.GetString(TitleA).Replace(vbCr, vbCrLf).Replace(vbNullChar, "").Trim()
                    row(DataGridView1.Columns("colGameTitle").Index) = GameTitle

                    ' Takes the game code again from header bytes 12 to 15, so a cached header
                    ' gives the same code as the file.
                    Array.Copy(Header, 12, GameCode, 0, 4)
                    Dim strCode As String = System.Text.Encoding.ASCII.GetString(GameCode)
                    If strCode.Length = 4 Then
                        ' The fourth letter selects a region suffix. For example, "ABCE" becomes
                        ' "NTR-ABCE-USA". D and F both map to NOE, and X and Y both map to EUU. A
                        ' code without exactly 4 characters, or with an unlisted letter, stays as
                        ' read.
                        Select Case strCode.Chars(3)
                            Case "J"c
                                strCode = "NTR-" & strCode & "-JPN"
                            Case "E"c
                                strCode = "NTR-" & strCode & "-USA"
                            Case "P"c
                                strCode = "NTR-" & strCode & "-EUR"
                            Case "D"c
                                strCode = "NTR-" & strCode & "-NOE"
                            Case "F"c
                                strCode = "NTR-" & strCode & "-NOE"
                            Case "I"c
                                strCode = "NTR-" & strCode & "-ITA"
                            Case "S"c
                                strCode = "NTR-" & strCode & "-SPA"
                            Case "H"c
                                strCode = "NTR-" & strCode & "-HOL"
                            Case "K"c
                                strCode = "NTR-" & strCode & "-KOR"
                            Case "X"c, "Y"c
                                strCode = "NTR-" & strCode & "-EUU"
                        End Select
                    End If
                    row(DataGridView1.Columns("colGameCode").Index) = strCode

                    CardSize = Header(20)

                    row(DataGridView1.Columns("colFileName").Index) = foundFile.Name.Trim
                    ReDim TrimSizeA(3)
                    For intI As Integer = 0 To 3
                        TrimSizeA(intI) = Hex(Header(&H80 + intI))
                        If TrimSizeA(intI).Length = 1 Then
                            TrimSizeA(intI) = "0" & TrimSizeA(intI)
                        End If
                    Next
                    ' The trimmed size is the little-endian 32-bit value at header 0x80 plus 186.
                    ' For example, bytes 00 00 40 00 give 0x400000, so the trimmed size is 4194490
                    ' bytes.
                    TrimSize = Convert.ToInt64(TrimSizeA(3) & TrimSizeA(2) & TrimSizeA(1) & TrimSizeA(0), 16) + 186
                    ' On the cached branch, this is the only Close of the stream opened above.
                    ROMReader.Close()
                    ' The card size is 2^(header byte 20 + 20), divided by 1048576 and by 8. A
                    ' header byte of 7 gives 2^27 / 1048576 / 8 = 16.00MB.
                    row(DataGridView1.Columns(colSize.Name).Index) = "Trimmed: " & Format(TrimSize / 1048576, "###.00MB") & vbNewLine & _
                    "File: " & Format(foundFile.Length / 1048576, "###.00MB") & vbNewLine & _
                    "Card: " & Format(((2 ^ (Convert.ToInt32(CardSize) + 20)) / 1024 / 1024 / 8), "###.00MB")

                    ' Shows the folder relative to apps. For example, "E:\apps\Puzzle" becomes
                    ' "Puzzle". A file directly in apps keeps "E:\apps", because its DirectoryName
                    ' has no trailing backslash to match.
                    row(DataGridView1.Columns("colFolder").Index) = foundFile.DirectoryName.Replace(DriveLetter & "apps\", "")

                    row(DataGridView1.Columns("colZipRar").Index) = ""

                    ' The byte sizes go in colTrimSizeLong and colFileSizeLong. The status labels
                    ' add these up and the Size header sorts by them, because colSize only holds
                    ' display text.
                    row(DataGridView1.Columns("colTrimSizeLong").Index) = TrimSize
                    row(DataGridView1.Columns("colFileSizeLong").Index) = foundFile.Length
                    row(DataGridView1.Columns("colFullPath").Index) = foundFile.FullName
                    ' New rows start with no save profile, an N/A rating and no comment, the same
                    ' values the rating menu uses for Unrated.
                    row(DataGridView1.Columns(colSaveProfile.Name).Index) = "None"
                    row(DataGridView1.Columns(colRating.Name).Index) = "N/A"
                    row(DataGridView1.Columns(colComments.Name).Index) = ""
                    DataGridView1.Rows.Add(row)
                Next
            End If
        End If
    End Sub

    Private Sub cboDSX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDSX.SelectedIndexChanged

        If cboDSX.Items.Count > 0 Then
            Dim drive As DriveInfo
            ' DriveLetter is cleared first, so it stays Nothing when no drive's text matches the
            ' selected item.
            DriveLetter = Nothing
            For Each drive In My.Computer.FileSystem.Drives
                Try
                    ' This rebuilds the item prefix the same way RefreshDSX does, so the two
                    ' formats must match. A label "DSX" on E:\ gives "DSX (E:)". An empty label
                    ' gives " (" trimmed to "(", so the prefix is "(E:)". Drives that throw on
                    ' VolumeLabel are skipped.
                    If cboDSX.SelectedItem.ToString.StartsWith((drive.VolumeLabel & " (").Trim() & drive.Name.Replace("\", "") & ")") Then
                        DriveLetter = drive.Name
                    End If
                Catch

                End Try
            Next
        End If
        RefreshStatusBarLabels()
    End Sub

    Private Sub btnRefreshDSX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshDSX.Click
        RefreshDSX()
    End Sub

    Private Sub RefreshDSX()
        ' The old selection is restored by its position, not by its drive, because the item list
        ' is rebuilt from scratch.
        Dim SelectedIndex As Int32 = cboDSX.SelectedIndex
        Dim StoredIndex As Int32 = -1
        cboDSX.Items.Clear()
        For Each drive As DriveInfo In My.Computer.FileSystem.Drives
            Try
                ' A drive that is not ready throws on VolumeLabel or TotalFreeSpace, so the Catch
                ' leaves it out of the list.
                cboDSX.Items.Add((drive.VolumeLabel & " (").Trim() & drive.Name.Replace("\", "") & ") - " & Format(drive.TotalFreeSpace / 1048576, "##,###.00") & "MB free")
                ' A drive whose total size is exactly this many bytes is preferred over the
                ' earlier selection. If several match, the last one wins.
                If drive.TotalSize = 511434752 Then
                    StoredIndex = cboDSX.Items.Count - 1
                End If
            Catch

            End Try
        Next
        If cboDSX.Items.Count > 0 Then
            If StoredIndex <> -1 Then
                cboDSX.SelectedIndex = StoredIndex
            ElseIf SelectedIndex <> -1 Then
                cboDSX.SelectedIndex = SelectedIndex
            Else
                cboDSX.SelectedIndex = 0
            End If
        Else
            cboDSX.Enabled = False
        End If
    End Sub

    Private Sub btnCopyDSX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyDSX.Click
        ' The button text doubles as the copy state: it reads "Stop" while bwCopyDSX runs, and
        ' clicking it then asks the worker to cancel.
        If btnCopyDSX.Text = "Stop" Then
            bwCopyDSX.CancelAsync()
        Else
            RefreshStatusBarLabels()
            ' TotalNeeded comes from the RefreshStatusBarLabels call just above, and it is above 0
            ' only when the selection is bigger than the free space. Zero free space, or a
            ' DriveLetter that DriveInfo rejects, is reported as no connection. For example, 30 MB
            ' selected with 0 free shows "Cannot connect".
            If TotalNeeded > 0 Then

                Try
                    Dim ConnectionChecker As New DriveInfo(DriveLetter)
                    If ConnectionChecker.AvailableFreeSpace = 0 Then
                        MsgBox("Cannot connect to DS-X.")
                    Else
                        MsgBox("Insufficient disk space.")
                    End If
                Catch ex As Exception
                    MsgBox("Cannot connect to DS-X.")
                End Try
            Else
                ' A worker that is still busy, for example while it is still cancelling, makes the
                ' click do nothing.
                If bwCopyDSX.IsBusy Then
                Else
                    ' These controls are disabled so that the drive, the trim mode and the column
                    ' order cannot change while the copy runs.
                    btnDelete.Enabled = False
                    cboDSX.Enabled = False
                    btnRefreshDSX.Enabled = False
                    chkTrimonCopy.Enabled = False
                    bwCopyDSX.RunWorkerAsync()
                    btnCopyDSX.Text = "Stop"
                    DataGridView1.AllowUserToOrderColumns = False
                End If
            End If
        End If
    End Sub


    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        RefreshStatusBarLabels()
    End Sub

    Private Sub RefreshStatusBarLabels()
        ' Only visible selected rows count. Each one adds its trimmed or full byte size, depending
        ' on chkTrimonCopy, and an empty cell adds nothing.
        TotalSelected = 0
        Dim odrRow As DataGridViewRow
        For Each odrRow In DataGridView1.SelectedRows
            If odrRow.Visible = True Then
                If chkTrimonCopy.Checked = True Then
                    TotalSelected += odrRow.Cells("colTrimSizeLong").Value
                Else
                    TotalSelected += odrRow.Cells("colFileSizeLong").Value
                End If
            End If
        Next
        Try
            ' With no valid DriveLetter, DriveInfo throws, and the free space then counts as 0.
            TotalAvailable = New DriveInfo(DriveLetter).AvailableFreeSpace
        Catch
            TotalAvailable = 0
        End Try

        TotalNeeded = 0
        If TotalSelected > TotalAvailable Then
            TotalNeeded = TotalSelected - TotalAvailable
        End If
        ' Sizes above 1048576 bytes show in MB and smaller ones in KB. For example, 1572864 bytes
        ' shows "1.50 MB", and 524288 shows "512.00 KB".
        If TotalSelected > 1048576 Then
            tslSelected.Text = Format(TotalSelected / 1048576, "##0.00") & " MB Selected"
        Else
            tslSelected.Text = Format(TotalSelected / 1024, "##0.00") & " KB Selected"
        End If

        If TotalAvailable > 1048576 Then
            tslAvailable.Text = Format(TotalAvailable / 1048576, "##0.00") & " MB Availble"
        Else
            tslAvailable.Text = Format(TotalAvailable / 1024, "##0.00") & " KB Available"
        End If

        If TotalNeeded > 1048576 Then
            tslNeeded.Text = Format(TotalNeeded / 1048576, "##0.00") & " MB Needed"
        Else
            tslNeeded.Text = Format(TotalNeeded / 1024, "##0.00") & " KB Needed"
        End If

    End Sub

    Private Sub chkTrimonCopy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTrimonCopy.CheckedChanged
        RefreshStatusBarLabels()
    End Sub

#End Region


    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim MsgAnswer As MsgBoxResult = MsgBox("Are you sure you would like to delete from the DS-X?", MsgBoxStyle.YesNo, "Confirmation required")
        If MsgAnswer = MsgBoxResult.Yes Then
            ' A Yes answer rebuilds the drive list through RefreshDSX, and a No answer leaves
            ' everything unchanged.
            RefreshDSX()
        End If
        Exit Sub
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    Private Sub QuitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub FileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToolStripMenuItem.Click
        ' The save item is enabled or disabled from DisplayedLibrary each time the File menu is
        ' clicked.
        SaveDataBaseToolStripMenuItem.Enabled = DisplayedLibrary
    End Sub

#Region "Columns"

    ''' <summary>
    ''' The column menu lists the first 12 columns in the grid's own order, so item i stands for
    ''' column i.
    ''' </summary>
    Private Sub ColumnchkboxRefresh()
        For intI As Integer = 0 To 11
            ' The first 12 menu items must be ToolStripMenuItems in column order, because each one
            ' is cast and matched to the column with the same index.
            CType(ctxtmnuROMListCol.Items(intI), ToolStripMenuItem).Checked = DataGridView1.Columns(intI).Visible
        Next
    End Sub

    Private Sub ctxtmnuROMListCol_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxtmnuROMListCol.Opening
        ColumnchkboxRefresh()
    End Sub

    Private Sub GameIconToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GameIconToolStripMenuItem.Click, _
        GameTitleToolStripMenuItem.Click, VersionToolStripMenuItem.Click, SizeToolStripMenuItem.Click, GameCodeToolStripMenuItem.Click, _
        FileNameToolStripMenuItem.Click, FolderToolStripMenuItem.Click, ZIPRARToolStripMenuItem.Click, FullPathToolStripMenuItem.Click, _
        SaveProfileToolStripMenuItem2.Click, RatingToolStripMenuItem.Click, CommentsToolStripMenuItem.Click
        ' CheckOnClick has already turned the check over when Click comes.
        DataGridView1.Columns(ctxtmnuROMListCol.Items.IndexOf(sender)).Visible = sender.Checked
    End Sub

    Private Sub DataGridView1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        ' A mouse click comes with MouseEventArgs.
        Dim Mouse As MouseEventArgs = e
        Dim Hit As DataGridView.HitTestInfo = DataGridView1.HitTest(Mouse.X, Mouse.Y)
        If Hit.Type = DataGridViewHitTestType.ColumnHeader Then
            If Mouse.Button = MouseButtons.Right Then
                ctxtmnuROMListCol.Show(DataGridView1, Mouse.Location)
            ElseIf Hit.ColumnIndex = colSize.Index Then
                DataGridView1.Sort(colFileSizeLong, IIf(colSizeAsc, ListSortDirection.Ascending, ListSortDirection.Descending))
                colSizeAsc = Not colSizeAsc
            End If
        ElseIf Hit.Type = DataGridViewHitTestType.Cell AndAlso Mouse.Button = MouseButtons.Right Then
            ' Right-clicking an unselected row makes it the only selection, so the cell menu acts
            ' on that row. A right-click inside an existing multi-row selection keeps the whole
            ' selection.
            If Not DataGridView1.Rows(Hit.RowIndex).Selected Then
                DataGridView1.ClearSelection()
                DataGridView1.Rows(Hit.RowIndex).Selected = True
            End If
            ctxtmnuROMListCell.Show(DataGridView1, Mouse.Location)
        End If
        ' The selection may have changed, so the size labels are recounted after every click.
        RefreshStatusBarLabels()
    End Sub

#End Region

#Region "Rating and Save Profile"

    ''' <summary>
    ''' The rating an item stands for, as its text shows; Unrated is stored as N/A.
    ''' </summary>
    Private Function ItemRating(ByVal Item As ToolStripItem) As String
        Return IIf(Item Is UnratedToolStripMenuItem, "N/A", Item.Text)
    End Function

    Private Sub Stars5ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Stars5ToolStripMenuItem.Click, _
        Stars4ToolStripMenuItem.Click, Stars3ToolStripMenuItem.Click, Stars2ToolStripMenuItem.Click, Stars1ToolStripMenuItem.Click, _
        Stars0ToolStripMenuItem.Click, UnratedToolStripMenuItem.Click
        For Each odrRow As DataGridViewRow In DataGridView1.SelectedRows
            ' The rating goes in the grid cell and, when the row has a library entry, in MyLibrary
            ' too. Rows not in the library only change on screen.
            odrRow.Cells(colRating.Index).Value = ItemRating(sender)
            Dim Game As Integer = LibraryIndex(odrRow)
            If Game <> -1 Then MyLibrary(colRating.Index, Game) = ItemRating(sender)
        Next
    End Sub

    Private Sub RatingMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RatingMenuItem1.Click
        For Each Item As ToolStripItem In RatingMenuItem1.DropDownItems
            If TypeOf Item Is ToolStripMenuItem Then
                ' Only the item whose rating equals the first selected row's rating gets a check
                ' mark. Separators and other non-menu items are skipped.
                CType(Item, ToolStripMenuItem).Checked = ItemRating(Item) = DataGridView1.SelectedRows(0).Cells(colRating.Index).Value
            End If
        Next
    End Sub

    Private Sub ctxtmnuSaveProfile_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxtmnuSaveProfile.Opening
        ' The loop casts every item, so this menu may only hold ToolStripMenuItems. The item whose
        ' text equals the profile of the first selected row is checked.
        For Each Item As ToolStripMenuItem In ctxtmnuSaveProfile.Items
            Item.Checked = Item.Text = DataGridView1.SelectedRows(0).Cells(colSaveProfile.Index).Value
        Next
    End Sub

#End Region

#Region "My Library"

    ''' <summary>
    ''' MyLibrary holds one game a column: MyLibrary(column index, game), the icon as PNG in
    ''' Base64. Override Database saves it here.
    ''' </summary>
    Private ReadOnly LibraryFile As String = Path.Combine("Cache", "MyLibrary.bin")

    ''' <summary>
    ''' Reads the saved library the first time it is needed after a start.
    ''' </summary>
    Private Sub LoadLibrary()
        ' Loading happens at most once, because a loaded or newly made array is never Nothing
        ' again.
        If MyLibrary Is Nothing Then
            If File.Exists(LibraryFile) Then
                Using Saved As FileStream = File.OpenRead(LibraryFile)
                    MyLibrary = New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(Saved)
                End Using
            Else
                ' A second dimension with upper bound -1 holds zero games, so GetLength(1) is 0
                ' and the scan in LibraryIndex runs no times.
                ReDim MyLibrary(DataGridView1.ColumnCount - 1, -1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The library entry of a grid row, found by its full path and file name; -1 when it has none.
    ''' </summary>
    Private Function LibraryIndex(ByVal odrRow As DataGridViewRow) As Integer
        LoadLibrary()
        ' This is a linear scan, and an entry matches only when both its full path and its file
        ' name equal the row's. Joining with "" makes empty cells equal to empty entries.
        For Game As Integer = 0 To MyLibrary.GetUpperBound(1)
            If MyLibrary(colFullPath.Index, Game) = "" & odrRow.Cells(colFullPath.Index).Value AndAlso _
                MyLibrary(colFileName.Index, Game) = "" & odrRow.Cells(colFileName.Index).Value Then Return Game
        Next
        Return -1
    End Function

    Private Sub AddToMyLibraryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToMyLibraryToolStripMenuItem.Click
        For Each odrRow As DataGridViewRow In DataGridView1.SelectedRows
            If LibraryIndex(odrRow) = -1 Then
                ' The new game's index is the current game count. ReDim Preserve can only grow the
                ' last dimension, so the loaded array's first dimension must still equal the
                ' grid's column count.
                Dim Game As Integer = MyLibrary.GetLength(1)
                ReDim Preserve MyLibrary(DataGridView1.ColumnCount - 1, Game)
                ' Every column from index 1 up is copied as text, and column 0 is not copied by
                ' this loop.
                For intI As Integer = 1 To DataGridView1.ColumnCount - 1
                    MyLibrary(intI, Game) = "" & odrRow.Cells(intI).Value
                Next
                ' A cell that holds no Image leaves the icon entry as Nothing.
                If TypeOf odrRow.Cells(colGameIcon.Index).Value Is Image Then
                    Using Png As New MemoryStream
                        CType(odrRow.Cells(colGameIcon.Index).Value, Image).Save(Png, Imaging.ImageFormat.Png)
                        MyLibrary(colGameIcon.Index, Game) = Convert.ToBase64String(Png.ToArray)
                    End Using
                End If
            End If
        Next
    End Sub

    Private Sub SaveDataBaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveDataBaseToolStripMenuItem.Click
        ' Loading first means a save before any library use writes the existing file, or an empty
        ' array, rather than Nothing. File.Create replaces the old file.
        LoadLibrary()
        Using Saved As FileStream = File.Create(LibraryFile)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(Saved, MyLibrary)
        End Using
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' The new node goes under the nodeCustom child of nodeMyLib, and both are found by key. It
        ' is then scrolled into view and opened for renaming.
        Dim NewNode As TreeNode = TreeView1.Nodes("nodeMyLib").Nodes("nodeCustom").Nodes.Add("New Node")
        NewNode.EnsureVisible()
        NewNode.BeginEdit()
    End Sub

#End Region

End Class
