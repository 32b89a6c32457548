Imports DS_X_Manager

''' <summary>
''' Jobs 3, 4 and 9: filter, column menu, Size sort and rating on scanned games.
''' </summary>
Public Class GridTests

    ''' <summary>
    ''' Three games whose byte sizes, 30000, 9000 and 200000, run in a different order from their
    ''' titles, so a sort by size cannot pass by keeping the scan order.
    ''' </summary>
    Private Function ScannedForm() As Form1
        Dim Work As String = NewWorkFolder()
        File.WriteAllBytes(Path.Combine(Work, "alpha.nds"), MakeRom("AAAE", "Alpha Game", 30000))
        File.WriteAllBytes(Path.Combine(Work, "beta.nds"), MakeRom("BBBP", "Beta Game", 9000))
        File.WriteAllBytes(Path.Combine(Work, "gamma.nds"), MakeRom("CCCJ", "Gamma Game", 200000))
        Dim Form As Form1 = StartForm()
        Scan(Form, Work)
        Return Form
    End Function

    ''' <summary>
    ''' A row of -1 gives the header cell's rectangle, so callers can aim at a column header;
    ''' integer halving picks the middle, e.g. a box at X 100 and width 81 gives X 140.
    ''' </summary>
    Private Function Center(ByVal Form As Form1, ByVal Column As String, ByVal Row As Integer) As Point
        Dim Box As Rectangle = Form.DataGridView1.GetCellDisplayRectangle(Form.DataGridView1.Columns(Column).Index, Row, False)
        Return New Point(Box.X + Box.Width \ 2, Box.Y + Box.Height \ 2)
    End Function

    ''' <summary>
    ''' Cells are read in the Rows collection's current order, so after a sort the array follows the
    ''' sorted order.
    ''' </summary>
    Private Function Column(ByVal Form As Form1, ByVal Name As String) As Object()
        Return Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) Cell(Form, Row, Name)).ToArray
    End Function

    <Fact>
    Public Sub FilterHidesOtherTitles()
        Dim Form As Form1 = ScannedForm()
        Form.DataGridView1.SelectAll()
        ' The mixed case checks that the match ignores case.
        Form.txtFilter.Text = "gAMMA"
        Assert.Equal(New String() {"Gamma Game"}, Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(Row) Row.Visible).Select(Function(Row) CStr(Cell(Form, Row, "colGameTitle"))))
        ' Only the visible selected row is counted: 200000 / 1024 = 195.3125, shown as 195.31 KB,
        ' while all three selected rows would give 239000 / 1024, about 233.40.
        Assert.Equal("195.31 KB Selected", Form.tslSelected.Text)
        Form.txtFilter.Text = ""
        ' An empty filter is contained in every title, so every row shows again.
        Assert.True(Form.DataGridView1.Rows.Cast(Of DataGridViewRow).All(Function(Row) Row.Visible))
        Form.Close()
    End Sub

    <Fact>
    Public Sub ColumnMenuShowsAndHidesColumns()
        Dim Form As Form1 = ScannedForm()
        Form.GameTitleToolStripMenuItem.PerformClick()
        Assert.False(Form.colGameTitle.Visible)
        Form.GameCodeToolStripMenuItem.PerformClick()
        Assert.True(Form.colGameCode.Visible)

        ' A right-click on a header opens the menu, checked by visibility.
        Form.colVersion.Visible = False
        ClickGrid(Form, MouseButtons.Right, Center(Form, "colSize", -1))
        Assert.True(Form.ctxtmnuROMListCol.Visible)
        ' Sequence equality needs equal lengths, so the menu holds exactly twelve items, one per
        ' leading column in column order, each checked when its column is visible.
        Assert.Equal(Form.DataGridView1.Columns.Cast(Of DataGridViewColumn).Take(12).Select(Function(C) C.Visible),
                     Form.ctxtmnuROMListCol.Items.Cast(Of ToolStripMenuItem).Select(Function(Item) Item.Checked))
        ' Version was hidden just before the click, so the checks reflect visibility at the moment
        ' the menu opens.
        Assert.False(Form.VersionToolStripMenuItem.Checked)
        Form.ctxtmnuROMListCol.Close()
        Form.Close()
    End Sub

    <Fact>
    Public Sub SizeHeaderSortsByByteCount()
        Dim Form As Form1 = ScannedForm()
        ' The Size column shows text, but the rows end in byte order, read from colFileSizeLong;
        ' the second click reverses it.
        ClickGrid(Form, MouseButtons.Left, Center(Form, "colSize", -1))
        Assert.Equal(New Object() {9000L, 30000L, 200000L}, Column(Form, "colFileSizeLong"))
        ClickGrid(Form, MouseButtons.Left, Center(Form, "colSize", -1))
        Assert.Equal(New Object() {200000L, 30000L, 9000L}, Column(Form, "colFileSizeLong"))
        Form.Close()
    End Sub

    <Fact>
    Public Sub RatingGoesToSelectedGamesOnly()
        Dim Form As Form1 = ScannedForm()
        SelectRows(Form, "Alpha Game", "Gamma Game")
        ' A right-click on a game that is not selected selects it alone and opens the game menu.
        Dim Beta As Integer = RowOf(Form, "colGameTitle", "Beta Game").Index
        ClickGrid(Form, MouseButtons.Right, Center(Form, "colGameTitle", Beta))
        Assert.True(Form.ctxtmnuROMListCell.Visible)
        Assert.Equal(New Integer() {Beta}, Form.DataGridView1.SelectedRows.Cast(Of DataGridViewRow).Select(Function(Row) Row.Index))
        Form.ctxtmnuROMListCell.Close()
        ' Beta alone is selected here, so this item rates only Beta, which then reads "1 Star".
        Form.Stars0ToolStripMenuItem.PerformClick()
        SelectRows(Form, "Alpha Game", "Gamma Game")
        Form.Stars5ToolStripMenuItem.PerformClick()
        ' Beta keeps its rating while Alpha and Gamma get five stars.
        Assert.Equal("1 Star", Cell(Form, RowOf(Form, "colGameTitle", "Beta Game"), "colRating"))
        Assert.Equal("5 Stars", Cell(Form, RowOf(Form, "colGameTitle", "Gamma Game"), "colRating"))
        Form.UnratedToolStripMenuItem.PerformClick()
        ' Clearing a rating gives the same "N/A" text that a fresh scan shows.
        Assert.Equal("N/A", Cell(Form, RowOf(Form, "colGameTitle", "Alpha Game"), "colRating"))

        ' Opening Rating checks the selected game's rating.
        SelectRows(Form, "Beta Game")
        Form.RatingMenuItem1.PerformClick()
        ' Exactly one rating item ends checked, the one whose text equals Beta's rating.
        Assert.Equal(New String() {"1 Star"}, Form.RatingMenuItem1.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(Item) Item.Checked).Select(Function(Item) Item.Text))
        Form.Close()
    End Sub

End Class
