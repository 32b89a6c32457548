Imports DS_X_Manager

''' <summary>
''' Jobs 5 to 7: queueing games in Transfer.lst, the Sync List, copying to the DS-X and its view.
''' </summary>
Public Class CopyTests

    ''' <summary>
    ''' The fields of each Transfer.lst line, keyed by the .nds name in field 6.
    ''' </summary>
    Private Function QueueLines() As Dictionary(Of String, String())
        Return File.ReadAllLines("Transfer.lst").Select(Function(Line) Split(Line, "<#>")).ToDictionary(Function(Fields) Fields(6))
    End Function

    ''' <summary>
    ''' The error boxes that the copies showed, each closed once it was seen.
    ''' </summary>
    Private ReadOnly Errors As New List(Of Form)

    ''' <summary>
    ''' Points DriveLetter at a folder of the test's, clicks Copy to Device with nothing selected in
    ''' the grid, and waits for the copy.
    ''' </summary>
    Private Function CopyQueue(ByVal Form As Form1, ByVal Trim As Boolean, Optional ByVal Drive As String = Nothing) As String
        Drive = If(Drive, Path.Combine(Environment.CurrentDirectory, "dsx-" & Trim) & Path.DirectorySeparatorChar)
        Directory.CreateDirectory(Drive)
        SetField(Form, "DriveLetter", Drive)
        Form.chkTrimonCopy.Checked = Trim
        Form.DataGridView1.ClearSelection()
        Form.btnCopyDSX.PerformClick()
        PumpUntil(Function()
                      For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.Text = "Error!" AndAlso Not Errors.Contains(F)).ToList
                          Errors.Add(Box)
                          Box.BeginInvoke(New MethodInvoker(AddressOf Box.Close))
                      Next
                      Return Not Form.bwCopyDSX.IsBusy
                  End Function)
        Return Drive
    End Function

    ''' <summary>
    ''' Queues the game Title again, rewrites its archive with Rewrite so that it no longer holds
    ''' the game, and copies it to a fresh drive, after a copy that unpacked the game to temp.
    ''' </summary>
    Private Function CopyMissingEntry(ByVal Form As Form1, ByVal Title As String, ByVal Rewrite As Action) As String
        File.WriteAllText("Transfer.lst", "")
        SelectRows(Form, Title)
        Form.btnQueue.PerformClick()
        Rewrite()
        Return CopyQueue(Form, False, Path.Combine(Environment.CurrentDirectory, "dsx-missing") & Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Scans the working folder holding Alpha as alpha.nds and Gamma as gamma.nds in pack.zip, and
    ''' queues both with the Queue button.
    ''' </summary>
    Private Function QueueBoth(ByVal Alpha() As Byte, ByVal Gamma() As Byte, ByVal GammaTitle As String) As Form1
        File.WriteAllBytes("alpha.nds", Alpha)
        MakeZip("pack.zip", Entry("gamma.nds", Gamma))
        Dim Form As Form1 = StartForm()
        Scan(Form, Environment.CurrentDirectory)
        SelectRows(Form, "Alpha Game", GammaTitle)
        Form.btnQueue.PerformClick()
        Return Form
    End Function

    <Fact>
    Public Sub QueueCopyAndShowDSX()
        Dim Work As String = NewWorkFolder()
        Dim Alpha() As Byte = MakeRom("AAAE", "Alpha Game", 9000)
        Dim Gamma() As Byte = MakeRom("CCCJ", "Gamma" & vbLf & "Game<1>", 12000)
        Dim Form As Form1 = QueueBoth(Alpha, Gamma, "Gamma" & vbLf & "Game<1>")

        Dim Lines As Dictionary(Of String, String()) = QueueLines()
        Assert.Equal(2, Lines.Count)
        Assert.Equal(New String() {"Alpha Game", "1.2", Path.Combine(Work, "alpha.nds"), "9000", "8186", "NTR-AAAE-USA", "alpha.nds", "", "", "None", "0"}, Lines("alpha.nds"))
        Assert.Equal(New String() {"Gamma Game1>", "1.2", Path.Combine(Work, "pack.zip"), "12000", "11186", "NTR-CCCJ-JPN", "gamma.nds", "", "pack.zip", "None", "0"}, Lines("gamma.nds"))
        Assert.Equal(Lines.Keys, Form.ListViewQueue.Items.Cast(Of ListViewItem).Select(Function(Item) Item.Text))
        Assert.Equal("Queued", Form.ListViewQueue.Items(0).SubItems(1).Text)

        ' The Sync List node shows the queued games.
        SelectNode(Form, Form.TreeView1.Nodes("nodeSync"))
        Assert.Equal(New String() {"alpha.nds", "gamma.nds"}, Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) CStr(Cell(Form, Row, "colFileName"))).OrderBy(Function(N) N))

        ' A whole copy equals the game, from the .nds and from the .zip entry. Each game is shown
        ' Finished when its own copy ends.
        Dim Shown As New List(Of String)
        AddHandler Form.bwCopyDSX.ProgressChanged, Sub(Sender, Args)
                                                       If TypeOf Args.UserState Is Integer AndAlso Args.UserState = 100 Then Shown.Add(String.Join(" ", Form.ListViewQueue.Items.Cast(Of ListViewItem).Select(Function(Item) Item.SubItems(1).Text)))
                                                   End Sub
        Dim Drive As String = CopyQueue(Form, False)
        Assert.Equal(New String() {"Finished Queued", "Finished Finished"}, Shown)
        Assert.Equal(Alpha, File.ReadAllBytes(Path.Combine(Drive, "apps", "alpha.nds")))
        Assert.Equal(Gamma, File.ReadAllBytes(Path.Combine(Drive, "apps", "gamma.nds")))
        Assert.Equal(New String() {"100", "100"}, QueueLines.Values.Select(Function(Fields) Fields(10)))
        Assert.Equal(New String() {"Finished 100", "Finished 100"}, Form.ListViewQueue.Items.Cast(Of ListViewItem).Select(Function(Item) Item.SubItems(1).Text & " " & Item.SubItems(2).Text))

        ' The DS-X node lists what apps/ holds.
        SetField(Form, "DriveLetter", Drive)
        SelectNode(Form, Form.TreeView1.Nodes("nodeDSX"))
        Assert.Equal(New String() {"Alpha Game", "Gamma" & vbLf & "Game<1>"}, Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) CStr(Cell(Form, Row, "colGameTitle"))).OrderBy(Function(T) T))
        Assert.Equal(Path.Combine(Drive, "apps", "alpha.nds"), Cell(Form, RowOf(Form, "colGameTitle", "Alpha Game"), "colFullPath"))
        Form.Close()
    End Sub

    <Fact>
    Public Sub TrimmedCopyFromNdsAndZip()
        NewWorkFolder()
        Dim Alpha() As Byte = MakeRom("AAAE", "Alpha Game", 9000)
        Dim Gamma() As Byte = MakeRom("CCCJ", "Gamma Game", 12000)
        Dim Form As Form1 = QueueBoth(Alpha, Gamma, "Gamma Game")
        Dim Drive As String = CopyQueue(Form, True)
        Assert.Equal(Alpha.Take(8186), File.ReadAllBytes(Path.Combine(Drive, "apps", "alpha.nds")))
        Assert.Equal(Gamma.Take(11186), File.ReadAllBytes(Path.Combine(Drive, "apps", "gamma.nds")))

        ' A .zip that no longer holds the game: the error is shown and nothing is copied.
        Drive = CopyMissingEntry(Form, "Gamma Game", Sub() MakeZip("pack.zip", Entry("other.nds", Gamma)))
        Assert.Single(Errors)
        Assert.False(File.Exists(Path.Combine(Drive, "apps", "gamma.nds")))
        Form.Close()
    End Sub

    <Fact>
    Public Sub CopyFromRarWholeAndTrimmed()
        Dim Work As String = NewWorkFolder()
        Dim Two() As Byte = MakeRom("SSSK", "Rar Two", 20000)
        MakeRar(Path.Combine(Work, "games.rar"), Entry("one.nds", MakeRom("RRRE", "Rar One")), Entry("two.nds", Two))
        Dim Form As Form1 = StartForm()
        Scan(Form, Work)
        SelectRows(Form, "Rar Two")
        Form.btnQueue.PerformClick()
        Dim Drive As String = CopyQueue(Form, False)
        Assert.Equal(Two, File.ReadAllBytes(Path.Combine(Drive, "apps", "two.nds")))

        ' Queued again, copied trimmed to a fresh drive.
        File.WriteAllText("Transfer.lst", "")
        SelectRows(Form, "Rar Two")
        Form.btnQueue.PerformClick()
        Drive = CopyQueue(Form, True)
        Assert.Equal(Two.Take(20000 - 814), File.ReadAllBytes(Path.Combine(Drive, "apps", "two.nds")))
        Assert.Equal("Finished", Form.ListViewQueue.Items(0).SubItems(1).Text)

        ' A .rar that no longer holds the game: the error is shown and nothing is copied.
        Drive = CopyMissingEntry(Form, "Rar Two", Sub() MakeRar(Path.Combine(Work, "games.rar"), Entry("one.nds", Two)))
        Assert.Single(Errors)
        Assert.False(File.Exists(Path.Combine(Drive, "apps", "two.nds")))
        Form.Close()
    End Sub

End Class
