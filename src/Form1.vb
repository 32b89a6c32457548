' Holds the state of a form that shows files in a tree view and a grid, and binds unrar.dll so
' that files inside RAR archives can be read without extracting them to disk first. A scan feeds
' unpacked bytes into RARData through RARCBReadPeek until the 511-byte header and the 2112-byte
' block at the offset stored in that header are both captured, and then it stops unrar. A copy
' streams every unpacked block through RARCBReadCopy into a file named temp and reports progress
' on a background worker. Both callbacks need RARData, RARHeader, RARBanner and RARFileSizeLong to
' be prepared before unpacking starts.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run before any control field below is used, because it is what
    ''' creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, not from a finalizer; the
        ' base form is disposed in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls; the designer assigns them.
    ''' </summary>
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents AddToMyLibraryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProfileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RatingMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars5ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars3ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Stars1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnratedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxtmnuSaveProfile As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxtmnuCustomNode As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Runs tree-view selection work off the UI thread.
    ''' </summary>
    Friend WithEvents bwTreeViewSelect As System.ComponentModel.BackgroundWorker
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveDataBaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents pnlSearch As System.Windows.Forms.Panel
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents VersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FullPathToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProfileToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RatingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CommentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The grid columns hold display values and raw Long sizes side by side, so sorting can use
    ''' numbers instead of formatted text.
    ''' </summary>
    Friend WithEvents colGameIcon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colGameTitle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGameCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFileName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFolder As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colZipRar As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFullPath As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSaveProfile As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRating As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComments As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTrimSizeLong As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFileSizeLong As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' Shared stream for reading a file's bytes; whoever opens it must close it before another file
    ''' is read.
    ''' </summary>
    Private ROMReader As System.IO.FileStream

    ''' <summary>
    ''' VB arrays are declared by upper bound, so this holds 4 bytes, TitleA holds 256, IconTile 512
    ''' and IconPalette 32.
    ''' </summary>
    Private GameCode(3) As Byte
    Private CardSize As Byte
    Private RomVersion As Integer
    ''' <summary>
    ''' Four string pieces next to the Long they help build; the same pattern is used for
    ''' BannerOffsetA.
    ''' </summary>
    Private TrimSizeA(3) As String
    Private TrimSize As Long
    Private BannerOffsetA(3) As String
    Private BannerOffset As Long
    Private TitleA(255) As Byte
    Private GameTitle As String
    Private IconTile(511) As Byte
    Private IconPalette(31) As Byte
    Private GameIcon As Bitmap

    ''' <summary>
    ''' Stays Nothing until a destination is picked; the running totals start at zero.
    ''' </summary>
    Private DriveLetter As String = Nothing
    Private TotalSelected As Long = 0
    Private TotalAvailable As Long = 0
    Private TotalNeeded As Long = 0
    Private QueuePos As Integer
    Private QueueRow As Integer
    ''' <summary>
    ''' Sort direction for the size column, flipped on each sort; ascending comes first.
    ''' </summary>
    Private colSizeAsc As Boolean = True
    Private SelectedNode As TreeNode
    ''' <summary>
    ''' Two-dimensional library table, unallocated until it is sized with ReDim.
    ''' </summary>
    Private MyLibrary(,) As String
    Private DisplayedLibrary As Boolean = False

#Region "RAR Information via DLL"
    ''' <summary>
    ''' unrar.dll result codes; 0 means success, matching FileErrors.ERAR_SUCCESS below.
    ''' </summary>
    Const ERAR_END_ARCHIVE As Integer = 10
    Const ERAR_NO_MEMORY As Integer = 11
    Const ERAR_BAD_DATA As Integer = 12
    Const ERAR_BAD_ARCHIVE As Integer = 13
    Const ERAR_UNKNOWN_FORMAT As Integer = 14
    Const ERAR_EOPEN As Integer = 15
    Const ERAR_ECREATE As Integer = 16
    Const ERAR_ECLOSE As Integer = 17
    Const ERAR_EREAD As Integer = 18
    Const ERAR_EWRITE As Integer = 19
    Const ERAR_SMALL_BUF As Integer = 20

    ''' <summary>
    ''' Open modes: listing reads headers only, and extract mode lets RARProcessFile unpack data.
    ''' </summary>
    Const RAR_OM_LIST As Integer = 0
    Const RAR_OM_EXTRACT As Integer = 1

    ''' <summary>
    ''' RARProcessFile operations; RAR_TEST unpacks through the callback without writing a file,
    ''' which is how the read callbacks receive data.
    ''' </summary>
    Const RAR_SKIP As Integer = 0
    Const RAR_TEST As Integer = 1
    Const RAR_EXTRACT As Integer = 2

    ''' <summary>
    ''' Callback message codes; only UCM_PROCESSDATA is handled by the callbacks in this form.
    ''' </summary>
    Const UCM_CHANGEVOLUME As Integer = 0
    Const UCM_PROCESSDATA As Integer = 1
    Const UCM_NEEDPASSWORD As Integer = 2

    Const RAR_VOL_ASK As Integer = 0
    Const RAR_VOL_NOTIFY As Integer = 1

    ''' <summary>
    ''' DLL name resolved by the normal Windows search order, so unrar.dll must sit beside the
    ''' program or on the path.
    ''' </summary>
    Const MYLIB As String = "unrar.dll"
    ''' <summary>
    ''' Upper bound -1 gives an empty array, so the first appended block starts at index 0; it must
    ''' be reset to this before each scan, or bytes left over from the previous archive would shift
    ''' the header.
    ''' </summary>
    Dim RARData(-1) As Byte
    Dim RARHeader(510) As Byte
    Dim RARBanner(2111) As Byte
    ''' <summary>
    ''' Total unpacked size used as the divisor for copy progress; it must be set before a copy
    ''' starts.
    ''' </summary>
    Dim RARFileSizeLong As Long = 0

    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RARReadHeader(ByVal hArcData As IntPtr, ByRef HeaderData As RARHeaderData) As Integer : End Function
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RARReadHeaderEx(ByVal hArcData As IntPtr, ByRef HeaderData As RARHeaderDataEx) As Integer : End Function
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RAROpenArchive(ByRef ArchiveData As RAROpenArchiveData) As IntPtr : End Function
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RAROpenArchiveEx(ByRef ArchiveData As RAROpenArchiveDataEx) As IntPtr : End Function
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RARCloseArchive(ByVal hArcData As IntPtr) As Integer : End Function
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RARProcessFile(ByVal hArcData As IntPtr, ByVal Operation As Integer, _
       ByVal DestPath As String, ByVal DestName As String) As Integer : End Function

    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Sub RARSetPassword(ByVal hArcData As IntPtr, ByVal Password As String) 'Not sure if necessary
    End Sub
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function RARGetDllVersion() As Integer
    End Function
    ''' <summary>
    ''' The delegate passed here must stay referenced for as long as the archive is open, or the
    ''' garbage collector could free it while unrar still calls it.
    ''' </summary>
    <DllImport(MYLIB, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Sub RARSetCallback(ByVal hArcData As IntPtr, ByVal EP As RARCallBack, ByVal UserData As Long) 'Not sure if necessary
    End Sub

    ''' <summary>
    ''' The structures below follow unrar.dll's documented layout field for field; the wide names
    ''' are 16-bit characters, as on Windows.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure RARHeaderData
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public ArcName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public FileName As String
        Public Flags As Integer
        Public PackSize As Integer
        Public UnpSize As Integer
        Public HostOS As Integer
        Public FileCRC As Integer
        Public FileTime As Integer
        Public UnpVer As Integer
        Public Method As Integer
        Public FileAttr As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public CmtBuf As String
        Public CmtBufSize As Integer
        Public CmtSize As Integer
        Public CmtState As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure RARHeaderDataEx
        ''' <summary>
        ''' Each wide-name buffer takes 2048 bytes, which is 1024 two-byte characters, the same
        ''' length as the narrow name before it.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public ArcName As String
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2048)> Public ArcNameW As Byte()
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public FileName As String
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=2048)> Public FileNameW As Byte()
        Public Flags As Integer
        Public PackSize As Integer
        ''' <summary>
        ''' Sizes come as 32-bit low and high halves; the full value is High * 2^32 plus Low read as
        ''' unsigned, for example High 1 with Low 0 gives 4294967296.
        ''' </summary>
        Public PackSizeHigh As Integer
        Public UnpSize As Integer
        Public UnpSizeHigh As Integer
        Public HostOS As Integer
        Public FileCRC As Integer
        Public FileTime As Integer
        Public UnpVer As Integer
        Public Method As Integer
        Public FileAttr As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public CmtBuf As String
        Public CmtBufSize As Integer
        Public CmtSize As Integer
        Public CmtState As Integer
        ''' <summary>
        ''' Padding that keeps the managed layout the same size the DLL writes into.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1024)> Public Reserved As Integer()
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure RAROpenArchiveData
        <MarshalAs(UnmanagedType.LPStr)> Public ArcName As String
        Public OpenMode As Integer
        Public OpenResult As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public CmtBuf As String
        Public CmtBufSize As Integer
        Public CmtSize As Integer
        Public CmtState As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure RAROpenArchiveDataEx
        <MarshalAs(UnmanagedType.LPStr)> Public ArcName As String
        <MarshalAs(UnmanagedType.LPWStr)> Public ArcNameW As String
        Public OpenMode As Integer
        Public OpenResult As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public CmtBuf As String
        Public CmtBufSize As Integer
        Public CmtSize As Integer
        Public CmtState As Integer
        Public Flags As Integer
        ''' <summary>
        ''' Reserved space the DLL expects; the array must be allocated at 32 elements before
        ''' marshalling.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Public Reserved As Integer()
    End Structure

    ''' <summary>
    ''' unrar.dll calls this with a UCM_ message; for UCM_PROCESSDATA, P1 points at the unpacked
    ''' block and P2 is its length. Returning -1 stops the unpacking.
    ''' </summary>
    Private Delegate Function RARCallBack(ByVal msg As Integer, ByVal UserData As IntPtr, ByVal P1 As IntPtr, ByVal P2 As IntPtr) As Integer

    ''' <summary>
    ''' One archive entry as listed; a Structure, so each Add to a Collection keeps its own copy.
    ''' </summary>
    Private Structure RAREntry
        Public FileName As String
        Public FileNameW As String
        ''' <summary>
        ''' Long fields can hold the combined high and low sizes from RARHeaderDataEx.
        ''' </summary>
        Public PackSize As Long
        Public UnpSize As Long
        Public FileCRC As Integer
    End Structure

    ''' <summary>
    ''' Enum values point back at the constants, so both names always agree.
    ''' </summary>
    Private Enum FileOpenMode
        RARModeFileList = RAR_OM_LIST
        RARModeExtract = RAR_OM_EXTRACT
    End Enum

    Private Enum FileOperation
        RARSkip = RAR_SKIP
    End Enum

    Private Enum FileErrors
        ERAR_SUCCESS = 0
    End Enum

    ''' <summary>
    ''' Scan callback: gathers the unpacked bytes until the header and the banner it points at
    ''' (little-endian offset at header 0x68) are both in hand, then stops the unpacking.
    ''' </summary>
    Private Function RARCBReadPeek(ByVal msg As Integer, ByVal UserData As IntPtr, ByVal P1 As IntPtr, ByVal P2 As IntPtr) As Integer
        If msg = UCM_PROCESSDATA Then
            ' Each block grows the buffer by P2 bytes; ReDim Preserve copies what is already
            ' there, so the cost grows with every block until the scan stops.
            Dim OldLength As Integer = RARData.Length
            ReDim Preserve RARData(OldLength + P2.ToInt32 - 1)
            Marshal.Copy(P1, RARData, OldLength, P2.ToInt32)
            ' Nothing is parsed until at least 511 bytes have arrived, since the offset sits at
            ' 0x68 inside the header.
            If RARData.Length >= RARHeader.Length Then
                Array.Copy(RARData, RARHeader, RARHeader.Length)
                ' Widened to Long so that Offset plus 2112 cannot overflow Integer.
                Dim Offset As Long = BitConverter.ToUInt32(RARHeader, &H68)
                ' Example: with an offset of 32768 the scan needs 34880 bytes, so 16384-byte
                ' blocks stop it after the third block (49152 bytes); until then the header is
                ' copied again on each block.
                If RARData.Length >= Offset + RARBanner.Length Then
                    Array.Copy(RARData, Offset, RARBanner, 0, RARBanner.Length)
                    Return -1
                End If
            End If
        End If
        ' Any other message, or too few bytes so far, keeps unrar going; if the banner is never
        ' reached, the whole entry ends up in RARData.
        Return 1
    End Function

    ''' <summary>
    ''' Copy callback: appends each unpacked block to temp and reports the share of
    ''' RARFileSizeLong written so far.
    ''' </summary>
    Private Function RARCBReadCopy(ByVal msg As Integer, ByVal UserData As IntPtr, ByVal P1 As IntPtr, ByVal P2 As IntPtr) As Integer
        If msg = UCM_PROCESSDATA Then
            ' Copied out at once because P1 is only valid during this call.
            Dim Block(P2.ToInt32 - 1) As Byte
            Marshal.Copy(P1, Block, 0, Block.Length)
            ' The relative name resolves against the current directory, and Append mode adds to
            ' any temp file already there, so it must be removed before a new copy.
            Using TempFile As New FileStream("temp", FileMode.Append, FileAccess.Write)
                TempFile.Write(Block, 0, Block.Length)
                ' The file's length after the write is the total written so far, for example
                ' 2000000 of 8000000 bytes reports 25; the percentage travels as user state with
                ' code 0.
                bwCopyDSX.ReportProgress(0, TempFile.Length / RARFileSizeLong * 100)
            End Using
            ' A second report with code 1 carries status text rather than a number.
            bwCopyDSX.ReportProgress(1, "Extracting")
        End If
        ' Always continues, so unrar delivers the entry in full.
        Return 1
    End Function

#End Region

End Class
