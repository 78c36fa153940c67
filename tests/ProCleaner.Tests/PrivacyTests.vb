Imports Microsoft.Win32

''' <summary>
''' Drives the privacy options of the main window against registry values and files set up in the
''' sandbox's folders. The tests check the option tree, the scanned list and its report, and what a
''' clean leaves behind.
''' </summary>
Public Class PrivacyTests
    Inherits Sandbox

    Private Const EXPLORER As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\"
    Private Const WINZIP As String = "Software\Nico Mak Computing\WinZip\filemenu"
    Private Const PICOZIP As String = "Software\PicoZip\Folders"
    ''' <summary>
    ''' These are read after the Sandbox constructor has pointed the variables at this test's own
    ''' new folders, so each of the three starts empty.
    ''' </summary>
    Private ReadOnly sCache As String = System.Environment.GetEnvironmentVariable("WININET_CACHE")
    Private ReadOnly sTemp As String = System.Environment.GetEnvironmentVariable("TEMP")
    Private ReadOnly sWindows As String = System.Environment.GetEnvironmentVariable("WINDIR")
    ''' <summary>
    ''' A history entry has no local file, so it is counted at the marshalled size of this
    ''' structure, as the expected rows and totals below assume.
    ''' </summary>
    Private ReadOnly iEntrySize As Integer = Runtime.InteropServices.Marshal.SizeOf(GetType(ProCleaner.modIE.INTERNET_CACHE_ENTRY_INFOA))

    ''' <summary>
    ''' MakeKey records a delete only for a key it had to make, so keys already present stay in
    ''' place after the test.
    ''' </summary>
    Public Sub New()
        ' The Explorer keys that Windows always has.
        MakeKey(Registry.CurrentUser, EXPLORER & "RunMRU")
        MakeKey(Registry.CurrentUser, EXPLORER & "RecentDocs")
    End Sub

    ''' <summary>Fills the URL cache: each entry is its URL and the content of its local file, if any.</summary>
    Private Sub Cache(ByVal ParamArray entries()() As String)
        ' Writes the index the cache reader takes, one line per entry: the URL, a tab, the local
        ' file or nothing, a tab, a fixed third field and a newline.
        Dim index As New Text.StringBuilder()
        For i As Integer = 0 To entries.Length - 1
            Dim sFile As String = ""
            If entries(i).Length > 1 Then sFile = WriteFile(Path.Combine(sCache, "entry" & i), Text.Encoding.ASCII.GetBytes(entries(i)(1)))
            index.Append(entries(i)(0) & vbTab & sFile & vbTab & "1765800000" & vbLf)
        Next
        File.WriteAllText(Path.Combine(sCache, "index"), index.ToString())
    End Sub

    ''' <summary>One item of every kind the scan lists, and a few that it must pass over.</summary>
    Private Sub OneOfEachKind()
        ' The start page, the cookie and the image get files of 5, 12 and 6 bytes; the visited
        ' entry is given only its URL and so has no file.
        Cache({"http://localhost/start.htm", "start"}, {"Cookie:user@example.com/", "cookie bytes"},
              {"Visited: user@http://example.com/"}, {"http://example.com/logo.gif", "GIF89a"})
        WriteFile(Path.Combine(sTemp, "a.tmp"), {1, 2, 3, 4})
        ' WINDIR's Temp folder is made here, since the sandbox creates only WINDIR itself.
        WriteFile(Path.Combine(Directory.CreateDirectory(Path.Combine(sWindows, "Temp")).FullName, "b.tmp"), {1, 2, 3, 4, 5})
        WriteFile(Path.Combine(sWindows, "setup.log"), {1, 2, 3})
        ' The two names differ only in case: the scan lists the 3-byte file alone, and the clean
        ' test finds this one still there.
        WriteFile(Path.Combine(sWindows, "setup.LOG"), {1})
        ' Two null-ended Unicode strings, which the scan shows joined as "app.exe  -  C:\Docs".
        SetValue(Registry.CurrentUser, EXPLORER & "ComDlg32\LastVisitedMRU", "a", Text.Encoding.Unicode.GetBytes("app.exe" & vbNullChar & "C:\Docs" & vbNullChar), RegistryValueKind.Binary)
        SetValue(Registry.CurrentUser, EXPLORER & "ComDlg32\OpenSaveMRU\txt", "a", "C:\Docs\n.txt")
        SetValue(Registry.CurrentUser, EXPLORER & "RunMRU", "a", "notepad\1")
        ' 14 Unicode characters make 28 bytes, and with the 1-byte shortcut below the row reads 29
        ' B.
        SetValue(Registry.CurrentUser, EXPLORER & "RecentDocs", "0", Text.Encoding.Unicode.GetBytes("PcTestReport" & vbNullChar & "x"), RegistryValueKind.Binary)
        ' Mono has no Recent folder, so the program looks for the shortcut at the root.
        WriteFile("/PcTestReport.lnk", {1})
        SetValue(Registry.CurrentUser, WINZIP, "f1", "C:\Docs\a.zip")
        ' Not a path, so the scan passes it over and the clean leaves it.
        SetValue(Registry.CurrentUser, WINZIP, "f2", "not a path")
        SetValue(Registry.CurrentUser, PICOZIP, "OpenLastPath", "C:\Temp")
    End Sub

    Private Function Scan() As ProCleaner.frmMain
        Dim frm As ProCleaner.frmMain = Main()
        frm.btnPrivScan.PerformClick()
        Return frm
    End Function

    Private Function Listed(ByVal frm As ProCleaner.frmMain) As String()
        ' Joins columns 0, 1 and 3 with "|"; the item itself, in column 2, is compared on its own.
        Return frm.gridPrivOpt.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value & "|" & r.Cells(1).Value & "|" & r.Cells(3).Value)).ToArray()
    End Function

    <Fact>
    Public Sub TreeListsTheUtilitiesWhoseKeyExistsThenInternetExplorerAndWindows()
        ' Only utilities whose registry key exists get a node; the second utility is given both of
        ' its keys.
        MakeKey(Registry.CurrentUser, WINZIP)
        MakeKey(Registry.CurrentUser, "Software\ES-Computing\EditPlus 2\Recent Dir List")
        MakeKey(Registry.CurrentUser, "Software\ES-Computing\EditPlus 2\Recent File List")

        Dim tree As TreeView = Main().tvwPriv

        Dim utilities As TreeNode() = tree.Nodes(0).Nodes.Cast(Of TreeNode).ToArray()
        Assert.Equal({"WinZip", "EditPlus"}, utilities.Select(Function(n) n.Text))
        Assert.Equal("7;8", CStr(utilities(1).Tag))
        Assert.Equal({"History", "Cookies", "Temporary Internet Files"}, tree.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.Equal({"Temporary Files", "Common File Open Windows", "Start Menu 'Run' Box", "Start Menu Recent Documents", "Log Files"},
                     tree.Nodes(2).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' Every root and every child starts checked.
        Assert.All(tree.Nodes.Cast(Of TreeNode).SelectMany(Function(n) {n}.Concat(n.Nodes.Cast(Of TreeNode))), Sub(n) Assert.True(n.Checked))
    End Sub

    <Fact>
    Public Sub ScanListsEachItemWithItsSizeAndReportsTheTotals()
        OneOfEachKind()

        Dim frm As ProCleaner.frmMain = Scan()

        ' The sizes come from the seeded data: 12 is "cookie bytes", 19 and 13 are the lengths of
        ' the two open-dialog texts, and 9 is the length of "notepad\1".
        Assert.Equal({"Cookie|Internet Explorer|12 B", "Browser History|Internet Explorer|" & iEntrySize & " B",
                      "Temporary Internet File|Internet Explorer|5 B", "Temporary Internet File|Internet Explorer|6 B",
                      "Temp File|Windows|4 B", "Temp File|Windows|5 B", "Log File|Windows|3 B",
                      "Recent File|Common File Open Window|19 B", "Recent File|Common File Open Window|13 B",
                      "Recent Command|Start Menu 'Run' Box|9 B", "Recent Document|Start Menu Recent Docs|29 B",
                      "Opened Files|WinZip|15 B", "Last Folder|PicoZip|7 B"}, Listed(frm))
        ' Column 2 may carry a " on ..." suffix, so only the part before it is compared; the
        ' cookie is shown by the text after its "@".
        Assert.Equal({"example.com/", "Visited: user@http://example.com/", Path.Combine(sCache, "entry0"), Path.Combine(sCache, "entry3"),
                      Path.Combine(sTemp, "a.tmp"), Path.Combine(sWindows, "Temp", "b.tmp"), Path.Combine(sWindows, "setup.log"),
                      "app.exe  -  C:\Docs", "C:\Docs\n.txt", "notepad\1", "PcTestReport", "C:\Docs\a.zip", "C:\Temp"},
                     Column(frm.gridPrivOpt, 2).Select(Function(s) s.Split({" on "}, StringSplitOptions.None)(0)))
        ' Cookie and cache files, history entries, temp files, recent documents and utility values
        ' count; log files and the Windows lists do not.
        Assert.Equal("History Eraser Report" & vbNewLine & vbNewLine &
                     "Total Space to be Gained: " & (5 + 12 + iEntrySize + 6 + 4 + 5 + 29 + 15 + 7) & " B" & vbNewLine & vbNewLine &
                     "Number of IE Cookies: 1" & vbNewLine & "Number of IE Temporary Internet Files: 2" & vbNewLine &
                     "Number of IE History Entries: 1" & vbNewLine & "Number of Windows Recent Items: 4" & vbNewLine &
                     "Number of General Recent Items: 2", frm.txtPrivOptReport.Text)
        ' The four Windows recent items are the two open-dialog entries, the run command and the
        ' recent document. The two general ones are the utility values. The scan also switches to
        ' the results page, index 1.
        Assert.Equal(1, frm.tabPrivOpt.SelectedIndex)
    End Sub

    <Fact>
    Public Sub CleanRemovesWhatWasListedAndReturnsToTheOptions()
        OneOfEachKind()
        Dim frm As ProCleaner.frmMain = Scan()

        frm.btnPrivClean.PerformClick()

        ' The index is emptied but kept, and every entry's file is deleted.
        Assert.Equal("", File.ReadAllText(Path.Combine(sCache, "index")))
        Assert.Equal({"index"}, Directory.GetFiles(sCache).Select(Function(f) Path.GetFileName(f)))
        ' GetFiles looks only at the top level of TEMP.
        Assert.Empty(Directory.GetFiles(sTemp))
        ' Searching all of WINDIR shows b.tmp and setup.log gone, while setup.LOG, which was never
        ' listed, stays.
        Assert.Equal({Path.Combine(sWindows, "setup.LOG")}, Directory.GetFiles(sWindows, "*", SearchOption.AllDirectories))
        Assert.False(File.Exists("/PcTestReport.lnk"))
        ' Mono keeps a view of a key for each spelling of its path; the program opens this one
        ' with a trailing backslash.
        For Each sKey As String In {"ComDlg32\LastVisitedMRU", "ComDlg32\OpenSaveMRU\txt\", "RunMRU", "RecentDocs"}
            Assert.Empty(Registry.CurrentUser.OpenSubKey(EXPLORER & sKey).GetValueNames())
        Next
        ' Only the value that looks like a path is removed.
        Assert.Equal({"f2"}, Registry.CurrentUser.OpenSubKey(WINZIP).GetValueNames())
        ' The last-folder value is blanked, not deleted.
        Assert.Equal("", Registry.CurrentUser.OpenSubKey(PICOZIP).GetValue("OpenLastPath"))
        Assert.Empty(frm.gridPrivOpt.Rows)
        ' After a clean, the list is emptied and the options page, index 0, is shown again.
        Assert.Equal(0, frm.tabPrivOpt.SelectedIndex)
    End Sub

    <Fact>
    Public Sub UncheckedOptionsAreNeitherListedNorCleaned()
        OneOfEachKind()
        Dim frm As ProCleaner.frmMain = Main()
        ' By tree position, these are the first utility, Cookies, Temporary Internet Files, the
        ' Run box and Log Files, in the order shown by the tree test.
        For Each n As TreeNode In {frm.tvwPriv.Nodes(0).Nodes(0), frm.tvwPriv.Nodes(1).Nodes(1), frm.tvwPriv.Nodes(1).Nodes(2),
                                   frm.tvwPriv.Nodes(2).Nodes(2), frm.tvwPriv.Nodes(2).Nodes(4)}
            n.Checked = False
        Next

        frm.btnPrivScan.PerformClick()
        Assert.DoesNotContain(Listed(frm), Function(r) r.StartsWith("Cookie") OrElse r.StartsWith("Temporary Internet") OrElse
                                                       r.StartsWith("Recent Command") OrElse r.StartsWith("Log File") OrElse r.Contains("WinZip"))
        Assert.Contains("Number of IE Cookies: 0", frm.txtPrivOptReport.Text)
        Assert.Contains("Number of IE Temporary Internet Files: 0", frm.txtPrivOptReport.Text)
        frm.btnPrivClean.PerformClick()

        ' Of the four cache entries only the history entry, still checked, goes, so three index
        ' lines remain.
        Assert.Equal(3, File.ReadAllLines(Path.Combine(sCache, "index")).Length)
        Assert.True(File.Exists(Path.Combine(sWindows, "setup.log")))
        Assert.Equal("notepad\1", Registry.CurrentUser.OpenSubKey(EXPLORER & "RunMRU").GetValue("a"))
        Assert.Equal("C:\Docs\a.zip", Registry.CurrentUser.OpenSubKey(WINZIP).GetValue("f1"))
        ' Temporary Files stayed checked, so the temp file is still removed.
        Assert.False(File.Exists(Path.Combine(sTemp, "a.tmp")))
    End Sub

    <Fact>
    Public Sub CacheEntriesAreSortedByTheirUrlsPrefix()
        Cache({"http://localhost/first", "first"}, {"cookie:bob@site.org/", "12345"}, {"Cookie:nobody/", "1"},
              {"VISITED: bob@http://site.org/"}, {"http://site.org/page.htm", "1234567"})

        ' Prefixes are matched whatever their case, so both cookie spellings and "VISITED:" are
        ' sorted.
        Dim lTotal As Long = ProCleaner.modIE.lGetIECacheItems(True, True, True)

        ' Each list's first element is skipped here. A cookie URL with no "@" keeps its whole text
        ' as the domain.
        Assert.Equal({"site.org/", "Cookie:nobody/"}, ProCleaner.modIE.IECookies.Skip(1).Select(Function(c) c.sDomain))
        Assert.Equal({"VISITED: bob@http://site.org/"}, ProCleaner.modIE.IEHistItems.Skip(1).Select(Function(h) h.sURL))
        Assert.Equal({"http://localhost/first", "http://site.org/page.htm"}, ProCleaner.modIE.IECacheItems.Skip(1).Select(Function(c) c.sURL))
        ' 5 + 5 + 1 bytes of cookie files, one history entry at iEntrySize, and 7 bytes of cache
        ' file.
        Assert.Equal(5 + 5 + 1 + iEntrySize + 7, lTotal)
    End Sub

    <Fact>
    Public Sub TheFirstCacheEntryIsSortedLikeTheRest()
        Cache({"Visited: bob@http://site.org/"}, {"http://site.org/page.htm", "1234567"})

        ' Only the second flag is set: the first index entry, a visited URL, still goes to
        ' history, and the cache list stays empty.
        ProCleaner.modIE.lGetIECacheItems(False, True, False)

        Assert.Equal({"Visited: bob@http://site.org/"}, ProCleaner.modIE.IEHistItems.Skip(1).Select(Function(h) h.sURL))
        Assert.Empty(ProCleaner.modIE.IECacheItems.Skip(1))
    End Sub

    <Fact>
    Public Sub AScanPassesOverAnEmptyCacheAndAMissingRunHistory()
        ' The values are put back on Dispose, after the key is made again.
        Dim sRunMru As String = EXPLORER & "RunMRU"
        Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(sRunMru)
            ' Rewriting each value with itself through SetValue records an undo that puts it back
            ' on Dispose.
            For Each sName As String In k.GetValueNames()
                SetValue(Registry.CurrentUser, sRunMru, sName, k.GetValue(sName), k.GetValueKind(sName))
            Next
        End Using
        Registry.CurrentUser.DeleteSubKeyTree(sRunMru)
        OnDispose(Sub() Registry.CurrentUser.CreateSubKey(sRunMru).Close())

        Dim frm As ProCleaner.frmMain = Scan()

        ' No index file is written, so the empty cache counts no temporary files.
        Assert.Contains("Number of IE Temporary Internet Files: 0", frm.txtPrivOptReport.Text)
        ' With the key gone the scan lists no run commands and still completes.
        Assert.DoesNotContain(Listed(frm), Function(r) r.StartsWith("Recent Command"))
    End Sub

    <Fact>
    Public Sub SizesSwitchUnitsAtAThousandBytesAndStopBelowATebibyte()
        ' Below 1000 the size stays in bytes.
        Assert.Equal("999 B", ProCleaner.modFile.sBytesToString(999))
        ' From 1000 it reads in KB, divided by 1024: 1000 / 1024 = 0.9766, shown as 0.98.
        Assert.Equal("0.98 KB", ProCleaner.modFile.sBytesToString(1000))
        Assert.Equal("1.00 MB", ProCleaner.modFile.sBytesToString(1048576))
        Assert.Equal("1.00 GB", ProCleaner.modFile.sBytesToString(1073741824))
        ' 1024^4 bytes, one tebibyte, gives an empty string.
        Assert.Equal("", ProCleaner.modFile.sBytesToString(1099511627776))
    End Sub
End Class
