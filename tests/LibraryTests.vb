Imports DS_X_Manager

''' <summary>
''' Job 8: the tree view and My Library, and job 9's rating as the library keeps it.
''' </summary>
Public Class LibraryTests

    ''' <summary>
    ''' Titles are sorted so the assertions do not depend on the grid's row order.
    ''' </summary>
    Private Function Titles(ByVal Form As Form1) As String()
        Return Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(Row) CStr(Cell(Form, Row, "colGameTitle"))).OrderBy(Function(T) T).ToArray
    End Function

    ''' <summary>
    ''' Each step matches a child by Name or by Text; Single fails the test on a missing or
    ''' ambiguous step, and an empty path returns nodeMyLib itself.
    ''' </summary>
    Private Function LibraryNode(ByVal Form As Form1, ByVal ParamArray Path() As String) As TreeNode
        Dim Node As TreeNode = Form.TreeView1.Nodes("nodeMyLib")
        For Each Name As String In Path
            Node = Node.Nodes.Cast(Of TreeNode).Single(Function(Child) Child.Name = Name OrElse Child.Text = Name)
        Next
        Return Node
    End Function

    <Fact>
    Public Sub LibraryNodesAndOverrideDatabase()
        Dim Work As String = NewWorkFolder()
        File.WriteAllBytes(Path.Combine(Work, "alpha.nds"), MakeRom("AAAE", "Alpha Game"))
        File.WriteAllBytes(Path.Combine(Work, "beta.nds"), MakeRom("BBBP", "Beta Game", CardSize:=8))
        Dim Form As Form1 = StartForm()
        ' Before any scan or save the grid is empty.
        Assert.Empty(Titles(Form))
        Scan(Form, Work)
        SelectRows(Form, "Alpha Game", "Beta Game")
        Form.AddToMyLibraryToolStripMenuItem.PerformClick()
        ' Adding the same selection twice still leaves two games under nodeAll below, so a
        ' repeated add does not duplicate entries.
        Form.AddToMyLibraryToolStripMenuItem.PerformClick()
        SelectRows(Form, "Beta Game")
        Form.Stars4ToolStripMenuItem.PerformClick()

        SelectNode(Form, LibraryNode(Form, "nodeAll"))
        Assert.Equal(New String() {"Alpha Game", "Beta Game"}, Titles(Form))
        Assert.IsType(Of Bitmap)(Cell(Form, Form.DataGridView1.Rows(0), "colGameIcon"))
        ' A new selection while the last one is still gathered replaces it.
        Form.TreeView1.SelectedNode = LibraryNode(Form)
        SelectNode(Form, LibraryNode(Form, "By Region", "nodeRegP"))
        Assert.Equal(New String() {"Beta Game"}, Titles(Form))
        SelectNode(Form, LibraryNode(Form, "By Rating", "nodeStars4"))
        Assert.Equal(New String() {"Beta Game"}, Titles(Form))
        SelectNode(Form, LibraryNode(Form, "By Rating", "nodeStarsNull"))
        Assert.Equal(New String() {"Alpha Game"}, Titles(Form))
        ' Beta, built with CardSize 8, lands under the node labelled 32MB, and Alpha does not.
        SelectNode(Form, LibraryNode(Form, "By Card Size", "32MB"))
        Assert.Equal(New String() {"Beta Game"}, Titles(Form))
        SelectNode(Form, LibraryNode(Form, "nodeCustom"))
        Assert.Empty(Titles(Form))

        ' Override Database is offered only while My Library is shown.
        Form.FileToolStripMenuItem.PerformClick()
        Assert.True(Form.SaveDataBaseToolStripMenuItem.Enabled)
        ' The saved database is what the restarted window reads below, with Beta's 4-star rating
        ' kept.
        Form.SaveDataBaseToolStripMenuItem.PerformClick()
        SelectNode(Form, Form.TreeView1.Nodes("nodeSearch"))
        Assert.Empty(Titles(Form))
        Form.FileToolStripMenuItem.PerformClick()
        ' With nodeSearch selected, the same menu item is disabled again.
        Assert.False(Form.SaveDataBaseToolStripMenuItem.Enabled)
        Form.Close()

        Form = StartForm()
        ' The new window lists the saved games without any scan.
        Assert.Equal(New String() {"Alpha Game", "Beta Game"}, Titles(Form))
        Assert.Equal("4 Stars", Cell(Form, RowOf(Form, "colGameTitle", "Beta Game"), "colRating"))
        Form.Close()
    End Sub

    <Fact>
    Public Sub AddPutsNodeUnderCustom()
        NewWorkFolder()
        Dim Form As Form1 = StartForm()
        Form.ToolStripMenuItem1.PerformClick()
        ' One click adds exactly one child below nodeCustom.
        Assert.Equal(1, LibraryNode(Form, "nodeCustom").Nodes.Count)
        Form.Close()
    End Sub

End Class
