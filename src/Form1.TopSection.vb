' Handles the top section of the main form: picking the ROM folder, filtering the grid by title,
' starting or stopping the background ROM scan, and saving the grid layout on close. Changing the
' path text turns the refresh button on or off, and that button starts the scan worker. While the
' scan runs, the same button cancels it. Closing asks both workers to cancel, then stores the
' path, column visibility and column order in My.Settings.
Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Top SECTION"

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' The dialog opens at the current path, and the chosen path is written back, which fires
        ' txtROMPath_TextChanged.
        fbdRomFolder.SelectedPath = txtROMPath.Text
        fbdRomFolder.ShowDialog()
        txtROMPath.Text = fbdRomFolder.SelectedPath
    End Sub

    Private Sub txtROMPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtROMPath.TextChanged
        ' Refresh is only allowed for a folder that exists.
        btnROMRefresh.Enabled = System.IO.Directory.Exists(txtROMPath.Text)
    End Sub

    Private Sub txtFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        ' Rows whose title does not hold the text, case ignored, are hidden.
        For Each odrRow As DataGridViewRow In DataGridView1.Rows
            ' Prefixing "" turns a Nothing cell value into an empty string before ToLower. An
            ' empty filter shows every row, since any string contains "".
            odrRow.Visible = ("" & odrRow.Cells(colGameTitle.Index).Value).ToLower.Contains(txtFilter.Text.ToLower)
        Next
        ' The status labels are recomputed after row visibility changes.
        RefreshStatusBarLabels()
    End Sub

    Private Sub btnROMRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnROMRefresh.Click
        ' The button text doubles as the running flag. CancelAsync only requests cancellation from
        ' the worker.
        If btnROMRefresh.Text = "Stop" Then
            bwRefreshROMs.CancelAsync()
        Else
            DataGridView1.Rows.Clear()
            ' The IsBusy check stops RunWorkerAsync from throwing on a worker that is still
            ' running.
            If Not bwRefreshROMs.IsBusy Then
                TreeView1.Enabled = False
                btnROMRefresh.Text = "Stop"
                txtROMPath.Enabled = False
                chkSubFolders.Enabled = False
                btnBrowse.Enabled = False
                bwRefreshROMs.RunWorkerAsync()
            End If
        End If
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' "temp" is relative to the current directory. Any error is swallowed so closing
            ' continues.
            File.Delete("temp")
        Catch

        End Try
        My.Settings.ROMPath = txtROMPath.Text
        My.Settings.colGameIconVisible = colGameIcon.Visible
        My.Settings.colGameTitleVisible = colGameTitle.Visible
        My.Settings.colVersionVisible = colVersion.Visible
        My.Settings.colSizeVisible = colSize.Visible
        My.Settings.colGameCodeVisible = colGameCode.Visible
        My.Settings.colFileNameVisible = colFileName.Visible
        My.Settings.colFolderVisible = colFolder.Visible
        My.Settings.colZipRarVisible = colZipRar.Visible
        My.Settings.colFullPathVisible = colFullPath.Visible
        My.Settings.colSaveProfileVisible = colSaveProfile.Visible
        My.Settings.colRatingVisible = colRating.Visible
        My.Settings.colCommentsVisible = colComments.Visible
        ' The order is saved as comma-separated DisplayIndex values listed in column-collection
        ' order. For example, "0,2,1" means column 1 is shown third and column 2 second. Columns
        ' with an index above 11 are not recorded.
        Dim order As String = DataGridView1.Columns(0).DisplayIndex
        For i As Integer = 1 To 11
            order &= "," & DataGridView1.Columns(i).DisplayIndex
        Next
        My.Settings.columnOrder = order
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' FormClosing runs before FormClosed. These calls only request cancellation and do not
        ' wait for the workers to stop.
        If bwCopyDSX.IsBusy Then bwCopyDSX.CancelAsync()
        If bwRefreshROMs.IsBusy Then bwRefreshROMs.CancelAsync()
    End Sub

#End Region

End Class
