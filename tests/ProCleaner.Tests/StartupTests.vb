Imports Microsoft.Win32

''' <summary>
''' Drives the Startup Manager tab of the main form against registry Run values, files in the
''' Startup folder, and the two list files beside the program. Each test sets up entries named with
''' a "PcTest" prefix, opens the tab, and then checks the grid rows, the detail pane, the buttons,
''' or what Enable, Disable and Remove leave behind on disk and in the registry.
''' </summary>
Public Class StartupTests
    Inherits Sandbox

    ''' <summary>
    ''' The Run key path, read under both HKCU and HKLM. Adding "Once" to it gives the RunOnce key.
    ''' </summary>
    Private Const RUN As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private ReadOnly sStartupFolder As String = ProCleaner.Environment.GetFolderPath(ProCleaner.Environment.SpecialFolder.Startup)
    ''' <summary>
    ''' Lines in this file have the form "key;value name;command", and each one describes a disabled
    ''' registry entry.
    ''' </summary>
    Private ReadOnly sRegList As String = Path.Combine(Application.StartupPath, "regsmdisabled")
    ''' <summary>
    ''' Lines in this file have the form "backup file name;original path", and each one describes a
    ''' disabled Startup file whose backup sits beside the program.
    ''' </summary>
    Private ReadOnly sSmList As String = Path.Combine(Application.StartupPath, "smsdisabled")
    ''' <summary>
    ''' The program's own assembly is a real file with version details, so a shortcut to it can show
    ''' icon, location and product.
    ''' </summary>
    Private ReadOnly sTarget As String = GetType(ProCleaner.frmMain).Assembly.Location

    Public Sub New()
        Keep(sRegList)
        Keep(sSmList)
    End Sub

    ''' <summary>Writes a file into the Startup folder; it and any backup of it go on Dispose.</summary>
    Private Function StartupFile(ByVal sName As String, ByVal data() As Byte) As String
        ' The cleanup is registered before the write. Disabling "PcTestNote.txt" leaves a backup
        ' such as "PcTestNote.1" beside the program, and the pattern "PcTestNote.*" matches any
        ' such backup.
        OnDispose(Sub()
                      For Each sBackup As String In Directory.GetFiles(Application.StartupPath, Path.GetFileNameWithoutExtension(sName) & ".*")
                          File.Delete(sBackup)
                      Next
                  End Sub)
        Return WriteFile(Path.Combine(sStartupFolder, sName), data)
    End Function

    ''' <summary>A shell link whose LinkInfo holds the target as its local base path.</summary>
    Private Function Link(ByVal sTargetPath As String) As Byte()
        ' The result follows the shell link layout. Each Integer written is four bytes, so the
        ' 4-byte header size 0x4C, the 16-byte class id, the 4-byte flags and 52 zero bytes fill
        ' the 76-byte header.
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        ' A flags value of 2 sets only HasLinkInfo, so no ID list comes before the LinkInfo block.
        w.Write(&H4C) : w.Write(New Guid("00021401-0000-0000-c000-000000000046").ToByteArray()) : w.Write(2) : w.Write(New Byte(51) {})
        Dim base() As Byte = Text.Encoding.Default.GetBytes(sTargetPath & vbNullChar)
        ' These fields are LinkInfo size, header size 0x1C, flags 1 (volume id and local base
        ' path), volume id offset, base path offset, no network part, and suffix offset. For
        ' "C:\a" the base is 5 bytes, so the size is 28 + 17 + 5 + 1 = 51.
        For Each field As Integer In {&H1C + &H11 + base.Length + 1, &H1C, 1, &H1C, &H1C + &H11, 0, &H1C + &H11 + base.Length}
            w.Write(field)
        Next
        ' These bytes form the 0x11-byte volume id: size, drive type 3, serial 0, label offset
        ' 0x10, and an empty label.
        w.Write(&H11) : w.Write(3) : w.Write(0) : w.Write(&H10) : w.Write(CByte(0))
        ' The base path already ends in a null. The last zero byte is the empty common path suffix
        ' that the suffix offset points at.
        w.Write(base) : w.Write(CByte(0))
        Return ms.ToArray()
    End Function

    Private Sub AddLine(ByVal sList As String, ByVal sLine As String)
        ' Lines end with a bare LF, which File.ReadAllLines still splits on.
        File.AppendAllText(sList, sLine & vbLf)
    End Sub

    ''' <summary>The main window with its Startup Manager open, as a click on its tab opens it.</summary>
    Private Function Manager() As ProCleaner.frmMain
        Dim frm As ProCleaner.frmMain = Main()
        frm.tabMain.SelectedTab = frm.tpStartup
        Return frm
    End Function

    Private Function Rows(ByVal frm As ProCleaner.frmMain) As String()
        ' Only rows whose name starts with "PcTest" are kept, so real startup entries on the
        ' machine don't affect the asserts. Each row becomes "name|type|status", e.g.
        ' "PcTestNote|Start Menu|Enabled".
        Return frm.gridStartupManager.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(1).Value).StartsWith("PcTest")) _
            .Select(Function(r) CStr(r.Cells(1).Value & "|" & r.Cells(2).Value & "|" & r.Cells(3).Value)).ToArray()
    End Function

    Private Sub Pick(ByVal frm As ProCleaner.frmMain, ByVal sName As String)
        ' First throws if no row has that name, so picking an entry that wasn't listed fails the
        ' test here.
        Click(frm.gridStartupManager, frm.gridStartupManager.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(1).Value = sName).Index)
    End Sub

    Private Function Buttons(ByVal frm As ProCleaner.frmMain) As Boolean()
        ' The order is Enable, Disable, Remove, and every expected array below follows it.
        Return {frm.btnEnable.Enabled, frm.btnDisable.Enabled, frm.btnRemove.Enabled}
    End Function

    <Fact>
    Public Sub ListShowsRunValuesStartupFilesAndDisabledOnes()
        SetValue(Registry.CurrentUser, RUN, "PcTestUser", "C:\Tools\user.exe -x")
        SetValue(Registry.CurrentUser, RUN & "Once", "PcTestOnce", "C:\Tools\once.exe")
        SetValue(Registry.LocalMachine, RUN, "PcTestMachine", "C:\Tools\machine.exe")
        ' A DWord value must not be listed. Any extra row would shift the Take and Skip positions
        ' below.
        SetValue(Registry.CurrentUser, RUN, "PcTestNumber", 5, RegistryValueKind.DWord)
        AddLine(sRegList, "HKEY_CURRENT_USER\" & RUN & ";PcTestOff;C:\Tools\off.exe")
        StartupFile("PcTestTool.lnk", Link(sTarget))
        StartupFile("PcTestNote.txt", {1})
        ' The backup file name keeps its numeric extension, but the row shows the name taken from
        ' the original path, "PcTestOld".
        WriteFile(Path.Combine(Application.StartupPath, "PcTestOld.1"), {1})
        AddLine(sSmList, "PcTestOld.1;" & sStartupFolder & "\PcTestOld.txt")

        Dim frm As ProCleaner.frmMain = Manager()

        ' Enabled registry entries (HKLM, then HKCU Run and RunOnce), disabled ones, then the
        ' Startup folder's files in the folder's own order, then the disabled files.
        Const MISSING As String = "|Registry|Missing - Recommend Remove"
        Dim listed() As String = Rows(frm)
        Assert.Equal({"PcTestMachine" & MISSING, "PcTestUser" & MISSING, "PcTestOnce" & MISSING, "PcTestOff" & MISSING}, listed.Take(4))
        ' The two files are sorted here, so the assert doesn't depend on the folder's own order.
        Assert.Equal({"PcTestNote|Start Menu|Enabled", "PcTestTool|Start Menu|Enabled"}, listed.Skip(4).Take(2).OrderBy(Function(r) r))
        Assert.Equal({"PcTestOld|Start Menu|Disabled"}, listed.Skip(6))
    End Sub

    <Fact>
    Public Sub ARowShowsItsIconDetailsAndTheButtonsItsStatusAllows()
        SetValue(Registry.CurrentUser, RUN, "PcTestUser", "C:\Tools\user.exe -x")
        StartupFile("PcTestTool.lnk", Link(sTarget))
        WriteFile(Path.Combine(Application.StartupPath, "PcTestOld.1"), {1})
        AddLine(sSmList, "PcTestOld.1;" & sStartupFolder & "\PcTestOld.txt")
        Dim frm As ProCleaner.frmMain = Manager()

        Pick(frm, "PcTestTool")
        Assert.NotNull(frm.picStartupIcon.Image)
        Assert.Equal("PcTestTool", frm.lblStartupItem.Text)
        Assert.Contains("Location: " & sStartupFolder, frm.rtbStartup.Text)
        Assert.Contains("Status: Enabled", frm.rtbStartup.Text)
        Assert.Contains("Product: ProCleaner", frm.rtbStartup.Text)
        ' An enabled file allows Disable and Remove but not Enable.
        Assert.Equal({False, True, True}, Buttons(frm))

        Pick(frm, "PcTestUser")
        Assert.Equal("PcTestUser", frm.lblStartupItem.Text)
        Assert.Contains("Location: HKEY_CURRENT_USER\" & RUN, frm.rtbStartup.Text, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("The startup file was not found.", frm.rtbStartup.Text)
        ' A registry entry whose command file is missing allows only Remove.
        Assert.Equal({False, False, True}, Buttons(frm))

        Pick(frm, "PcTestOld")
        Assert.Contains("Status: Disabled", frm.rtbStartup.Text)
        ' A disabled file allows Enable and Remove.
        Assert.Equal({True, False, True}, Buttons(frm))
    End Sub

    <Fact>
    Public Sub DisableMovesAFileBesideTheProgramAndAValueIntoItsList()
        SetValue(Registry.CurrentUser, RUN, "PcTestUser", "C:\Tools\user.exe -x")
        Dim sFile As String = StartupFile("PcTestNote.txt", {1})
        Dim frm As ProCleaner.frmMain = Manager()

        Pick(frm, "PcTestNote")
        ' This answers Yes ahead of the click. AnsweringNoChangesNothing shows the action waits on
        ' that answer.
        Answer("Yes")
        frm.btnDisable.PerformClick()
        Pick(frm, "PcTestUser")
        Answer("Yes")
        ' The missing registry entry leaves Disable off (see the buttons test), so the module
        ' routine is called directly rather than through the button.
        ProCleaner.modStartupManager.StartupDisable()

        Assert.False(File.Exists(sFile))
        ' The backup name is "PcTestNote." plus a suffix chosen by Disable. The line's first field
        ' is read back to find the backup.
        Dim sLine As String = File.ReadAllLines(sSmList).Single(Function(l) l.StartsWith("PcTestNote."))
        Assert.EndsWith(";" & sStartupFolder & "\PcTestNote.txt", sLine)
        Assert.True(File.Exists(Path.Combine(Application.StartupPath, sLine.Split(";"c)(0))))
        Assert.Null(Registry.CurrentUser.OpenSubKey(RUN).GetValue("PcTestUser"))
        ' The key path is compared ignoring case, since the hive name written to the list may
        ' differ in case.
        Assert.Contains("HKEY_CURRENT_USER\" & RUN & ";PcTestUser;C:\Tools\user.exe -x", File.ReadAllLines(sRegList), StringComparer.OrdinalIgnoreCase)
        Assert.Contains("PcTestNote|Start Menu|Disabled", Rows(frm))
    End Sub

    ''' <summary>Makes sure the Run value that Enable will write is gone again on Dispose.</summary>
    Private Sub EnableWillWrite(ByVal sName As String)
        SetValue(Registry.CurrentUser, RUN, sName, "")
        ' The value is deleted at once, so the test starts without it, while the cleanup from
        ' SetValue still covers the value Enable writes.
        Registry.CurrentUser.OpenSubKey(RUN, True).DeleteValue(sName)
    End Sub

    <Fact>
    Public Sub EnablePutsTheFileAndTheValueBackAndDropsTheirLines()
        EnableWillWrite("PcTestUser")
        Dim sFile As String = Path.Combine(sStartupFolder, "PcTestNote.txt")
        Keep(sFile)
        WriteFile(Path.Combine(Application.StartupPath, "PcTestNote.1"), {1})
        AddLine(sSmList, "PcTestNote.1;" & sStartupFolder & "\PcTestNote.txt")
        AddLine(sRegList, "HKEY_CURRENT_USER\" & RUN & ";PcTestUser;C:\Tools\user.exe -x")
        Dim frm As ProCleaner.frmMain = Manager()

        Pick(frm, "PcTestNote")
        Answer("Yes")
        frm.btnEnable.PerformClick()
        Pick(frm, "PcTestUser")
        Answer("Yes")
        ' The missing registry entry leaves Enable off, so the module routine is called directly.
        ProCleaner.modStartupManager.StartupEnable()

        Assert.True(File.Exists(sFile))
        Assert.Equal("C:\Tools\user.exe -x", Registry.CurrentUser.OpenSubKey(RUN).GetValue("PcTestUser"))
        Assert.DoesNotContain(File.ReadAllLines(sSmList), Function(l) l.StartsWith("PcTestNote."))
        Assert.DoesNotContain(File.ReadAllLines(sRegList), Function(l) l.Contains(";PcTestUser;"))
        Assert.Contains("PcTestNote|Start Menu|Enabled", Rows(frm))
    End Sub

    <Fact>
    Public Sub RemoveDeletesEnabledEntriesAndDropsADisabledOnesLine()
        SetValue(Registry.CurrentUser, RUN, "PcTestUser", "C:\Tools\user.exe -x")
        Dim sFile As String = StartupFile("PcTestNote.txt", {1})
        WriteFile(Path.Combine(Application.StartupPath, "PcTestOld.1"), {1})
        AddLine(sSmList, "PcTestOld.1;" & sStartupFolder & "\PcTestOld.txt")
        ' A disabled value whose file is gone shows as missing, like the enabled one.
        AddLine(sRegList, "HKEY_CURRENT_USER\" & RUN & ";PcTestOff;C:\Tools\off.exe")
        Dim frm As ProCleaner.frmMain = Manager()

        ' These four entries cover an enabled value, an enabled file, a disabled file and a
        ' disabled value. Remove must handle each kind, and afterwards no test row stays listed.
        For Each sName As String In {"PcTestUser", "PcTestNote", "PcTestOld", "PcTestOff"}
            Pick(frm, sName)
            Answer("Yes")
            frm.btnRemove.PerformClick()
        Next

        Assert.Null(Registry.CurrentUser.OpenSubKey(RUN).GetValue("PcTestUser"))
        Assert.False(File.Exists(sFile))
        Assert.DoesNotContain(File.ReadAllLines(sSmList), Function(l) l.StartsWith("PcTestOld."))
        Assert.DoesNotContain(File.ReadAllLines(sRegList), Function(l) l.Contains(";PcTestOff;"))
        Assert.Empty(Rows(frm))
    End Sub

    <Fact>
    Public Sub ShortcutsWhoseTargetIsGoneAreListed()
        ' The target path doesn't exist, yet the row is still listed. Its status comes from where
        ' the file sits, not from its target.
        StartupFile("PcTestGone.lnk", Link("/PcTestGone/gone.exe"))
        ' The backup is itself a shortcut, so the disabled row goes through the same link reading.
        WriteFile(Path.Combine(Application.StartupPath, "PcTestOld.1"), Link("/PcTestGone/old.exe"))
        AddLine(sSmList, "PcTestOld.1;" & sStartupFolder & "\PcTestOld.lnk")

        Dim frm As ProCleaner.frmMain = Manager()

        Assert.Equal({"PcTestGone|Start Menu|Enabled", "PcTestOld|Start Menu|Disabled"}, Rows(frm))
    End Sub

    <Fact>
    Public Sub AnEmptyListLeavesNoButtonOn()
        Dim frm As ProCleaner.frmMain = Manager()
        ' With no rows there is no selection, and StartupNav must turn every button off.
        frm.gridStartupManager.Rows.Clear()

        ProCleaner.modStartupManager.StartupNav()

        Assert.Equal({False, False, False}, Buttons(frm))
    End Sub

    <Fact>
    Public Sub ListLinesSplitOnTheirFirstSemicolonsAndEnableDropsOnlyItsOwnLine()
        EnableWillWrite("PcTestUser")
        ' A line with no separator must neither stop the list from loading nor be dropped by
        ' Enable.
        AddLine(sRegList, "no separator here")
        ' The command itself holds a semicolon. Only the first two semicolons split the line, so
        ' "-a;b" stays part of the restored value.
        AddLine(sRegList, "HKEY_CURRENT_USER\" & RUN & ";PcTestUser;C:\Tools\user.exe -a;b")
        AddLine(sRegList, "HKEY_CURRENT_USER\" & RUN & ";PcTestOther;C:\Tools\other.exe")
        Dim frm As ProCleaner.frmMain = Manager()

        Pick(frm, "PcTestUser")
        Answer("Yes")
        ProCleaner.modStartupManager.StartupEnable()

        Assert.Equal("C:\Tools\user.exe -a;b", Registry.CurrentUser.OpenSubKey(RUN).GetValue("PcTestUser"))
        Dim lines() As String = File.ReadAllLines(sRegList)
        Assert.Contains("no separator here", lines)
        Assert.Contains("HKEY_CURRENT_USER\" & RUN & ";PcTestOther;C:\Tools\other.exe", lines)
        Assert.DoesNotContain(lines, Function(l) l.Contains(";PcTestUser;"))
    End Sub

    <Fact>
    Public Sub AnsweringNoChangesNothing()
        Dim sFile As String = StartupFile("PcTestNote.txt", {1})
        Dim frm As ProCleaner.frmMain = Manager()

        ' Both Disable and Remove are tried with a No answer. Neither may move, delete or relist
        ' the file.
        For Each btn As Button In {frm.btnDisable, frm.btnRemove}
            Pick(frm, "PcTestNote")
            Answer("No")
            btn.PerformClick()
        Next

        Assert.True(File.Exists(sFile))
        Assert.DoesNotContain(File.ReadAllLines(sSmList), Function(l) l.StartsWith("PcTestNote."))
        Assert.Contains("PcTestNote|Start Menu|Enabled", Rows(frm))
    End Sub
End Class
