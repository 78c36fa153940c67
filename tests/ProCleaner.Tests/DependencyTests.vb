''' <summary>
''' Drives the dependency viewer page of the main window through its browse button and file dialog,
''' using small PE images written by PeImage and the program's own assembly. Each test gets a fresh
''' window from Viewer and queues answers to the modal boxes with Answer before the click that opens
''' them. It then reads the details grid, the imported dll grid and the function grid. Two tests
''' call the PE loader directly to check which dlls it lists and which import tables it refuses.
''' </summary>
Public Class DependencyTests
    Inherits Sandbox

    ''' <summary>
    ''' Gives a fresh main window with the Depends page selected and its dialog opening in this
    ''' test's root folder, so a browse never depends on a folder left by an earlier run.
    ''' </summary>
    Private Function Viewer() As ProCleaner.frmMain
        Dim frm As ProCleaner.frmMain = Main()
        frm.tabMain.SelectedTab = frm.tpDepends
        ' Mono's file dialog remembers its last folder, which the test then removes.
        Keep(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), ".mono", "mwf_config"))
        frm.ofdDepends.InitialDirectory = Root
        Return frm
    End Function

    ''' <summary>Browse, with the file typed into the dialog.</summary>
    Private Sub Browse(ByVal frm As ProCleaner.frmMain, ByVal sFile As String)
        ' The answer is queued first: its timer polls every 50 ms and clicks once the modal dialog
        ' opened by PerformClick appears.
        Answer("Open", sFile)
        frm.btnDependsBrowse.PerformClick()
    End Sub

    ''' <summary>
    ''' KERNEL32 gets two names then ordinal 17, and USER32 gets ordinal 5 then a name, so the tests
    ''' can check how names and ordinals are ordered.
    ''' </summary>
    Private Function Pe32(ByVal sName As String) As String
        Return PeImage.Write(Path.Combine(Root, sName), &H10B,
                             {"KERNEL32.dll", "GetTickCount", "ExitProcess", 17},
                             {"USER32.dll", 5, "MessageBoxA"})
    End Function

    <Fact>
    Public Sub BrowseShowsDetailsImportsAndTheFirstDllsFunctions()
        Dim frm As ProCleaner.frmMain = Viewer()
        Dim sFile As String = Pe32("app.exe")

        Browse(frm, sFile)

        Assert.Equal(sFile, frm.txtDependsFileName.Text)
        Assert.Contains(frm.gridDependsLeft.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(0).Value = "Full Filename" AndAlso r.Cells(1).Value = sFile)
        Assert.Contains(frm.gridDependsLeft.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(0).Value = "File Version")
        Assert.Equal({"KERNEL32.dll", "USER32.dll"}, Column(frm.gridDependsRightTop, 0))
        ' After a browse the first dll's functions are shown, with an ordinal written as "17
        ' (Ordinal)".
        Assert.Equal({"GetTickCount", "ExitProcess", "17 (Ordinal)"}, Column(frm.gridDependsRightBottom, 0))
        Assert.Equal("Functions Imported From 'KERNEL32.dll'", frm.gridDependsRightBottom.Columns(0).HeaderText)
    End Sub

    <Fact>
    Public Sub ClickOnADllListsItsFunctionsNamesFirst()
        Dim frm As ProCleaner.frmMain = Viewer()
        Browse(frm, Pe32("app.exe"))

        Click(frm.gridDependsRightTop, 1)

        ' Names come before ordinals: MessageBoxA is listed first although ordinal 5 precedes it
        ' in the table.
        Assert.Equal({"MessageBoxA", "5 (Ordinal)"}, Column(frm.gridDependsRightBottom, 0))
        Assert.Equal("Functions Imported From 'USER32.dll'", frm.gridDependsRightBottom.Columns(0).HeaderText)
    End Sub

    <Fact>
    Public Sub AFileThatIsNotPE32TellsWhyAndStillShowsItsDetails()
        Dim frm As ProCleaner.frmMain = Viewer()
        ' 200 bytes of text, which the loader refuses as not PE; a magic of &H20B makes the second
        ' file PE32+, which is refused too.
        Dim sText As String = WriteFile(Path.Combine(Root, "notes.txt"), Text.Encoding.ASCII.GetBytes(New String("x"c, 200)))
        Dim sPe64 As String = PeImage.Write(Path.Combine(Root, "app64.exe"), &H20B, {"KERNEL32.dll", "GetTickCount"})

        ' "OK" is queued before the browse, so it waits for the message box that follows the file
        ' dialog, and its text lands in Seen.
        Answer("OK") : Browse(frm, sText)
        Assert.Contains(frm.gridDependsLeft.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(1).Value = sText)
        Assert.Empty(frm.gridDependsRightTop.Rows)

        Answer("OK") : Browse(frm, sPe64)
        Assert.Contains(frm.gridDependsLeft.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(1).Value = sPe64)

        ' Each refused file shows one box, and its details grid is filled anyway.
        Assert.Equal(2, Seen.Count)
        Assert.Contains("File does not appear to be a valid PE iamge.", Seen(0))
        Assert.Contains("File is not a valid PE32 image.", Seen(1))
        Assert.All(Seen, Sub(s) Assert.Contains("DLL Imports will not be viewable.", s))
    End Sub

    <Fact>
    Public Sub ASecondFileReplacesTheFirstAndCancelChangesNothing()
        Dim frm As ProCleaner.frmMain = Viewer()
        Browse(frm, Pe32("first.exe"))
        ' The program's own assembly, a .NET image whose one import is _CorExeMain from
        ' mscoree.dll, with version 1.0.0.0.
        Dim sSecond As String = GetType(ProCleaner.frmMain).Assembly.Location
        Browse(frm, sSecond)

        ' Cancelling the dialog leaves the second file's details in place.
        Answer("Cancel")
        frm.btnDependsBrowse.PerformClick()

        Assert.Equal(sSecond, frm.txtDependsFileName.Text)
        Assert.Contains(frm.gridDependsLeft.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(0).Value = "File Version" AndAlso r.Cells(1).Value = "1.0.0.0")
        Assert.Equal({"mscoree.dll"}, Column(frm.gridDependsRightTop, 0))
        Assert.Equal({"_CorExeMain"}, Column(frm.gridDependsRightBottom, 0))
    End Sub

    <Fact>
    Public Sub TheTablesEmptyLastEntryIsNoDllAndAFileWithoutDllsShowsNone()
        ' PeImage writes one more zeroed 20-byte entry than there are dlls, and the loader ends
        ' the list there, so it names only the two dlls.
        Dim pe As New ProCleaner.modPEHeader.PE_COFF_HEADER()
        pe.LoadPEFile(Pe32("app.exe"))
        Assert.Equal({"KERNEL32.dll", "USER32.dll"}, pe.DllImports.Select(Function(d) d.Name))

        Dim frm As ProCleaner.frmMain = Viewer()
        ' With no dlls, the table is the empty entry alone, so both grids stay empty.
        Browse(frm, PeImage.Write(Path.Combine(Root, "none.exe"), &H10B))
        Assert.Empty(frm.gridDependsRightTop.Rows)
        Assert.Empty(frm.gridDependsRightBottom.Rows)
    End Sub

    <Fact>
    Public Sub AnImportTableOutsideTheSectionsOrMissingIsRefused()
        Dim sFile As String = Pe32("app.exe")
        Dim b() As Byte = File.ReadAllBytes(sFile)
        ' Going by PeImage's layout, the import directory's RVA starts at &H100 and its size at
        ' &H104; &H90 in the RVA's second byte turns &H2000 into &H9000, which lies inside no
        ' section.
        b(&H101) = &H90
        File.WriteAllBytes(sFile, b)
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Call New ProCleaner.modPEHeader.PE_COFF_HEADER().LoadPEFile(sFile))
        Assert.Equal("Invalid RVA adddress.", ex.Message)

        ' LoadPEFile closes its file, also when it refuses it, so the same file is written anew.
        b(&H101) = &H20 : b(&H104) = 0
        File.WriteAllBytes(sFile, b)
        ex = Assert.Throws(Of ArgumentException)(Sub() Call New ProCleaner.modPEHeader.PE_COFF_HEADER().LoadPEFile(sFile))
        Assert.Equal("No Import Table Found.", ex.Message)
    End Sub
End Class
