' Copies the files queued in Transfer.lst into the apps folder under DriveLetter on a background
' worker, and reports each file's progress to the queue list. DoWork takes each line whose last
' field is not 100 and copies it one of three ways: a ZIP entry or a RAR entry is first unpacked
' to a file named temp, and any other file is copied straight from its source. It then rewrites
' the line with state 100. Passes repeat until a reread finds every line at 100. The worker
' reaches the UI only through ReportProgress codes 0, 1 and 2, which ProgressChanged turns into
' cell updates on the row last announced. RunWorkerCompleted refreshes the views afterwards, and
' the remaining helpers build target paths, draw banner icons and keep a header and banner cache
' through one naming scheme.
Imports System.IO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Core
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the worker thread. Each pass of the outer loop reads Transfer.lst afresh, so
    ''' QueuePos and the fields are worked out from the file and not kept between passes.
    ''' </summary>
    Private Sub bwCopyDSX_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwCopyDSX.DoWork
        Dim RunLoop As Boolean = True

        ' RunLoop is cleared only by the check at the end of a pass, when a reread finds no line
        ' whose field 10 differs from 100. Lines added during a pass are therefore copied in the
        ' next one.
        While RunLoop = True

            Dim CopyQueue() As String
            Dim QueueCount As Integer = 0

            ' Transfer.lst is a relative path, resolved against the current directory. The read is
            ' outside any Try, so if the file is missing the exception leaves DoWork.
            Dim QueueLines As String() = System.IO.File.ReadAllLines("Transfer.lst")
            QueueCount = QueueLines.Length
            ' Starting at -1 makes the first increment give 0, the index of the first line.
            QueuePos = -1

            If QueueCount > 0 Then
                For Each Queued In QueueLines
                    ' Fields are separated by "<#>". Splitting on "<" leaves each later piece
                    ' starting with "#>", which Substring(2) strips: "a<#>b<#>c" gives "a", "b",
                    ' "c". A value containing "<" shifts every field after it.
                    CopyQueue = Queued.Split("<")
                    For i As Integer = 1 To CopyQueue.Length - 1
                        CopyQueue(i) = CopyQueue(i).Substring(2)
                    Next
                    ' QueuePos counts every line, done or not, and is reported first, so that
                    ' ProgressChanged uses it as the row index of the reports that follow.
                    ' ListViewQueue rows must therefore be in the same order as the lines of
                    ' Transfer.lst.
                    QueuePos += 1
                    bwCopyDSX.ReportProgress(2, QueuePos)

                    ' Field 10 holds the state, and 100 marks a line as done; the string is
                    ' compared as a number, so "100" matches. Each line needs at least 11 fields,
                    ' because this index is read outside the Try.
                    If CopyQueue(10) <> 100 Then

                        Dim ReadFS As FileStream = Nothing
                        Dim WriteFS As FileStream = Nothing
                        Dim ZipRead As ZipInputStream = Nothing

                        Try

                            ' Leaving here returns before the line is rewritten, so its state
                            ' stays below 100 and the next run handles it again.
                            If bwCopyDSX.CancellationPending = True Then
                                Try
                                    ' ReadFS and WriteFS may still be Nothing here. Close then
                                    ' throws and the empty Catch swallows it, which is why each
                                    ' close has its own Try.
                                    ReadFS.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    WriteFS.Close()
                                Catch ex As Exception
                                End Try
                                Exit Sub
                            End If

                            If Not Directory.Exists(DriveLetter & "apps") Then Directory.CreateDirectory(DriveLetter & "apps")

                            ' Field 6 is both the entry name looked up inside an archive and the
                            ' file name on the device. GetAppsTarget throws for a name that
                            ' resolves outside apps, and the Catch below reports it.
                            Dim AppsTarget As String = GetAppsTarget(CopyQueue(6))

                            If System.IO.File.Exists(AppsTarget) Then
                                ' MsgBox blocks the worker until the user answers, so the copy
                                ' waits here.
                                Dim WaitingResponse As MsgBoxResult = MsgBox("The file: " & CopyQueue(6) & " already exists on the DS-X." & vbNewLine & _
                                    "Would you like to overwrite the file?", MsgBoxStyle.YesNo, "Error!")
                                If WaitingResponse = MsgBoxResult.Yes Then
                                    System.IO.File.Delete(AppsTarget)
                                Else
                                    Dim SkipList As String = System.IO.File.ReadAllText("Transfer.lst")
                                    ' Declining rewrites the line with state 100, the same form a
                                    ' finished copy gets, so the file is not offered again.
                                    System.IO.File.WriteAllText("Transfer.lst", SkipList.Replace(Queued, CopyQueue(0) & "<#>" & CopyQueue(1) & "<#>" & CopyQueue(2) & "<#>" & CopyQueue(3) & "<#>" & CopyQueue(4) & "<#>" & CopyQueue(5) & "<#>" & CopyQueue(6) & "<#>" & CopyQueue(7) & "<#>" & CopyQueue(8) & "<#>" & CopyQueue(9) & "<#>" & 100))
                                    ' The order matters: ProgressChanged sets the status to
                                    ' "Finished" on 100, and the "Skipped" report that follows
                                    ' replaces it.
                                    bwCopyDSX.ReportProgress(0, 100)
                                    bwCopyDSX.ReportProgress(1, "Skipped")
                                    ' Exit For ends this pass and skips the rewrite at the end of
                                    ' the loop body, which was already done above. The outer loop
                                    ' then rereads the file and starts again from row 0, passing
                                    ' over lines already at 100.
                                    Exit For
                                End If
                            End If

                            If bwCopyDSX.CancellationPending = True Then
                                Try
                                    ReadFS.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    WriteFS.Close()
                                Catch ex As Exception
                                End Try
                                Exit Sub
                            End If

                            ' A temp file left by an earlier line is removed, so an archive
                            ' without the entry has no temp to copy and ends in the error handler.
                            If File.Exists("temp") Then File.Delete("temp")

                            ' The extension test ignores case, so ".ZIP" and ".zip" both take this
                            ' branch.
                            If CopyQueue(2).ToLower.EndsWith(".zip") Then

                                'ZIP file handling

                                bwCopyDSX.ReportProgress(1, "Opening")
                                ' The entry is unpacked to temp in the current directory, and a
                                ' second loop then copies temp to the device, which is where
                                ' trimming applies.
                                ZipRead = New ZipInputStream(File.OpenRead(CopyQueue(2)))
                                ' Entries come in archive order, and Read on ZipRead returns the
                                ' data of the entry last returned by GetNextEntry.
                                Dim ZipItem As ZipEntry = ZipRead.GetNextEntry()
                                Dim FileFound As Boolean = False
                                Dim sizeRead As Integer
                                Dim Buffer() As Byte
                                While ZipItem IsNot Nothing
                                    If bwCopyDSX.CancellationPending = True Then
                                        Try
                                            ReadFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            WriteFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            ZipRead.Close()
                                        Catch ex As Exception
                                        End Try
                                        Exit Sub
                                    End If
                                    ' An entry whose Size is 0 is passed over even when its name
                                    ' matches, and so is one whose Size is negative because the
                                    ' header does not give it.
                                    If ZipItem.Size > 0 Then
                                        ' The name must match exactly, case and folder path
                                        ' included, unlike the RAR branch, which ignores case.
                                        If ZipItem.Name = CopyQueue(6) Then
                                            FileFound = True
                                            If File.Exists("temp") Then File.Delete("temp")
                                            ' CreateNew fails if temp already exists, hence the
                                            ' delete just before.
                                            WriteFS = File.Open("temp", FileMode.CreateNew, FileAccess.Write, FileShare.Read)
                                            bwCopyDSX.ReportProgress(0, 0)
                                            sizeRead = 1048575
                                            Buffer = New Byte(1048575) {}
                                            ' Extraction stops at field 3, the full size from the
                                            ' queue line, or earlier when Read returns 0 at the
                                            ' end of the entry.
                                            While WriteFS.Position < CopyQueue(3)
                                                If bwCopyDSX.CancellationPending = True Then
                                                    Try
                                                        ReadFS.Close()
                                                    Catch ex As Exception
                                                    End Try
                                                    Try
                                                        WriteFS.Close()
                                                    Catch ex As Exception
                                                    End Try
                                                    Try
                                                        ZipRead.Close()
                                                    Catch ex As Exception
                                                    End Try
                                                    Exit Sub
                                                End If
                                                ReDim Buffer(Buffer.Length - 1)
                                                sizeRead = ZipRead.Read(Buffer, 0, Buffer.Length)
                                                If sizeRead <= 0 Then
                                                    Exit While
                                                End If
                                                WriteFS.Write(Buffer, 0, sizeRead)
                                                ' Percent of field 3 written so far: 524,288 bytes
                                                ' out of 2,097,152 reports 25.
                                                bwCopyDSX.ReportProgress(0, (WriteFS.Position / CopyQueue(3)) * 100)
                                                bwCopyDSX.ReportProgress(1, "Extracting")
                                            End While
                                            WriteFS.Close()
                                        End If
                                    End If
                                    ' Only the first matching entry is extracted.
                                    If FileFound = True Then Exit While
                                    Try
                                        ' An error while reading the next header ends the search
                                        ' as if the archive had ended.
                                        ZipItem = ZipRead.GetNextEntry()
                                    Catch ex As Exception
                                        ZipItem = Nothing
                                    End Try
                                End While
                                ZipRead.Close()

                                If bwCopyDSX.CancellationPending = True Then
                                    Try
                                        ReadFS.Close()
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        WriteFS.Close()
                                    Catch ex As Exception
                                    End Try
                                    Exit Sub
                                End If

                                ' From here, ReadFS reads the temp file and WriteFS writes the device
                                ' copy.
                                ReadFS = File.Open("temp", FileMode.Open, FileAccess.Read, FileShare.Read)

                                ' CreateNew fails if the target exists. After a yes answer the
                                ' target was deleted above, so this throws only if the file has
                                ' appeared since.
                                WriteFS = File.Open(AppsTarget, FileMode.CreateNew, FileAccess.Write, FileShare.Read)

                                bwCopyDSX.ReportProgress(0, 0)

                                Buffer = New Byte(1048575) {}

                                ' Field 4 is the trimmed length and field 3 the full one. IIf
                                ' evaluates both fields either way and returns an Object, which is
                                ' converted to Integer here.
                                Dim StopLength As Integer = IIf(chkTrimonCopy.Checked = True, CopyQueue(4), CopyQueue(3))

                                While ReadFS.Position < StopLength

                                    ' A cancel during the copy closes the streams and leaves the
                                    ' partly written target in apps. The next run finds that file
                                    ' and asks whether to overwrite it.
                                    If bwCopyDSX.CancellationPending = True Then
                                        Try
                                            ReadFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            WriteFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Exit Sub
                                    End If

                                    ' ReDim without Preserve gives back a zeroed 1,048,576-byte
                                    ' buffer. Without trimming, only the bytes read are written,
                                    ' so the copy equals the source.
                                    ReDim Buffer(Buffer.Length - 1)

                                    sizeRead = ReadFS.Read(Buffer, 0, Buffer.Length)

                                    ' When trimming, the chunk that would pass StopLength is cut.
                                    ' With StopLength 3,000,000 and 2,097,152 bytes written,
                                    ' 2,097,152 + 1,048,576 passes it, so 902,848 bytes are kept.
                                    ' The test uses Buffer.Length, not sizeRead.
                                    If chkTrimonCopy.Checked = True AndAlso WriteFS.Position + Buffer.Length > StopLength Then
                                        Dim KeepSize As Integer = StopLength - WriteFS.Position
                                        WriteFS.Write(Buffer, 0, KeepSize)
                                    Else
                                        WriteFS.Write(Buffer, 0, sizeRead)
                                    End If

                                    ' When trimming, ReadFS can run past StopLength because whole
                                    ' chunks are read. 3,145,728 / 3,000,000 gives about 104.9,
                                    ' which ProgressChanged caps at 100.
                                    bwCopyDSX.ReportProgress(0, (ReadFS.Position / StopLength) * 100)
                                    bwCopyDSX.ReportProgress(1, "Copying")

                                End While

                                ' Progress is reset after each file; the final 100 is reported
                                ' once the line has been rewritten.
                                bwCopyDSX.ReportProgress(0, 0)

                                Try
                                    ReadFS.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    WriteFS.Close()
                                Catch ex As Exception
                                End Try

                            ElseIf CopyQueue(2).ToLower.EndsWith(".rar") AndAlso RARGetDllVersion() <> -1 Then

                                'RAR file handling

                                Dim RARArchiveDataEx As New RAROpenArchiveDataEx
                                Dim RARHeaderDataEx As RARHeaderDataEx
                                Dim FileEntry As New RAREntry
                                Dim RARProcessResult As Integer
                                Dim RARStatus As Integer

                                ' The comment buffer is 16,384 spaces, and CmtBufSize tells the
                                ' library how large it is.
                                RARArchiveDataEx.CmtBuf = Space(16384)
                                RARArchiveDataEx.CmtBufSize = 16384
                                RARArchiveDataEx.ArcName = CopyQueue(2)
                                ' The first open only lists the headers to collect names and
                                ' sizes. A second open in extract mode reads the data.
                                RARArchiveDataEx.OpenMode = FileOpenMode.RARModeFileList

                                ' hArcData is the library's handle to the open archive, passed to
                                ' every later call until RARCloseArchive.
                                Dim hArcData As IntPtr = RAROpenArchiveEx(RARArchiveDataEx)

                                ' Exit Try leaves the whole Try with no message and no copy, and
                                ' the line is still rewritten with state 100 afterwards.
                                If RARArchiveDataEx.OpenResult <> 0 Then Exit Try

                                RARHeaderDataEx = New RARHeaderDataEx
                                RARHeaderDataEx.CmtBuf = Space(16384)

                                ' A status of 0 means a header was read. Any other value,
                                ' including the end of the archive, ends the listing.
                                RARStatus = RARReadHeaderEx(hArcData, RARHeaderDataEx)
                                Dim RAREntries As New Collection

                                Do While (RARStatus = 0)

                                    FileEntry.FileName = RARHeaderDataEx.FileName
                                    FileEntry.FileNameW = Encoding.Unicode.GetString(RARHeaderDataEx.FileNameW)
                                    ' The low 32 bits arrive as a signed Integer, so a negative
                                    ' value is raised by 2^32 before the high part is added. A low
                                    ' part of -1 and a high part of 1 give 4,294,967,295 +
                                    ' 4,294,967,296 = 8,589,934,591.
                                    FileEntry.PackSize = IIf(RARHeaderDataEx.PackSize >= 0, RARHeaderDataEx.PackSize, RARHeaderDataEx.PackSize + 4294967296) + (CLng(RARHeaderDataEx.PackSizeHigh) << 32)
                                    FileEntry.UnpSize = IIf(RARHeaderDataEx.UnpSize >= 0, RARHeaderDataEx.UnpSize, RARHeaderDataEx.UnpSize + 4294967296) + (CLng(RARHeaderDataEx.UnpSizeHigh) << 32)
                                    FileEntry.FileCRC = RARHeaderDataEx.FileCRC
                                    RAREntries.Add(FileEntry)

                                    ' In list mode, each header must be skipped before the next
                                    ' one can be read.
                                    RARProcessResult = RARProcessFile(hArcData, FileOperation.RARSkip, "", "")
                                    RARStatus = RARReadHeaderEx(hArcData, RARHeaderDataEx)

                                Loop
                                RARCloseArchive(hArcData)

                                For Each RARFile As RAREntry In RAREntries
                                    ' Names are compared without regard to case, and entries with
                                    ' an unpacked size of 0 are left out.
                                    If RARFile.UnpSize > 0 AndAlso RARFile.FileName.ToLower = CopyQueue(6).ToLower Then


                                        ' The same open data is reused, archive name included;
                                        ' only the mode changes.
                                        RARArchiveDataEx.OpenMode = FileOpenMode.RARModeExtract
                                        hArcData = RAROpenArchiveEx(RARArchiveDataEx)

                                        If RARArchiveDataEx.OpenResult = 0 Then

                                            RARStatus = RARReadHeaderEx(hArcData, RARHeaderDataEx)
                                            Do While (RARStatus = 0)

                                                ' Trim removes padding around the header name so
                                                ' that it equals the name stored during the listing
                                                ' pass.
                                                If RARHeaderDataEx.FileName.Trim = RARFile.FileName Then
                                                    If File.Exists("temp") Then File.Delete("temp")
                                                    ' RARFileSizeLong is a shared field, set to field 3
                                                    ' before processing so that the callback can read
                                                    ' it. The callback runs inside RARProcessFile.
                                                    RARFileSizeLong = CopyQueue(3)

                                                    ' RAR_TEST makes the library unpack the entry
                                                    ' without writing it to disk, and the unpacked data
                                                    ' is handed to the callback registered here.
                                                    Dim CallBackProc As RARCallBack = New RARCallBack(AddressOf RARCBReadCopy)
                                                    RARSetCallback(hArcData, CallBackProc, 0)

                                                    RARProcessResult = RARProcessFile(hArcData, RAR_TEST, "", "")
                                                    ' GC.KeepAlive keeps the delegate reachable until
                                                    ' the native call returns. Without it, the collector
                                                    ' could free the delegate while native code still
                                                    ' calls it.
                                                    GC.KeepAlive(CallBackProc)
                                                    ' Any result other than these two ends the walk
                                                    ' through the headers.
                                                    If RARProcessResult = FileErrors.ERAR_SUCCESS Or RARProcessResult = 21 Then

                                                    Else
                                                        Exit Do
                                                    End If
                                                End If
                                                ' Each header is then skipped, and a failed skip
                                                ' ends the walk.
                                                RARProcessResult = RARProcessFile(hArcData, FileOperation.RARSkip, "", "")
                                                If RARProcessResult <> 0 Then Exit Do
                                                RARStatus = RARReadHeaderEx(hArcData, RARHeaderDataEx)

                                            Loop
                                            RARCloseArchive(hArcData)

                                        End If

                                    End If
                                Next

                                ReadFS = File.Open("temp", FileMode.Open, FileAccess.Read, FileShare.Read)

                                WriteFS = File.Open(AppsTarget, FileMode.CreateNew, FileAccess.Write, FileShare.Read)

                                bwCopyDSX.ReportProgress(0, 0)

                                Dim Buffer() As Byte
                                Buffer = New Byte(1048575) {}

                                ' Length and trimming follow the ZIP branch: field 4 when
                                ' chkTrimonCopy is checked, otherwise field 3.
                                Dim StopLength As Integer = IIf(chkTrimonCopy.Checked = True, CopyQueue(4), CopyQueue(3))

                                While ReadFS.Position < StopLength

                                    If bwCopyDSX.CancellationPending = True Then
                                        Try
                                            ReadFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            WriteFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Exit Sub
                                    End If

                                    ReDim Buffer(Buffer.Length - 1)

                                    Dim sizeRead As Integer = ReadFS.Read(Buffer, 0, Buffer.Length)

                                    ' A chunk reaching past StopLength is cut to StopLength minus
                                    ' the bytes already written, as in the ZIP branch.
                                    If chkTrimonCopy.Checked = True AndAlso WriteFS.Position + Buffer.Length > StopLength Then
                                        Dim KeepSize As Integer = StopLength - WriteFS.Position
                                        WriteFS.Write(Buffer, 0, KeepSize)
                                    Else
                                        WriteFS.Write(Buffer, 0, sizeRead)
                                    End If

                                    bwCopyDSX.ReportProgress(0, (ReadFS.Position / StopLength) * 100)
                                    bwCopyDSX.ReportProgress(1, "Copying")

                                End While

                                bwCopyDSX.ReportProgress(0, 0)

                                Try
                                    ReadFS.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    WriteFS.Close()
                                Catch ex As Exception
                                End Try

                            Else

                                ''non zip or rar file handling

                                If bwCopyDSX.CancellationPending = True Then
                                    Try
                                        ReadFS.Close()
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        WriteFS.Close()
                                    Catch ex As Exception
                                    End Try
                                    Exit Sub
                                End If

                                ' Plain files are copied straight from field 2, with no temp file.
                                ReadFS = File.Open(CopyQueue(2), FileMode.Open, FileAccess.Read, FileShare.Read)

                                WriteFS = File.Open(AppsTarget, FileMode.CreateNew, FileAccess.Write, FileShare.Read)

                                bwCopyDSX.ReportProgress(0, 0)
                                ' The status is set once here, whereas the archive branches set it
                                ' with every chunk.
                                bwCopyDSX.ReportProgress(1, "Copying")

                                Dim Buffer() As Byte
                                Buffer = New Byte(1048575) {}

                                ' Without trimming, the length comes from the source file itself,
                                ' not from field 3.
                                Dim StopLength As Integer = IIf(chkTrimonCopy.Checked = True, CopyQueue(4), ReadFS.Length)

                                While ReadFS.Position < StopLength

                                    If bwCopyDSX.CancellationPending = True Then
                                        Try
                                            ReadFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Try
                                            WriteFS.Close()
                                        Catch ex As Exception
                                        End Try
                                        Exit Sub
                                    End If

                                    ReDim Buffer(Buffer.Length - 1)

                                    Dim sizeRead As Integer = ReadFS.Read(Buffer, 0, Buffer.Length)

                                    If chkTrimonCopy.Checked = True AndAlso WriteFS.Position + Buffer.Length > StopLength Then
                                        Dim KeepSize As Integer = StopLength - WriteFS.Position
                                        WriteFS.Write(Buffer, 0, KeepSize)
                                    Else
                                        WriteFS.Write(Buffer, 0, sizeRead)
                                    End If

                                    bwCopyDSX.ReportProgress(0, (ReadFS.Position / StopLength) * 100)

                                End While

                                bwCopyDSX.ReportProgress(0, 0)

                                Try
                                    ReadFS.Close()
                                Catch ex As Exception
                                End Try
                                Try
                                    WriteFS.Close()
                                Catch ex As Exception
                                End Try

                            End If

                        Catch ex As Exception
                            ' The message shows the file name and the error. The Catch then closes
                            ' whatever is open, ZipRead included, and the line is still rewritten
                            ' with state 100, so the outer loop does not retry a failed file.
                            MsgBox("Cannot copy: " & vbTab & CopyQueue(6) & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Error!")
                            Try
                                ReadFS.Close()
                            Catch ex2 As Exception
                            End Try
                            Try
                                WriteFS.Close()
                            Catch ex2 As Exception
                            End Try
                            Try
                                ZipRead.Close()
                            Catch ex2 As Exception
                            End Try
                        End Try

                    End If

                    ' The file is read again, not taken from QueueLines, so lines changed during
                    ' the copy are kept. Replace swaps every occurrence of the original text, so
                    ' identical lines are all marked at once. Only fields 0 to 9 are written back,
                    ' followed by 100.
                    Dim QueueList As String = System.IO.File.ReadAllText("Transfer.lst")
                    System.IO.File.WriteAllText("Transfer.lst", QueueList.Replace(Queued, CopyQueue(0) & "<#>" & CopyQueue(1) & "<#>" & CopyQueue(2) & "<#>" & CopyQueue(3) & "<#>" & CopyQueue(4) & "<#>" & CopyQueue(5) & "<#>" & CopyQueue(6) & "<#>" & CopyQueue(7) & "<#>" & CopyQueue(8) & "<#>" & CopyQueue(9) & "<#>" & 100))

                    ' This 100 makes ProgressChanged show the row as "Finished", even after an
                    ' error or after a RAR that could not be opened.
                    bwCopyDSX.ReportProgress(0, 100)

                Next

            End If

            ' This reread sees any line added or changed during the pass.
            Dim CheckLines As String() = System.IO.File.ReadAllLines("Transfer.lst")
            RunLoop = False

            For Each Queued In CheckLines
                Dim CheckFields() As String = Queued.Split("<")
                For i As Integer = 1 To CheckFields.Length - 1
                    CheckFields(i) = CheckFields(i).Substring(2)

                Next

                ' Uses the same split and state test as at the start of the pass; any line still
                ' needing work keeps the outer loop running.
                If CheckFields(10) <> 100 Then
                    RunLoop = True
                End If

            Next

        End While

        ' 100 matches none of the codes 0, 1 and 2 that ProgressChanged handles, so this report
        ' leaves the list unchanged.
        bwCopyDSX.ReportProgress(100, 0)

    End Sub

    ''' <summary>
    ''' Handles the Progress Changed event of the bwCopyDSX control.
    ''' </summary>
    ''' <param name="sender">The source object.</param>
    Private Sub bwCopyDSX_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bwCopyDSX.ProgressChanged

        ' ProgressChanged runs on the UI thread and receives reports in the order they were sent.
        ' Any error, such as a row index beyond the list's items, is caught and shown in a message
        ' box.
        Try

            ' ProgressPercentage selects the meaning: 0 carries a percent in UserState, 1
            ' carries status text for column 1, and 2 the row that the next reports are for.
            If e.ProgressPercentage = 0 AndAlso e.UserState <> Nothing Then
                ' UserState is late-bound, and values above 100 are shown as 100, so 104.9 appears
                ' as 100.
                ListViewQueue.Items(QueueRow).SubItems(2).Text = IIf(e.UserState > 100, 100, e.UserState)
                ' Reaching 100 replaces the status column with "Finished"; a status report sent
                ' afterwards replaces it again.
                If e.UserState >= 100 Then ListViewQueue.Items(QueueRow).SubItems(1).Text = "Finished"
            ElseIf e.ProgressPercentage = 1 AndAlso e.UserState <> Nothing Then
                ListViewQueue.Items(QueueRow).SubItems(1).Text = CStr(e.UserState)
            ElseIf e.ProgressPercentage = 2 Then
                ' QueueRow is a shared field that the two branches above read.
                QueueRow = e.UserState
            End If

        Catch ex As Exception
            MsgBox(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the RunWorkerCompleted event of the bwCopyDSX control.
    ''' </summary>
    ''' <param name="sender">The source object.</param>
    Private Sub bwCopyDSX_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwCopyDSX.RunWorkerCompleted

        ' This runs on the UI thread after DoWork returns, including after cancellation, and
        ' restores the controls for the next run. The queue list is rebuilt from Transfer.lst to
        ' show each line's end.
        RefreshDSX()
        RefreshQueue()
        ' Delete stays disabled, while device choice, refresh and trimming become usable again for
        ' the next run.
        btnDelete.Enabled = False
        cboDSX.Enabled = True
        btnRefreshDSX.Enabled = True
        chkTrimonCopy.Enabled = True
        btnCopyDSX.Text = "Copy to Device"

    End Sub

    Private Function GetAppsTarget(ByVal Name As String) As String
        ' DriveLetter must end with a separator because "apps" is appended directly: "E:\" gives
        ' "E:\apps\", and "/" under Mono gives "/apps/".
        Dim BaseDir As String = Path.GetFullPath(DriveLetter & "apps" & Path.DirectorySeparatorChar)
        ' GetFullPath resolves "..", and Path.Combine returns Name itself when Name is rooted, so
        ' either kind of name is checked in its final form.
        Dim Target As String = Path.GetFullPath(Path.Combine(BaseDir, Name))
        ' Targets outside apps are refused: with "E:\", the name "..\x.nds" resolves to
        ' "E:\x.nds", which does not start with "E:\apps\", so an IOException is thrown. The
        ' comparison ignores case.
        If Not Target.StartsWith(BaseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Invalid file name: " & Name)
        End If
        Return Target
    End Function

    ''' <summary>
    ''' Draws the 32x32 banner icon: 4x4 tiles of 8x8 pixels, tiles row by row, two 4-bit pixels a
    ''' byte with the low nibble first. Palette entries are 16-bit little-endian, 5 bits each of red,
    ''' green and blue from the low bits up; colour 0 stays transparent.
    ''' </summary>
    Private Function GetIcon(ByVal Tiles() As Byte, ByVal Palette() As Byte) As Bitmap
        ' Pixels that are never set keep the new Bitmap's transparent default.
        Dim Icon As New Bitmap(32, 32)
        For Pixel As Integer = 0 To 1023
            ' Pixel runs through the data in order at 64 pixels a tile, so Tile is the tile
            ' number, 0 to 15.
            Dim Tile As Integer = Pixel \ 64
            ' Two pixels share a byte: an even Pixel takes the low nibble, and an odd one takes
            ' the high nibble shifted down by 4.
            Dim Index As Integer = (Tiles(Pixel \ 2) >> ((Pixel Mod 2) * 4)) And &HF
            If Index <> 0 Then
                ' Colour joins the two little-endian bytes of palette entry Index into one 16-bit
                ' value.
                Dim Colour As Integer = Palette(Index * 2) Or (CInt(Palette(Index * 2 + 1)) << 8)
                ' Tile 1 is the second tile of the top row, so pixel 70 lands at x = 8 + 6 = 14, y
                ' = 0. Each 5-bit channel is scaled to 0..255, so 31 gives 255 and 16 gives 131.
                Icon.SetPixel((Tile Mod 4) * 8 + Pixel Mod 8, (Tile \ 4) * 8 + (Pixel Mod 64) \ 8, _
                    Color.FromArgb((Colour And 31) * 255 \ 31, ((Colour >> 5) And 31) * 255 \ 31, ((Colour >> 10) And 31) * 255 \ 31))
            End If
        Next
        Return Icon
    End Function

    ''' <summary>
    ''' The header/banner cache: one .hdr and one .bnr file in Cache/ a game, named after the game
    ''' code's bytes in hex and the ROM version, so any code makes a valid file name.
    ''' </summary>
    Private Function CacheFile(ByVal Code As String, ByVal Version As Integer) As String
        ' BitConverter.ToString writes each byte as two hex digits joined by hyphens, so code "AB"
        ' with version 1 gives Cache\41-42_1. Characters outside ASCII become "?" before
        ' conversion.
        Return Path.Combine("Cache", BitConverter.ToString(Encoding.ASCII.GetBytes(Code)) & "_" & Version)
    End Function

    Private Function IsInDb(ByVal Code As String, ByVal Version As Integer) As Boolean
        ' Only the banner file is tested.
        Return File.Exists(CacheFile(Code, Version) & ".bnr")
    End Function

    ''' <summary>
    ''' The banner is written last, so IsInDb only finds games whose header is stored too.
    ''' </summary>
    Private Sub AppendDB(ByVal Code As String, ByVal Version As Integer, ByVal Header() As Byte, ByVal Banner() As Byte)
        ' WriteAllBytes overwrites an existing file but does not create the Cache folder, which
        ' must already exist.
        File.WriteAllBytes(CacheFile(Code, Version) & ".hdr", Header)
        File.WriteAllBytes(CacheFile(Code, Version) & ".bnr", Banner)
    End Sub

    Private Function GetHeaderDB(ByVal Code As String, ByVal Version As Integer) As Byte()
        ' ReadAllBytes throws FileNotFoundException when the file is absent; IsInDb reports
        ' whether the pair was stored.
        Return File.ReadAllBytes(CacheFile(Code, Version) & ".hdr")
    End Function

    Private Function GetBannerDB(ByVal Code As String, ByVal Version As Integer) As Byte()
        Return File.ReadAllBytes(CacheFile(Code, Version) & ".bnr")
    End Function

End Class
