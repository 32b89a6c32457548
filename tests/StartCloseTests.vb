Imports DS_X_Manager

''' <summary>
''' Jobs 1 and 10: what Form1_Load sets up from My.Settings, and what closing stores there.
''' </summary>
Public Class StartCloseTests

    <Fact>
    Public Sub StartAppliesSettings()
        ' NewWorkFolder comes first because it resets the settings and moves the working
        ' directory, so the values set below survive and Transfer.lst lands in the new folder.
        Dim Work As String = NewWorkFolder()
        Dim Settings As DS_X_Manager.My.MySettings = DS_X_Manager.My.MySettings.Default
        Settings.colSizeVisible = False
        Settings.colGameCodeVisible = True
        ' Each entry is the DisplayIndex of the grid column at that position, so "1,0" swaps the
        ' first two columns and "11,10" swaps the last two; the sorted names in the next assertion
        ' follow from this.
        Settings.columnOrder = "1,0,2,3,4,5,6,7,8,9,11,10"
        Settings.ROMPath = Work
        ' Transfer.lst starts with content here so the later assertion can show that startup
        ' empties it.
        File.WriteAllText("Transfer.lst", "left<#>from<#>before")
        Dim Form As Form1 = StartForm()
        Assert.StartsWith("DS-X Manager v", Form.Text)
        Assert.False(Form.colSize.Visible)
        Assert.True(Form.colGameCode.Visible)
        Assert.False(Form.SizeToolStripMenuItem.Checked)
        Assert.Equal(New String() {"colGameTitle", "colGameIcon", "colVersion", "colSize", "colGameCode", "colFileName", "colFolder", "colZipRar", "colFullPath", "colSaveProfile", "colComments", "colRating"},
                     Form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Take(12).OrderBy(Function(C) C.DisplayIndex).Select(Function(C) C.Name))
        Assert.Equal(Work, Form.txtROMPath.Text)
        Assert.True(Form.btnROMRefresh.Enabled)
        Assert.NotEmpty(Form.cboDSX.Items)
        Assert.Equal("nodeAll", Form.TreeView1.SelectedNode.Name)
        Assert.Equal("", File.ReadAllText("Transfer.lst"))
        Assert.Empty(Form.ListViewQueue.Items)
        Form.Close()
    End Sub

    <Fact>
    Public Sub CloseStoresColumnsAndDeletesTemp()
        Dim Work As String = NewWorkFolder()
        Dim Form As Form1 = StartForm()
        ' temp is created after startup, so only closing can remove it.
        File.WriteAllText("temp", "unpacked")
        Form.txtROMPath.Text = Work
        Form.colRating.Visible = False
        Form.colFolder.Visible = True
        Form.colVersion.DisplayIndex = 0
        ' The expected string is built in the same format as columnOrder, taking every
        ' DisplayIndex after the colVersion move has shifted the others.
        Dim Order As String = String.Join(",", Form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Take(12).Select(Function(C) C.DisplayIndex))
        Form.QuitToolStripMenuItem.PerformClick()
        Dim Settings As DS_X_Manager.My.MySettings = DS_X_Manager.My.MySettings.Default
        Assert.False(File.Exists("temp"))
        Assert.Equal(Work, Settings.ROMPath)
        Assert.False(Settings.colRatingVisible)
        Assert.True(Settings.colFolderVisible)
        ' Nothing changed colGameTitle, so this checks that visible columns are still stored as
        ' True.
        Assert.True(Settings.colGameTitleVisible)
        Assert.Equal(Order, Settings.columnOrder)
    End Sub

End Class
