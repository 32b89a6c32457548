' Scans a ROM folder for .nds, .zip and .rar files on the bwRefreshROMs worker and sends one grid
' row per game found. For each game it reads the 511-byte header and the banner, then sends the
' row to the UI thread through ReportProgress: tag 0 carries a percentage, tag 1 carries status
' text, tag 2 carries a finished row and 100 ends the scan. Loose files and ZIP entries are looked
' up with IsInDb first, and new header and banner bytes are stored with AppendDB, while RAR
' entries are always decompressed through the unrar callback. Form fields such as GameCode,
' RomVersion, IconTile, IconPalette, TitleA, TrimSize, CardSize and ROMReader are reused as
' scratch for every game, so each game's steps have to run in the order written. Selecting a tree
' node stops any running bwTreeViewSelect, clears the grid and starts it again, and that worker
' filters MyLibrary rows for the node.
Imports System.IO
Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs on the worker thread. It builds one Object array per game, indexed by grid column
    ''' index, and hands it to ProgressChanged, which adds it as a row; the grid itself is never
    ''' touched here.
    ''' </summary>
    Private Sub bwRefreshROMs_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwRefreshROMs.DoWork
        ' mainDir is later cut out of each file's DirectoryName, so the grid shows folders
        ' relative to the chosen root.
        Dim mainDir As String = txtROMPath.Text
        Dim rarFile As RAREntry
        Dim rarFoundFile As RAREntry
        Dim rarEntry As RAREntry
        Dim zipStream As ZipInputStream
        Dim zipEntry As ZipEntry

        Dim zipBytesRead As Integer
        Dim zipBuffer(), zipRarHeader(), zipRarBanner() As Byte
        Dim zipStreamPos As Long

        Dim bannerBuffer, headerBuffer As Byte()
        Dim rarHeaderBytes, rarBannerBytes As Byte()
        Dim ndsData(), zipData(), rarRowData() As Object

        Dim rarHeadData As RARHeaderDataEx
        Dim rarArchiveData As RAROpenArchiveDataEx

        Dim rarEntries As Collection

        Dim rarStatus As Integer
        Dim rarProcessResult As Integer
        Dim rarEntryHandle As IntPtr
        Dim rarDelegateCallBack As RARCallBack

        Dim totalCount As Integer = 0


        ' Without this, a path typed as "C:\ROMs\" would not be cut out of DirectoryName
        ' "C:\ROMs\Sub", and colFolder would show the full path instead of "\Sub".
        If mainDir.EndsWith("\") Then
            mainDir = mainDir.Substring(0, mainDir.Length - 1)
        End If

        ' Tag 1 means status text, which ProgressChanged puts in StatusLabel.
        bwRefreshROMs.ReportProgress(1, "Loading list of files...")

        Dim romDir As New IO.DirectoryInfo(mainDir)
        ' With a three-letter extension in the pattern, GetFiles also returns files whose
        ' extension only starts with it, such as .ndsx; such files are counted below but match
        ' none of the branches in the loop.
        Dim ndsFiles() As IO.FileInfo = romDir.GetFiles("*.nds", IIf(chkSubFolders.Checked, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        Dim zipFiles() As IO.FileInfo = romDir.GetFiles("*.zip", IIf(chkSubFolders.Checked, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        Dim rarFiles() As IO.FileInfo = romDir.GetFiles("*.rar", IIf(chkSubFolders.Checked, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        ' fileLength is the denominator for the overall percentage; when it is zero, fileList gets
        ' no elements and the loop below does not run.
        Dim fileLength As Integer = ndsFiles.Length + zipFiles.Length + rarFiles.Length
        ' A VB array bound is the upper index, so fileLength - 1 gives exactly fileLength slots.
        Dim fileList(fileLength - 1) As FileInfo

        ' All loose ROMs come first, then all ZIPs, then all RARs, so rows arrive grouped by file
        ' type rather than by folder.
        ndsFiles.CopyTo(fileList, 0)
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        zipFiles.CopyTo(fileList, ndsFiles.Length)
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        rarFiles.CopyTo(fileList, ndsFiles.Length + zipFiles.Length)
        If bwRefreshROMs.CancellationPending Then
            Exit Sub
        End If

        ' Each cancellation exit closes ROMReader inside an empty Try, because it may never have
        ' been opened or may already be closed.
        For Each fileObject As FileInfo In fileList
            If bwRefreshROMs.CancellationPending Then
                Try
                    ROMReader.Close()
                Catch
                End Try
                Exit Sub
            Else
                ' The count rises before the percentage is sent, so the third of twelve files
                ' reports 25.
                totalCount += 1
                If fileObject IsNot Nothing Then
                    ' The percentage goes out as a Double in UserState with tag 0; ProgressChanged
                    ' converts it with CInt.
                    bwRefreshROMs.ReportProgress(0, (totalCount / fileLength) * 100)
                    bwRefreshROMs.ReportProgress(1, "Checking file: " & fileObject.Name & "...")
                    If fileObject.Extension.ToLower = ".nds" Then
                        If bwRefreshROMs.CancellationPending Then
                            Try
                                ROMReader.Close()
                            Catch
                            End Try
                            Exit Sub
                        End If

                        ' A fresh array per game is needed because ReportProgress posts the row to
                        ' the UI thread asynchronously, and reusing one array could change a row
                        ' before it is added.
                        ReDim ndsData(DataGridView1.ColumnCount)

                        ' ROMReader is a form field, which is why the cancellation paths can close
                        ' it from anywhere in the loop.
                        ROMReader = fileObject.OpenRead

                        ' Index bounds 510 and 2111 give a 511-byte header buffer and a 2112-byte
                        ' banner buffer.
                        ReDim headerBuffer(510)
                        ReDim bannerBuffer(2111)

                        ' The four bytes at offset 12 are the game code, which together with the
                        ' version is the database key.
                        ROMReader.Position = 12
                        ROMReader.Read(GameCode, 0, 4)

                        ROMReader.Position = 30
                        ' The two bytes are joined as decimal text, not added, and VB evaluates
                        ' the left ReadByte first, so byte 30 = 0 and byte 31 = 2 give "02",
                        ' RomVersion 2, shown as "1.2".
                        RomVersion = Convert.ToInt32(ROMReader.ReadByte & ROMReader.ReadByte)
                        ' Joined values at or above 10 are divided by 10 before display.
                        If RomVersion >= 10 Then RomVersion = RomVersion / 10
                        ndsData(DataGridView1.Columns("colVersion").Index) = "1." & RomVersion

                        ' Known games are served from the database, so only the first scan of a
                        ' game reads its banner from disk.
                        If Not IsInDb(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion) Then
                            ROMReader.Position = 0
                            ROMReader.Read(headerBuffer, 0, headerBuffer.Length)

                            ' Bytes 104 to 107 hold the banner offset, least significant byte
                            ' first; each byte becomes two hex digits and they are joined most
                            ' significant first.
                            ReDim BannerOffsetA(3)
                            For i As Integer = 0 To 3
                                BannerOffsetA(i) = Hex(headerBuffer(i + 104))
                                ' Hex(5) is "5", so without the pad the joined digits would shift
                                ' and give a wrong offset.
                                If BannerOffsetA(i).Length = 1 Then BannerOffsetA(i) = "0" & BannerOffsetA(i)
                            Next
                            ' For example, bytes 00 98 3E 00 join as "003E9800", which parses to
                            ' 4102144.
                            BannerOffset = Convert.ToInt64(BannerOffsetA(3) & BannerOffsetA(2) & BannerOffsetA(1) & BannerOffsetA(0), 16)

                            ' The stream is moved to the banner, which can lie anywhere in the
                            ' file.
                            ROMReader.Position = BannerOffset
                            ROMReader.Read(bannerBuffer, 0, bannerBuffer.Length)

                            ' This Close covers the new-game branch only; in the database branch
                            ' the file stays open until the Close after the trim size.
                            ROMReader.Close()

                            ' Stores both buffers so the next scan takes the Else branch for this
                            ' code and version.
                            AppendDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion, headerBuffer, bannerBuffer)
                        Else
                            ' Both buffers are replaced by stored copies, and the rest of this
                            ' branch reads only from them.
                            headerBuffer = GetHeaderDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion)
                            bannerBuffer = GetBannerDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion)
                        End If


                        ' Banner layout as used here: a 512-byte icon tile block at 32 and a
                        ' 32-byte palette at 544, which GetIcon turns into the image for
                        ' colGameIcon.
                        Array.Copy(bannerBuffer, 32, IconTile, 0, 512)
                        Array.Copy(bannerBuffer, 544, IconPalette, 0, 32)
                        GameIcon = GetIcon(IconTile, IconPalette)
                        ndsData(DataGridView1.Columns("colGameIcon").Index) = GameIcon

                        ' The title is 256 bytes of UTF-16, that is 128 characters; CR becomes
                        ' CRLF so line breaks show in the grid, and null padding is removed.
                        Array.Copy(bannerBuffer, 832, TitleA, 0, 256)
                        GameTitle = System.Text.Encoding.Unicode.GetString(TitleA).Replace(vbCr, vbCrLf).Replace(vbNullChar, "").Trim
                        ndsData(DataGridView1.Columns("colGameTitle").Index) = GameTitle

                        ' The code is taken again from headerBuffer so the displayed code comes
                        ' from the same header as the trim and card sizes.
                        Array.Copy(headerBuffer, 12, GameCode, 0, 4)

                        Dim strCode As String = System.Text.Encoding.ASCII.GetString(GameCode)

                        ' The fourth letter picks the region suffix, so "ABCE" becomes
                        ' "NTR-ABCE-USA"; a letter not listed leaves the plain four-character
                        ' code, which the By Region filter then never matches.
                        If strCode.Length = 4 Then
                            Select Case strCode.Chars(3)
                                Case "J"
                                    strCode = "NTR-" & strCode & "-JPN"
                                Case "E"
                                    strCode = "NTR-" & strCode & "-USA"
                                Case "P"
                                    strCode = "NTR-" & strCode & "-EUR"
                                Case "D"
                                    strCode = "NTR-" & strCode & "-NOE"
                                Case "F"
                                    strCode = "NTR-" & strCode & "-NOE"
                                Case "I"
                                    strCode = "NTR-" & strCode & "-ITA"
                                Case "S"
                                    strCode = "NTR-" & strCode & "-SPA"
                                Case "H"
                                    strCode = "NTR-" & strCode & "-HOL"
                                Case "K"
                                    strCode = "NTR-" & strCode & "-KOR"
                                Case "X"
                                    strCode = "NTR-" & strCode & "-EUU"
                                Case "Y"
                                    strCode = "NTR-" & strCode & "-EUU"
                            End Select
                        End If
                        ndsData(DataGridView1.Columns("colGameCode").Index) = strCode
                        ' Header byte 20 sets the card size below: a value of 7 gives 2^27 /
                        ' 8388608 = 16, shown as "Card: 16.00MB".
                        CardSize = headerBuffer(20)
                        ndsData(DataGridView1.Columns("colFileName").Index) = fileObject.Name

                        ' Bytes 128 to 131 are assembled the same way as the banner offset, and
                        ' 186 is then added.
                        ReDim TrimSizeA(3)
                        For i As Integer = 0 To 3
                            TrimSizeA(i) = Hex(headerBuffer(128 + i))
                            If TrimSizeA(i).Length = 1 Then TrimSizeA(i) = "0" & TrimSizeA(i)
                        Next
                        ' For example, bytes 00 00 40 00 give 4194304, plus 186 gives 4194490,
                        ' shown as "Trimmed: 4.00MB".
                        TrimSize = Convert.ToInt64(TrimSizeA(3) & TrimSizeA(2) & TrimSizeA(1) & TrimSizeA(0), 16) + 186
                        ROMReader.Close()

                        ' "###.00MB" has no required integer digit, so sizes under 1 MB show as
                        ' ".50MB". The card size is 2 raised to CardSize + 20, divided by 8388608
                        ' (8 × 1048576).
                        ndsData(DataGridView1.Columns(colSize.Name).Index) = "Trimmed: " & Format(TrimSize / 1048576.0, "###.00MB") &
                            vbNewLine & "File: " & Format(fileObject.Length / 1048576.0, "###.00MB") &
                            vbNewLine & "Card: " & Format((2 ^ (Convert.ToInt32(CardSize) + 20)) / 8388608.0, "###.00MB")

                        ' For a file in "C:\ROMs\Sub" with root "C:\ROMs" this gives "\Sub"; a
                        ' file directly in the root gives "".
                        ndsData(DataGridView1.Columns("colFolder").Index) = fileObject.DirectoryName.Replace(mainDir, "")
                        ' An empty colZipRar marks a loose file; archive rows put the archive's
                        ' name here.
                        ndsData(DataGridView1.Columns("colZipRar").Index) = ""
                        ' The Long columns keep raw byte counts, so sorting does not depend on the
                        ' formatted size text.
                        ndsData(DataGridView1.Columns("colTrimSizeLong").Index) = TrimSize
                        ndsData(DataGridView1.Columns("colFileSizeLong").Index) = fileObject.Length
                        ndsData(DataGridView1.Columns("colFullPath").Index) = fileObject.FullName

                        ' These defaults match what the tree filters test for, such as "N/A" for
                        ' the unrated node.
                        ndsData(DataGridView1.Columns(colSaveProfile.Name).Index) = "None"
                        ndsData(DataGridView1.Columns(colRating.Name).Index) = "N/A"
                        ndsData(DataGridView1.Columns(colComments.Name).Index) = ""

                        ' This is the last check before the row is sent, so a cancelled scan does
                        ' not add a row for the file it stopped on.
                        If bwRefreshROMs.CancellationPending Then
                            Try
                                ROMReader.Close()
                            Catch
                            End Try
                            Exit Sub
                        Else
                            ' Tag 2 hands the finished row to ProgressChanged, which adds it to
                            ' DataGridView1.
                            bwRefreshROMs.ReportProgress(2, ndsData)
                        End If

                    ElseIf fileObject.Extension.ToLower = ".zip" Then
                        If bwRefreshROMs.CancellationPending Then
                            Try
                                ROMReader.Close()
                            Catch
                            End Try
                            Exit Sub
                        End If

                        ' ZipInputStream reads entries one after another and only forward, so each
                        ' entry's header and banner have to be read in file order.
                        zipStream = New ZipInputStream(fileObject.OpenRead())
                        Try
                            ' A file that fails on its first entry is treated as an archive with
                            ' no entries, and no row is sent for it.
                            zipEntry = zipStream.GetNextEntry()
                        Catch ex As Exception
                            zipEntry = Nothing
                        End Try

                        Do Until zipEntry Is Nothing
                            Try
                                ' Entries whose Size is not above zero, and entries not ending in
                                ' .nds, are passed over by GetNextEntry below.
                                If zipEntry.Size > 0 AndAlso zipEntry.Name.ToLower.EndsWith(".nds") Then
                                    ReDim zipData(DataGridView1.ColumnCount)

                                    ' Each read asks for 511 bytes, but a decompressing stream may
                                    ' return fewer, so the header is filled across as many reads
                                    ' as needed.
                                    zipBytesRead = 511
                                    ReDim zipBuffer(510)

                                    ReDim zipRarHeader(510)
                                    ' zipStreamPos counts every byte read from the entry,
                                    ' including bytes past the header that are not copied, so it
                                    ' always matches the real position in the entry.
                                    zipStreamPos = 0
                                    Do Until zipStreamPos >= zipRarHeader.Length
                                        zipBytesRead = zipStream.Read(zipBuffer, 0, zipBuffer.Length)
                                        If zipBytesRead <= 0 Then
                                            Exit Do
                                        Else
                                            Array.Copy(zipBuffer, 0, zipRarHeader, zipStreamPos, IIf(zipRarHeader.Length > zipStreamPos + zipBytesRead, zipBytesRead, zipRarHeader.Length - zipStreamPos))
                                            ' If a later read returns more than the header still
                                            ' needs, only the missing part is copied and the rest
                                            ' are dropped; for example, reads of 300 and 511 copy
                                            ' 300 and 211 and leave the position at 811.
                                            zipStreamPos = zipStreamPos + zipBytesRead
                                            bwRefreshROMs.ReportProgress(0, (zipStreamPos / 511 * 100))
                                            bwRefreshROMs.ReportProgress(1, "Reading ZIP file: " & fileObject.Name & "...")
                                        End If
                                    Loop

                                    ' Code and version come from the header just read and follow
                                    ' the same rules as for loose files.
                                    Array.Copy(zipRarHeader, 12, GameCode, 0, 4)
                                    RomVersion = Convert.ToInt32(zipRarHeader(30) & zipRarHeader(31))
                                    If RomVersion >= 10 Then RomVersion = RomVersion / 10
                                    zipData(DataGridView1.Columns("colVersion").Index) = "1." & RomVersion

                                    ReDim zipRarBanner(2112)
                                    ' In the known-game branch only the banner comes from the
                                    ' database; the header used below is still the one read from
                                    ' the entry.
                                    If Not IsInDb(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion) Then
                                        ReDim BannerOffsetA(3)
                                        For i As Integer = 0 To 3
                                            BannerOffsetA(i) = Hex(zipRarHeader(104 + i))
                                            If BannerOffsetA(i).Length = 1 Then BannerOffsetA(i) = "0" & BannerOffsetA(i)
                                        Next
                                        BannerOffset = Convert.ToInt64(BannerOffsetA(3) & BannerOffsetA(2) & BannerOffsetA(1) & BannerOffsetA(0), 16)

                                        ' zipTemp is only 1 KB, so skipping to a banner several
                                        ' megabytes in does not need a buffer of that size.
                                        Dim zipTemp(1023) As Byte
                                        Dim zipTempByteRead As Integer = 0

                                        ' A ZipInputStream only reads forward, so the bytes
                                        ' between the header and the banner are read and dropped
                                        ' in 1 KB chunks. zipTemp keeps the last chunk for the
                                        ' copy below. An entry that ends before the banner stops
                                        ' the skip, and the copy below then fails this archive.
                                        Do Until zipStreamPos >= BannerOffset
                                            zipTempByteRead = zipStream.Read(zipTemp, 0, zipTemp.Length)
                                            If zipTempByteRead > 0 Then
                                                zipStreamPos = zipStreamPos + zipTempByteRead
                                            Else
                                                Exit Do
                                            End If
                                        Loop

                                        ReDim zipBuffer(1023)
                                        ' The last chunk covers positions pos - read to pos, so
                                        ' its final pos - BannerOffset bytes are the start of the
                                        ' banner. For example, with offset 4102144 and the header
                                        ' read in one go, 4006 chunks of 1024 end at 4102655, so
                                        ' 511 banner bytes are copied from index 513.
                                        Array.Copy(zipTemp, zipTempByteRead - (zipStreamPos - BannerOffset), zipRarBanner, 0, zipStreamPos - BannerOffset)

                                        ' The banner is filled from where the tail copy stopped,
                                        ' with each copy cut so nothing is written past the
                                        ' buffer's end.
                                        Do Until zipStreamPos >= (BannerOffset + zipRarBanner.Length)
                                            zipBytesRead = zipStream.Read(zipBuffer, 0, zipBuffer.Length)
                                            If zipBytesRead <= 0 Then
                                                Exit Do
                                            Else
                                                Array.Copy(zipBuffer, 0, zipRarBanner, zipStreamPos - BannerOffset, IIf(zipRarBanner.Length > zipStreamPos - BannerOffset + zipBytesRead, zipBytesRead, zipRarBanner.Length - (zipStreamPos - BannerOffset)))
                                                zipStreamPos = zipStreamPos + zipBytesRead
                                                bwRefreshROMs.ReportProgress(0, (zipStreamPos / (BannerOffset + 2112) * 100))
                                                bwRefreshROMs.ReportProgress(1, "Reading ZIP file: " & fileObject.Name & "...")
                                            End If
                                        Loop

                                        ' Stores the header and banner so later scans take the
                                        ' database branch for this code and version.
                                        AppendDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion, zipRarHeader, zipRarBanner)

                                    Else
                                        ' The stream is not read past the header here;
                                        ' GetNextEntry below moves on regardless.
                                        zipRarBanner = GetBannerDB(System.Text.Encoding.ASCII.GetString(GameCode), RomVersion)
                                    End If

                                    Array.Copy(zipRarBanner, 32, IconTile, 0, 512)
                                    Array.Copy(zipRarBanner, 544, IconPalette, 0, 32)
                                    GameIcon = GetIcon(IconTile, IconPalette)
                                    zipData(DataGridView1.Columns("colGameIcon").Index) = GameIcon

                                    Array.Copy(zipRarBanner, 832, TitleA, 0, 256)
                                    GameTitle = System.Text.Encoding.Unicode.GetString(TitleA).Replace(vbCr, vbCrLf).Replace(vbNullChar, "").Trim
                                    zipData(DataGridView1.Columns("colGameTitle").Index) = GameTitle

                                    Array.Copy(zipRarHeader, 12, GameCode, 0, 4)

                                    Dim strCode As String = System.Text.Encoding.ASCII.GetString(GameCode)

                                    If strCode.Length = 4 Then
                                        Select Case strCode.Chars(3)
                                            Case "J"
                                                strCode = "NTR-" & strCode & "-JPN"
                                            Case "E"
                                                strCode = "NTR-" & strCode & "-USA"
                                            Case "P"
                                                strCode = "NTR-" & strCode & "-EUR"
                                            Case "D"
                                                strCode = "NTR-" & strCode & "-NOE"
                                            Case "F"
                                                strCode = "NTR-" & strCode & "-NOE"
                                            Case "I"
                                                strCode = "NTR-" & strCode & "-ITA"
                                            Case "S"
                                                strCode = "NTR-" & strCode & "-SPA"
                                            Case "H"
                                                strCode = "NTR-" & strCode & "-HOL"
                                            Case "K"
                                                strCode = "NTR-" & strCode & "-KOR"
                                            Case "X"
                                                strCode = "NTR-" & strCode & "-EUU"
                                            Case "Y"
                                                strCode = "NTR-" & strCode & "-EUU"
                                        End Select
                                    End If
                                    zipData(DataGridView1.Columns("colGameCode").Index) = strCode
                                    CardSize = zipRarHeader(20)
                                    ' The entry name is used as the file name and may include a
                                    ' folder path inside the archive.
                                    zipData(DataGridView1.Columns("colFileName").Index) = zipEntry.Name

                                    ReDim TrimSizeA(3)
                                    For i As Integer = 0 To 3
                                        TrimSizeA(i) = Hex(zipRarHeader(128 + i))
                                        If TrimSizeA(i).Length = 1 Then TrimSizeA(i) = "0" & TrimSizeA(i)
                                    Next
                                    TrimSize = Convert.ToInt64(TrimSizeA(3) & TrimSizeA(2) & TrimSizeA(1) & TrimSizeA(0), 16) + 186

                                    zipData(DataGridView1.Columns(colSize.Name).Index) = "Trimmed: " & Format(TrimSize / 1048576.0, "###.00MB") &
                                    vbNewLine & "File: " & Format(zipEntry.Size / 1048576.0, "###.00MB") &
                                    vbNewLine & "Card: " & Format((2 ^ (Convert.ToInt32(CardSize) + 20)) / 8388608.0, "###.00MB")

                                    zipData(DataGridView1.Columns("colFolder").Index) = fileObject.DirectoryName.Replace(mainDir, "")
                                    ' For archive rows colZipRar holds the archive's name, and
                                    ' colFullPath holds the archive's path, not a path to the ROM.
                                    zipData(DataGridView1.Columns("colZipRar").Index) = fileObject.Name
                                    zipData(DataGridView1.Columns("colTrimSizeLong").Index) = TrimSize
                                    ' The entry's uncompressed size goes in the File line and the
                                    ' Long column.
                                    zipData(DataGridView1.Columns("colFileSizeLong").Index) = zipEntry.Size
                                    zipData(DataGridView1.Columns("colFullPath").Index) = fileObject.FullName

                                    zipData(DataGridView1.Columns(colSaveProfile.Name).Index) = "None"
                                    zipData(DataGridView1.Columns(colRating.Name).Index) = "N/A"
                                    zipData(DataGridView1.Columns(colComments.Name).Index) = ""

                                    If bwRefreshROMs.CancellationPending Then
                                        Try
                                            zipStream.Close()
                                        Catch
                                        End Try
                                        Exit Sub
                                    Else
                                        bwRefreshROMs.ReportProgress(2, zipData)
                                    End If
                                End If
                                ' A failure while reading or advancing ends the walk for this
                                ' archive, but rows already sent for earlier entries stay in the
                                ' grid.
                                zipEntry = zipStream.GetNextEntry()
                            Catch ex As Exception
                                Exit Do
                            End Try

                            If bwRefreshROMs.CancellationPending Then
                                Try
                                    ROMReader.Close()
                                Catch
                                End Try
                                Try
                                    zipStream.Close()
                                Catch
                                End Try
                                Exit Sub
                            End If
                        Loop
                        ' Closing the ZipInputStream also closes the FileStream opened for it.
                        zipStream.Close()
                        If bwRefreshROMs.CancellationPending Then
                            Try
                                ROMReader.Close()
                            Catch
                            End Try
                            Exit Sub
                        End If
                    ElseIf fileObject.Extension.ToLower = ".rar" Then

                        ' When RARGetDllVersion returns -1, each RAR file is skipped, though it
                        ' was already counted for the progress bar.
                        If RARGetDllVersion() = -1 Then
                            Continue For
                        End If

                        ' Listing fills the header fields and the 16384-character comment buffer;
                        ' the same structure is reused below to reopen the archive.
                        rarArchiveData = New RAROpenArchiveDataEx()
                        rarArchiveData.CmtBuf = Space(16384)
                        rarArchiveData.CmtBufSize = 16384
                        rarArchiveData.ArcName = fileObject.FullName
                        ' The archive is opened for listing here, and for extraction below.
                        rarArchiveData.OpenMode = FileOpenMode.RARModeFileList

                        ' A nonzero OpenResult skips the archive without sending any row.
                        rarEntryHandle = RAROpenArchiveEx(rarArchiveData)
                        If rarArchiveData.OpenResult <> 0 Then
                            Continue For
                        Else
                            rarHeadData = New RARHeaderDataEx()
                            rarHeadData.CmtBuf = Space(16384)

                            ' RARReadHeaderEx returns 0 while there is another entry header to
                            ' read.
                            rarStatus = RARReadHeaderEx(rarEntryHandle, rarHeadData)
                            rarEntries = New Collection()

                            Do While rarStatus = 0
                                rarFile.FileName = rarHeadData.FileName
                                rarFile.FileNameW = System.Text.Encoding.Unicode.GetString(rarHeadData.FileNameW)
                                ' The low 32 bits arrive as a signed Integer, so a negative value
                                ' has 2^32 added to become unsigned, and the high part is shifted
                                ' up 32 bits. For example, low -1 and high 0 give 4294967295, and
                                ' high 1 adds another 4294967296.
                                rarFile.PackSize = IIf(rarHeadData.PackSize >= 0, rarHeadData.PackSize, rarHeadData.PackSize + 4294967296L) + (CLng(rarHeadData.PackSizeHigh) << 32)
                                rarFile.UnpSize = IIf(rarHeadData.UnpSize >= 0, rarHeadData.UnpSize, rarHeadData.UnpSize + 4294967296L) + (CLng(rarHeadData.UnpSizeHigh) << 32)
                                rarFile.FileCRC = rarHeadData.FileCRC

                                rarEntries.Add(rarFile)

                                ' RARSkip skips the entry's data so the next RARReadHeaderEx
                                ' moves on to the following entry. This first pass only collects
                                ' names and sizes.
                                rarProcessResult = RARProcessFile(rarEntryHandle, FileOperation.RARSkip, "", "")
                                rarStatus = RARReadHeaderEx(rarEntryHandle, rarHeadData)
                            Loop

                            ' The listing handle is closed before the second pass, which opens its
                            ' own handle for each game.
                            RARCloseArchive(rarEntryHandle)

                            ' Each .nds entry reopens the archive in extract mode and walks the
                            ' headers from the start until the name matches, so an archive holding
                            ' n games is opened n more times.
                            For Each rarEntry In rarEntries

                                If rarEntry.UnpSize > 0 AndAlso rarEntry.FileName.ToLower.EndsWith(".nds") Then
                                    ' The same rarArchiveData is reused, so only the open mode
                                    ' differs from the listing pass.
                                    rarArchiveData.OpenMode = FileOpenMode.RARModeExtract
                                    rarEntryHandle = RAROpenArchiveEx(rarArchiveData)
                                    If rarArchiveData.OpenResult = 0 Then
                                        rarStatus = RARReadHeaderEx(rarEntryHandle, rarHeadData)
                                        Do While rarStatus = 0
                                            ' Only the matching entry is decompressed; every other
                                            ' entry is skipped by the RARSkip call below.
                                            If rarHeadData.FileName.Trim = rarEntry.FileName Then

                                                rarFoundFile.FileName = rarHeadData.FileName
                                                rarFoundFile.FileNameW = System.Text.Encoding.Unicode.GetString(rarHeadData.FileNameW)
                                                rarFoundFile.PackSize = IIf(rarHeadData.PackSize >= 0, rarHeadData.PackSize, rarHeadData.PackSize + 4294967296L) + (CLng(rarHeadData.PackSizeHigh) << 32)
                                                rarFoundFile.UnpSize = IIf(rarHeadData.UnpSize >= 0, rarHeadData.UnpSize, rarHeadData.UnpSize + 4294967296L) + (CLng(rarHeadData.UnpSizeHigh) << 32)
                                                rarFoundFile.FileCRC = rarHeadData.FileCRC

                                                ' RARData is reset to an empty array and RARHeader
                                                ' and RARBanner to 511 and 2112 bytes before the
                                                ' callback runs for this entry.
                                                ReDim RARData(-1)
                                                ReDim RARHeader(510)
                                                ReDim RARBanner(2111)

                                                ' The delegate is held in a variable and kept alive
                                                ' past RARProcessFile, so it stays reachable while
                                                ' unrar calls back into it.
                                                rarDelegateCallBack = New RARCallBack(AddressOf RARCBReadPeek)
                                                RARSetCallback(rarEntryHandle, rarDelegateCallBack, 0)
                                                ' RAR_TEST tests the entry: it is decompressed
                                                ' without being written to disk, so the data reaches
                                                ' the program only through the callback. RARData,
                                                ' RARHeader and RARBanner are reset just above so
                                                ' bytes from the previous game are not carried over.
                                                rarProcessResult = RARProcessFile(rarEntryHandle, RAR_TEST, "", "")
                                                GC.KeepAlive(rarDelegateCallBack)

                                                ' Only results 0 and 21 produce a row; any other
                                                ' result ends the header walk for this entry.
                                                If rarProcessResult = 0 Or rarProcessResult = 21 Then
                                                    rarHeaderBytes = RARHeader
                                                    rarBannerBytes = RARBanner

                                                    ReDim rarRowData(DataGridView1.ColumnCount)
                                                    ' There is no database lookup on this path, so every
                                                    ' RAR game is decompressed again on each scan.
                                                    RomVersion = Convert.ToInt32(rarHeaderBytes(30) & rarHeaderBytes(31))
                                                    If RomVersion >= 10 Then RomVersion = RomVersion / 10
                                                    rarRowData(DataGridView1.Columns("colVersion").Index) = "1." & RomVersion

                                                    Array.Copy(rarBannerBytes, 32, IconTile, 0, 512)
                                                    Array.Copy(rarBannerBytes, 544, IconPalette, 0, 32)
                                                    GameIcon = GetIcon(IconTile, IconPalette)
                                                    rarRowData(DataGridView1.Columns("colGameIcon").Index) = GameIcon

                                                    Array.Copy(rarBannerBytes, 832, TitleA, 0, 256)
                                                    GameTitle = System.Text.Encoding.Unicode.GetString(TitleA).Replace(vbCr, vbCrLf).Replace(vbNullChar, "").Trim
                                                    rarRowData(DataGridView1.Columns("colGameTitle").Index) = GameTitle

                                                    Array.Copy(rarHeaderBytes, 12, GameCode, 0, 4)

                                                    Dim rarGameCode As String = System.Text.Encoding.ASCII.GetString(GameCode)

                                                    If rarGameCode.Length = 4 Then
                                                        Select Case rarGameCode.Chars(3)
                                                            Case "J"
                                                                rarGameCode = "NTR-" & rarGameCode & "-JPN"
                                                            Case "E"
                                                                rarGameCode = "NTR-" & rarGameCode & "-USA"
                                                            Case "P"
                                                                rarGameCode = "NTR-" & rarGameCode & "-EUR"
                                                            Case "D"
                                                                rarGameCode = "NTR-" & rarGameCode & "-NOE"
                                                            Case "F"
                                                                rarGameCode = "NTR-" & rarGameCode & "-NOE"
                                                            Case "I"
                                                                rarGameCode = "NTR-" & rarGameCode & "-ITA"
                                                            Case "S"
                                                                rarGameCode = "NTR-" & rarGameCode & "-SPA"
                                                            Case "H"
                                                                rarGameCode = "NTR-" & rarGameCode & "-HOL"
                                                            Case "K"
                                                                rarGameCode = "NTR-" & rarGameCode & "-KOR"
                                                            Case "X"
                                                                rarGameCode = "NTR-" & rarGameCode & "-EUU"
                                                            Case "Y"
                                                                rarGameCode = "NTR-" & rarGameCode & "-EUU"
                                                        End Select
                                                    End If
                                                    rarRowData(DataGridView1.Columns("colGameCode").Index) = rarGameCode
                                                    CardSize = rarHeaderBytes(20)
                                                    ' The stored name is trimmed before display.
                                                    rarRowData(DataGridView1.Columns("colFileName").Index) = rarFoundFile.FileName.Trim

                                                    ReDim TrimSizeA(3)
                                                    For i As Integer = 0 To 3
                                                        TrimSizeA(i) = Hex(rarHeaderBytes(128 + i))
                                                        If TrimSizeA(i).Length = 1 Then TrimSizeA(i) = "0" & TrimSizeA(i)
                                                    Next
                                                    TrimSize = Convert.ToInt64(TrimSizeA(3) & TrimSizeA(2) & TrimSizeA(1) & TrimSizeA(0), 16) + 186

                                                    rarRowData(DataGridView1.Columns(colSize.Name).Index) = "Trimmed: " & Format(TrimSize / 1048576.0, "###.00MB") &
                                                    vbNewLine & "File: " & Format(rarFoundFile.UnpSize / 1048576.0, "###.00MB") &
                                                    vbNewLine & "Card: " & Format((2 ^ (Convert.ToInt32(CardSize) + 20)) / 8388608.0, "###.00MB")

                                                    rarRowData(DataGridView1.Columns("colFolder").Index) = fileObject.DirectoryName.Replace(mainDir, "")
                                                    rarRowData(DataGridView1.Columns("colZipRar").Index) = fileObject.Name
                                                    rarRowData(DataGridView1.Columns("colTrimSizeLong").Index) = TrimSize
                                                    rarRowData(DataGridView1.Columns("colFileSizeLong").Index) = rarFoundFile.UnpSize
                                                    rarRowData(DataGridView1.Columns("colFullPath").Index) = fileObject.FullName

                                                    rarRowData(DataGridView1.Columns(colSaveProfile.Name).Index) = "None"
                                                    rarRowData(DataGridView1.Columns(colRating.Name).Index) = "N/A"
                                                    rarRowData(DataGridView1.Columns(colComments.Name).Index) = ""

                                                    If bwRefreshROMs.CancellationPending Then
                                                        RARCloseArchive(rarEntryHandle)
                                                        Exit Sub
                                                    Else
                                                        bwRefreshROMs.ReportProgress(2, rarRowData)
                                                    End If
                                                Else
                                                    ' The archive is still closed below, and the next
                                                    ' .nds entry in the archive is tried.
                                                    Exit Do
                                                End If

                                            End If

                                            ' Moves past each entry that was not decompressed; a
                                            ' nonzero result ends the walk before the next header
                                            ' is read.
                                            rarProcessResult = RARProcessFile(rarEntryHandle, FileOperation.RARSkip, "", "")
                                            If rarProcessResult <> 0 Then
                                                Exit Do
                                            Else
                                                rarStatus = RARReadHeaderEx(rarEntryHandle, rarHeadData)
                                            End If

                                        Loop

                                        RARCloseArchive(rarEntryHandle)

                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Next

        ' Tag 100 tells ProgressChanged to reset the progress bar once every file is done.
        bwRefreshROMs.ReportProgress(100, 0)

    End Sub

    ''' <summary>
    ''' Runs on the UI thread, where grid and status updates are allowed; the progress values are
    ''' used as tags, not percentages.
    ''' </summary>
    Private Sub bwRefreshROMs_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwRefreshROMs.ProgressChanged
        Select Case e.ProgressPercentage
            Case 0
                ' The ZIP reads can report a little past 100.
                tsProgressBar.Value = Math.Min(100, CInt(e.UserState))
            Case 1
                ' UserState is an Object, which VB converts to text for the label.
                StatusLabel.Text = e.UserState
            Case 2
                ' The row's values fill the columns by position, which is why each worker array is
                ' indexed by column index.
                DataGridView1.Rows.Add(CType(e.UserState, Object()))
            Case 100
                ' Tag 100 empties the bar even though RunWorkerCompleted resets it as well.
                tsProgressBar.Value = 0
        End Select
    End Sub

    ''' <summary>
    ''' Runs after the scan ends or stops, and gives the controls locked by btnROMRefresh back.
    ''' </summary>
    Private Sub bwRefreshROMs_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwRefreshROMs.RunWorkerCompleted
        TreeView1.Enabled = True
        txtROMPath.Enabled = True
        chkSubFolders.Enabled = True
        btnBrowse.Enabled = True
        btnROMRefresh.Text = "Refresh"
        tsProgressBar.Value = 0
        StatusLabel.Text = "Ready"
    End Sub

#Region "Tree view"

    ''' <summary>
    ''' Every node's view runs through bwTreeViewSelect. A worker still busy with the previous
    ''' node is stopped first, and ProgressChanged drops what it still reports.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' IsBusy only turns false once the worker's completion has been handled on the UI thread,
        ' so DoEvents has to pump messages here or the loop would never end.
        Do While bwTreeViewSelect.IsBusy
            bwTreeViewSelect.CancelAsync()
            Application.DoEvents()
        Loop
        SelectedNode = TreeView1.SelectedNode
        ' Nodes under nodeMyLib show the library, and bwTreeViewSelect_DoWork reads this value to
        ' choose what to load.
        DisplayedLibrary = InNode(SelectedNode, "nodeMyLib")
        ' The grid is cleared before the worker starts, so rows from the earlier node can only
        ' come from reports that ProgressChanged drops.
        DataGridView1.Rows.Clear()
        bwTreeViewSelect.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' True when Node is the node named Name or lies under it.
    ''' </summary>
    Private Function InNode(ByVal Node As TreeNode, ByVal Name As String) As Boolean
        ' Climbs parent by parent: a node under "nodeMyLib" reaches it and returns True, and a
        ' root reached without a match returns False.
        Do Until Node Is Nothing OrElse Node.Name = Name
            Node = Node.Parent
        Loop
        Return Node IsNot Nothing
    End Function

    ''' <summary>
    ''' Gathers the library games that SelectedNode shows and hands each row over with tag 0. The
    ''' DS-X and Sync List nodes fill the grid on the UI thread, so only their name goes over, with
    ''' tag 1. Custom nodes and Search show an empty grid.
    ''' </summary>
    Private Sub bwTreeViewSelect_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwTreeViewSelect.DoWork
        If SelectedNode.Name = "nodeDSX" OrElse SelectedNode.Name = "nodeSync" Then
            bwTreeViewSelect.ReportProgress(1, SelectedNode.Name)
        ElseIf DisplayedLibrary AndAlso Not InNode(SelectedNode, "nodeCustom") Then
            ' MyLibrary is read as [column, game], so its second dimension counts the games.
            LoadLibrary()
            For Game As Integer = 0 To MyLibrary.GetUpperBound(1)
                If bwTreeViewSelect.CancellationPending Then Exit Sub
                Dim Shown As Boolean = True
                ' The parent's name chooses the filter; a node under any other parent shows every
                ' game.
                Select Case If(SelectedNode.Parent Is Nothing, "", SelectedNode.Parent.Name)
                    Case "Node13"
                        ' By Region: the fourth letter of the code, as in NTR-ABCE-USA.
                        Shown = Mid(MyLibrary(colGameCode.Index, Game), 8, 1) = SelectedNode.Name.Substring(7)
                    Case "Node18"
                        ' The "nodeStarsNull" node matches the "N/A" default set by the scan, and
                        ' any other rating node matches its own text.
                        Shown = MyLibrary(colRating.Index, Game) = IIf(SelectedNode.Name = "nodeStarsNull", "N/A", SelectedNode.Text)
                    Case "Node0"
                        ' By Card Size: "16MB" matches the size text's "Card: 16.00MB".
                        Dim Size As String = MyLibrary(colSize.Index, Game)
                        ' Val reads the leading number on both sides: "16MB" gives 16 and
                        ' "16.00MB" gives 16; a size shown as ".50MB" gives 0.5.
                        Shown = Val(SelectedNode.Text) = Val(Mid(Size, InStr(Size, "Card: ") + 6))
                End Select
                If Shown Then
                    Dim row(DataGridView1.ColumnCount - 1) As Object
                    For intI As Integer = 1 To row.Length - 1
                        row(intI) = MyLibrary(intI, Game)
                    Next
                    If MyLibrary(colGameIcon.Index, Game) <> "" Then
                        ' Icons are kept in the library as Base64 image bytes and are decoded back
                        ' into a Bitmap for the image column.
                        row(colGameIcon.Index) = New Bitmap(New MemoryStream(Convert.FromBase64String(MyLibrary(colGameIcon.Index, Game))))
                    End If
                    ' The byte counts go back to numbers, so the Size sort compares them as such.
                    row(colTrimSizeLong.Index) = CLng(row(colTrimSizeLong.Index))
                    row(colFileSizeLong.Index) = CLng(row(colFileSizeLong.Index))
                    ' Tag 0 carries a finished row; tag 1 carries a node name instead.
                    bwTreeViewSelect.ReportProgress(0, row)
                End If
            Next
        End If
    End Sub

    Private Sub bwTreeViewSelect_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwTreeViewSelect.ProgressChanged
        If bwTreeViewSelect.CancellationPending Then
        ElseIf e.ProgressPercentage = 0 Then
            ' Library rows are added one by one as the worker reports them.
            DataGridView1.Rows.Add(CType(e.UserState, Object()))
        ElseIf e.UserState = "nodeDSX" Then
            ' Any tag-1 value other than "nodeDSX" is taken as the Sync List node.
            ShowDSX()
        Else
            ShowSyncList()
        End If
    End Sub

#End Region

End Class
