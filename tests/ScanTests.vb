Imports DS_X_Manager

''' <summary>
''' Job 2: scanning a ROM folder for .nds files and games inside .zip and .rar archives.
''' </summary>
Public Class ScanTests

    <Fact>
    Public Sub ScanListsNdsAndZipGamesWithIconsAndCache()
        Dim Work As String = NewWorkFolder()
        Dim Roms As String = Path.Combine(Work, "roms")
        ' The game in sub is found below, so this scan descends into subfolders.
        Directory.CreateDirectory(Path.Combine(Roms, "sub"))
        File.WriteAllBytes(Path.Combine(Roms, "alpha.nds"), MakeRom("AAAE", "Alpha Game", 9000))
        File.WriteAllBytes(Path.Combine(Roms, "sub", "beta.nds"), MakeRom("BBBP", "Beta Game", Version:=3))
        ' The readme.txt entry yields no row: three rows means only .nds files and .nds entries
        ' become games.
        MakeZip(Path.Combine(Roms, "pack.zip"), Entry("gamma.nds", MakeRom("CCCJ", "Gamma Game")), Entry("readme.txt", New Byte() {1, 2, 3}))
        Dim Form As Form1 = StartForm()
        Scan(Form, Roms)

        Assert.Equal(3, Form.DataGridView1.Rows.Count)
        Dim Alpha As DataGridViewRow = RowOf(Form, "colGameTitle", "Alpha Game")
        Assert.Equal("1.2", Cell(Form, Alpha, "colVersion"))
        Assert.Equal("NTR-AAAE-USA", Cell(Form, Alpha, "colGameCode"))
        ' Sizes are megabytes to two decimals with no leading zero: 9000 / 1048576, about 0.0086,
        ' rounds to .01, and so does the trimmed 8186.
        Assert.Equal("Trimmed: .01MB" & vbNewLine & "File: .01MB" & vbNewLine & "Card: 16.00MB", Cell(Form, Alpha, "colSize"))
        Assert.Equal(9000L, Cell(Form, Alpha, "colFileSizeLong"))
        ' The trimmed size is 814 bytes under the file size, the same difference the copy tests
        ' expect from a trimmed copy.
        Assert.Equal(9000L - 814, Cell(Form, Alpha, "colTrimSizeLong"))
        Assert.Equal(Path.Combine(Roms, "alpha.nds"), Cell(Form, Alpha, "colFullPath"))
        ' Folder is relative to the scanned root: empty at the root, and a leading separator plus
        ' the subfolder name below it.
        Assert.Equal("", Cell(Form, Alpha, "colFolder"))
        Assert.Equal("None", Cell(Form, Alpha, "colSaveProfile"))
        Assert.Equal("N/A", Cell(Form, Alpha, "colRating"))
        Dim Icon As Bitmap = Cell(Form, Alpha, "colGameIcon")
        ' Adjacent pixels 8 and 9 of the top row differ, so an icon shifted by one pixel fails;
        ' the pixel at 31,31 needs a full 32 by 32 image, and an alpha of 0 checks transparency.
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), Icon.GetPixel(9, 0))
        Assert.Equal(Color.FromArgb(255, 0, 255, 0), Icon.GetPixel(8, 0))
        Assert.Equal(0, Icon.GetPixel(0, 8).A)
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), Icon.GetPixel(31, 31))

        Dim Beta As DataGridViewRow = RowOf(Form, "colGameTitle", "Beta Game")
        ' Version 3 shows as "1.3", while Alpha, built without a Version argument, shows "1.2".
        Assert.Equal("1.3", Cell(Form, Beta, "colVersion"))
        ' The region follows the code's fourth letter: in these tests E gives USA, P EUR, J JPN
        ' and K KOR.
        Assert.Equal("NTR-BBBP-EUR", Cell(Form, Beta, "colGameCode"))
        Assert.Equal(Path.DirectorySeparatorChar & "sub", Cell(Form, Beta, "colFolder"))

        Dim Gamma As DataGridViewRow = RowOf(Form, "colGameTitle", "Gamma Game")
        Assert.Equal("NTR-CCCJ-JPN", Cell(Form, Gamma, "colGameCode"))
        Assert.Equal("pack.zip", Cell(Form, Gamma, "colZipRar"))
        Assert.Equal("gamma.nds", Cell(Form, Gamma, "colFileName"))
        ' For a game inside an archive, the full path is the archive, while colFileName holds the
        ' entry name.
        Assert.Equal(Path.Combine(Roms, "pack.zip"), Cell(Form, Gamma, "colFullPath"))
        ' The scan's end restores what the Refresh click locked: the caption, the tree and the
        ' path box.
        Assert.Equal("Ready", Form.StatusLabel.Text)
        Assert.Equal("Refresh", Form.btnROMRefresh.Text)
        Assert.True(Form.TreeView1.Enabled AndAlso Form.txtROMPath.Enabled)

        ' Same code and version with another banner on disk: the cached title stays, also in a
        ' new window.
        File.WriteAllBytes(Path.Combine(Roms, "alpha.nds"), MakeRom("AAAE", "Changed", 9000))
        MakeZip(Path.Combine(Roms, "pack.zip"), Entry("gamma.nds", MakeRom("CCCJ", "Changed too")))
        Form.Close()
        ' A new window reads the same cache, so cached titles live beyond the form instance.
        Form = StartForm()
        Scan(Form, Roms)
        Assert.Equal(New String() {"Alpha Game", "Beta Game", "Gamma Game"},
                     Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) CStr(Cell(Form, Row, "colGameTitle"))).OrderBy(Function(T) T))
        Form.Close()
    End Sub

    <Fact>
    Public Sub DamagedZipAddsNoRowAndScanGoesOn()
        Dim Work As String = NewWorkFolder()
        MakeZip(Path.Combine(Work, "bad.zip"), Entry("bad.nds", MakeRom("DDDE", "Bad Game", 200000)))
        ' The deflated data right after the local header is overwritten.
        Dim Bytes() As Byte = File.ReadAllBytes(Path.Combine(Work, "bad.zip"))
        ' 41 bytes, 40 to 80 inclusive, are set to 0xFF.
        For i As Integer = 40 To 80
            Bytes(i) = &HFF
        Next
        File.WriteAllBytes(Path.Combine(Work, "bad.zip"), Bytes)
        ' A game cut off before its banner.
        MakeZip(Path.Combine(Work, "short.zip"), Entry("short.nds", MakeRom("SHRE", "Short Game").Take(1024).ToArray))
        File.WriteAllBytes(Path.Combine(Work, "zeta.nds"), MakeRom("ZZZE", "Zeta Game"))
        Dim Form As Form1 = StartForm()
        Scan(Form, Work)
        ' Single requires exactly one row: neither broken archive adds one, and the scan still
        ' reaches zeta.nds.
        Assert.Equal("Zeta Game", Cell(Form, Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Single, "colGameTitle"))
        Form.Close()
    End Sub

    <Fact>
    Public Sub ScanListsGamesInRar()
        Dim Work As String = NewWorkFolder()
        MakeRar(Path.Combine(Work, "games.rar"), Entry("one.nds", MakeRom("RRRE", "Rar One")), Entry("two.nds", MakeRom("SSSK", "Rar Two", 20000)))
        Dim Form As Form1 = StartForm()
        Scan(Form, Work)
        ' Two rows, one per .nds entry in the single archive.
        Assert.Equal(2, Form.DataGridView1.Rows.Count)
        Dim Two As DataGridViewRow = RowOf(Form, "colGameTitle", "Rar Two")
        Assert.Equal("NTR-SSSK-KOR", Cell(Form, Two, "colGameCode"))
        Assert.Equal("games.rar", Cell(Form, Two, "colZipRar"))
        Assert.Equal("two.nds", Cell(Form, Two, "colFileName"))
        ' The size is the 20000 bytes the game was built with, not the archive's size.
        Assert.Equal(20000L, Cell(Form, Two, "colFileSizeLong"))
        Assert.Equal("NTR-RRRE-USA", Cell(Form, RowOf(Form, "colGameTitle", "Rar One"), "colGameCode"))
        Form.Close()
    End Sub

End Class
