Imports System.Reflection
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Checksum
Imports ICSharpCode.SharpZipLib.Zip
Imports DS_X_Manager

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh working folder, Form1 shown as the program shows it, event
''' pumping, and games and archives made on the spot.
''' </summary>
Public Module TestKit

    ''' <summary>
    ''' A new empty folder made the working directory, so Cache/, Transfer.lst and temp land there;
    ''' the settings go back to their defaults.
    ''' </summary>
    Public Function NewWorkFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "dsx-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Environment.CurrentDirectory = Folder
        DS_X_Manager.My.MySettings.Default.Reset()
        Return Folder
    End Function

    ''' <summary>
    ''' Creates and shows Form1, so Form1_Load runs, and waits for the first tree view.
    ''' </summary>
    Friend Function StartForm() As Form1
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim Form As New Form1()
        Form.Show()
        PumpUntil(Function() Not Form.bwTreeViewSelect.IsBusy)
        Return Form
    End Function

    Public Sub PumpUntil(ByVal Done As Func(Of Boolean))
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(60)
        Do Until Done()
            If DateTime.Now > Deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(5)
        Loop
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Scans Folder (subfolders included) through the ROM Folder box and Refresh.
    ''' </summary>
    Friend Sub Scan(ByVal Form As Form1, ByVal Folder As String)
        Form.txtROMPath.Text = Folder
        Form.chkSubFolders.Checked = True
        Form.btnROMRefresh.PerformClick()
        PumpUntil(Function() Not Form.bwRefreshROMs.IsBusy)
    End Sub

    Friend Sub SelectNode(ByVal Form As Form1, ByVal Node As TreeNode)
        Form.TreeView1.SelectedNode = Node
        PumpUntil(Function() Not Form.bwTreeViewSelect.IsBusy)
    End Sub

    Friend Function Cell(ByVal Form As Form1, ByVal Row As DataGridViewRow, ByVal Column As String) As Object
        Return Row.Cells(Form.DataGridView1.Columns(Column).Index).Value
    End Function

    ''' <summary>
    ''' The grid row whose Column holds Value.
    ''' </summary>
    Friend Function RowOf(ByVal Form As Form1, ByVal Column As String, ByVal Value As Object) As DataGridViewRow
        Return Form.DataGridView1.Rows.Cast(Of DataGridViewRow).Single(Function(Row) Value.Equals(Cell(Form, Row, Column)))
    End Function

    Friend Sub SelectRows(ByVal Form As Form1, ByVal ParamArray Titles() As String)
        Form.DataGridView1.ClearSelection()
        For Each Title As String In Titles
            RowOf(Form, "colGameTitle", Title).Selected = True
        Next
    End Sub

    Friend Sub SetField(ByVal Form As Form1, ByVal Name As String, ByVal Value As Object)
        GetType(Form1).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, Value)
    End Sub

    ''' <summary>
    ''' A click with the mouse at Point of the grid, as Windows Forms raises it.
    ''' </summary>
    Friend Sub ClickGrid(ByVal Form As Form1, ByVal Button As MouseButtons, ByVal Point As Point)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(Form.DataGridView1, New Object() {New MouseEventArgs(Button, 1, Point.X, Point.Y, 0)})
    End Sub

    ''' <summary>
    ''' A game: code at 12, card size at 20, version bytes at 0x1E/0x1F (joined as text: 0 and
    ''' Version), banner offset at 0x68, trimmed size less 186 at 0x80. The banner at 0x1000
    ''' holds the English title and an icon whose pixels are palette colour 1 (red), but for
    ''' pixel (8, 0), colour 2 (green), and pixel (0, 8), colour 0 (transparent). The rest of the
    ''' file is a byte pattern.
    ''' </summary>
    Public Function MakeRom(ByVal Code As String, ByVal Title As String, Optional ByVal Size As Integer = 8192,
                            Optional ByVal Version As Byte = 2, Optional ByVal CardSize As Byte = 7) As Byte()
        Dim Rom(Size - 1) As Byte
        For i As Integer = 0 To Size - 1
            Rom(i) = CByte(i Mod 251)
        Next
        Array.Clear(Rom, 0, &H1000 + 2112)
        Text.Encoding.ASCII.GetBytes(Code).CopyTo(Rom, 12)
        Rom(20) = CardSize
        Rom(&H1F) = Version
        BitConverter.GetBytes(&H1000).CopyTo(Rom, &H68)
        BitConverter.GetBytes(Size - 1000).CopyTo(Rom, &H80)
        For i As Integer = 0 To 511
            Rom(&H1000 + 32 + i) = &H11
        Next
        Rom(&H1000 + 32 + 32) = &H12
        Rom(&H1000 + 32 + 128) = &H10
        BitConverter.GetBytes(CUShort(31)).CopyTo(Rom, &H1000 + 544 + 2)
        BitConverter.GetBytes(CUShort(31 << 5)).CopyTo(Rom, &H1000 + 544 + 4)
        Text.Encoding.Unicode.GetBytes(Title).CopyTo(Rom, &H1000 + 832)
        Return Rom
    End Function

    ''' <summary>
    ''' A .zip holding the given entries, deflated.
    ''' </summary>
    Public Sub MakeZip(ByVal FileName As String, ByVal ParamArray Entries() As KeyValuePair(Of String, Byte()))
        Using Zip As New ZipOutputStream(File.Create(FileName))
            For Each Entry As KeyValuePair(Of String, Byte()) In Entries
                Zip.PutNextEntry(New ZipEntry(Entry.Key) With {.Size = Entry.Value.Length})
                Zip.Write(Entry.Value, 0, Entry.Value.Length)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A stored RAR 4 archive: marker, main header, a file header (flag 0x8000, method 0x30) and
    ''' the bytes of each entry, end block. Each header's CRC is the low 16 bits of the CRC-32 of
    ''' the header from its type byte.
    ''' </summary>
    Public Sub MakeRar(ByVal FileName As String, ByVal ParamArray Entries() As KeyValuePair(Of String, Byte()))
        Using Output As New MemoryStream
            Output.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, &H7, 0}, 0, 7)
            RarBlock(Output, New Byte() {&H73, 0, 0, 13, 0, 0, 0, 0, 0, 0, 0})
            For Each Entry As KeyValuePair(Of String, Byte()) In Entries
                Dim Name() As Byte = Text.Encoding.ASCII.GetBytes(Entry.Key)
                Dim Crc As New Crc32()
                Crc.Update(Entry.Value)
                Dim Header As New List(Of Byte)({&H74, 0, &H80})
                Header.AddRange(BitConverter.GetBytes(CUShort(32 + Name.Length)))
                Header.AddRange(BitConverter.GetBytes(Entry.Value.Length))
                Header.AddRange(BitConverter.GetBytes(Entry.Value.Length))
                Header.Add(0)
                Header.AddRange(BitConverter.GetBytes(CUInt(Crc.Value)))
                Header.AddRange(BitConverter.GetBytes(&H50210000))
                Header.AddRange(New Byte() {20, &H30})
                Header.AddRange(BitConverter.GetBytes(CUShort(Name.Length)))
                Header.AddRange(BitConverter.GetBytes(&H20))
                Header.AddRange(Name)
                RarBlock(Output, Header.ToArray)
                Output.Write(Entry.Value, 0, Entry.Value.Length)
            Next
            RarBlock(Output, New Byte() {&H7B, 0, &H40, 7, 0})
            File.WriteAllBytes(FileName, Output.ToArray)
        End Using
    End Sub

    Private Sub RarBlock(ByVal Output As MemoryStream, ByVal Header() As Byte)
        Dim Crc As New Crc32()
        Crc.Update(Header)
        Output.Write(BitConverter.GetBytes(CUShort(Crc.Value And &HFFFF)), 0, 2)
        Output.Write(Header, 0, Header.Length)
    End Sub

    Public Function Entry(ByVal Name As String, ByVal Data() As Byte) As KeyValuePair(Of String, Byte())
        Return New KeyValuePair(Of String, Byte())(Name, Data)
    End Function

End Module
