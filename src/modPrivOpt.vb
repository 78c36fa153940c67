' Builds and then carries out a list of privacy items to erase: browser cache entries, temp and
' log files, shell most-recently-used registry values, and per-program recent-item registry
' values. UpdatePrivOptTreeviews fills the CT_RFLs table and the option tree. GenPrivChangeList
' then reads the tree's checkboxes, fills the module-level arrays through modIE and the GenList_
' routines, and shows one grid row per item plus a text report. Each grid row keeps a type name in
' column 0 and a 1-based array index in column 4. ProcessPrivList uses that pair to find the
' matching record and delete it, so grid indices are valid only for the arrays filled by the most
' recent GenPrivChangeList.
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

''' <summary>
''' All arrays here are 1-based: element 0 is never filled, and each counter holds the highest used
''' index, which is also the bound passed to ReDim Preserve when an item is appended.
''' </summary>
Module modPrivOpt

    'public structs
    Public lRecentFileCount As Long
    ''' <summary>
    ''' One shell recent-item entry, appended by AddRecentFile. sType is "Recent Document", "Recent
    ''' Command" or "Recent File", and ProcessPrivList chooses its deletion steps by that value.
    ''' </summary>
    Public Structure RecentFile
        Dim sFilToDel As String
        Dim sRegKeyToDel As String
        Dim sRegValToDel As String
        Dim sProgram As String
        Dim sFileName As String
        Dim sSize As String
        Dim sType As String
    End Structure
    ''' <summary>
    ''' Filled from index 1 up to lRecentFileCount; GenPrivChangeList resets the counter to 0 before
    ''' each rebuild.
    ''' </summary>
    Public RecentFiles() As RecentFile

    Public Structure Cookie
        Dim sBrowser As String
        Dim sDomain As String
        Dim sSize As String
        Dim sFileName As String
        Dim sFullPath As String
        Dim sDateAccessed As String
    End Structure
    Public Cookies() As Cookie
    Public lCookieCount As Long

    ''' <summary>
    ''' One value found under a per-program key from CT_RFLs, built by GenPrivListSpecific. sType is
    ''' copied from the CT_RFLs entry, so it is one of the Case labels ProcessPrivList handles for
    ''' registry items.
    ''' </summary>
    Public Structure Privacy
        Dim sFileName As String
        Dim sProgram As String
        Dim sRegKeyToDel As String
        Dim sRegValToDel As String
        Dim sFilToDel As String
        Dim sSize As String
        Dim sType As String
        Dim fClearVal As Boolean 'if true, then regkeytodel is only cleared, not the specific regvaltodel
    End Structure
    ''' <summary>
    ''' Filled from index 1 up to lPrivacyItems by GenPrivListSpecific; GenPrivChangeList resets the
    ''' counter to 0 before each rebuild.
    ''' </summary>
    Public PrivacyItems() As Privacy
    Public lPrivacyItems As Long
    ''' <summary>
    ''' Set by GenList_recentWindows and read by AddRecentFile when it builds each shortcut path, so
    ''' it must be assigned before the first AddRecentFile call.
    ''' </summary>
    Public sRecentFolder As String
    Public lTotalItems As Long
    ''' <summary>
    ''' Running byte estimate for the report. GenPrivChangeList assigns it from the browser cache
    ''' total first, and later steps add to that value.
    ''' </summary>
    Public lTotalSpaceGained As Long
    Public sTotalSpaceGained As String

    ''' <summary>
    ''' A file on disk to delete. sType is "Log File" or "Temp File", and ProcessPrivList deletes
    ''' sFileName for both.
    ''' </summary>
    Public Structure RemFile
        Dim sFileName As String
        Dim sType As String
        Dim sProgram As String
        Dim sSize As String
    End Structure
    ''' <summary>
    ''' Appended by GenList_log and lTempHelper; grid column 4 holds the index into this array for
    ''' those rows.
    ''' </summary>
    Public RemFiles() As RemFile
    Public lRemFileCount As Long

    'recently used lists
    Public Structure FS_RFL
        Dim sProgram As String
        Dim sType As String

        Dim sRegKey As String
        Dim fURLDecode As String
    End Structure
    Public FS_RFLs() As FS_RFL
    Public lFS_RFLs As Long

    Public Structure BT_RFL
        Dim sProgram As String
        Dim sType As String
        Dim sRegKey As String
        Dim fURLDecode As String
    End Structure
    Public BT_RFLs() As BT_RFL
    Public lBT_RFLs As Long

    ''' <summary>
    ''' One per-program recent-item registry location. When sValue is set, only that single value is
    ''' read and cleared; when it is empty, every value under sRegKey whose data parses as a path is
    ''' listed.
    ''' </summary>
    Public Structure CT_RFL
        Dim sProgram As String
        Dim sType As String
        Dim sRegKey As String
        Dim sValue As String
        Dim sFileMask As String
    End Structure
    Public CT_RFLs() As CT_RFL
    Public lCT_RFLs As Long

    'initialize settings arrays
    Public Sub InitFS_RFLs()
        ' Resizes to bound 1 and keeps element 0 unused, matching the module's 1-based arrays.
        ReDim Preserve FS_RFLs(1)

        FS_RFLs(1).sProgram = "Yahoo Toolbar"
        FS_RFLs(1).sType = "Recent Searches"
        FS_RFLs(1).sRegKey = "Software\Yahoo\Companion\SearchHistory"
        FS_RFLs(1).fURLDecode = True

        lFS_RFLs = 1
    End Sub
    Public Sub InitBT_RFLs()
        ReDim Preserve BT_RFLs(1)

        BT_RFLs(1).sProgram = "Yahoo Toolbar"
        BT_RFLs(1).sType = "Recent Searches"
        BT_RFLs(1).sRegKey = "Software\Yahoo\Companion\SearchHistory"
        BT_RFLs(1).fURLDecode = True

        lBT_RFLs = 1
    End Sub
    Public Sub InitCT_RFLs()
        ' Each entry grows the array by one with ReDim Preserve and then fills the new slot.
        ' Running this again rewrites the same slots with the same values, so repeated calls are
        ' harmless.
        ReDim Preserve CT_RFLs(1)

        CT_RFLs(1).sProgram = "WinZip"
        CT_RFLs(1).sType = "Opened Files"
        CT_RFLs(1).sRegKey = "Software\Nico Mak Computing\WinZip\filemenu"

        ReDim Preserve CT_RFLs(2)

        CT_RFLs(2).sProgram = "WinZip"
        CT_RFLs(2).sType = "Extracted Files"
        CT_RFLs(2).sRegKey = "Software\Nico Mak Computing\WinZip\extract"

        ReDim Preserve CT_RFLs(3)

        CT_RFLs(3).sProgram = "PicoZip"
        CT_RFLs(3).sType = "Last Folder"
        CT_RFLs(3).sRegKey = "Software\PicoZip\Folders"
        ' The only entry with sValue set, so GenPrivListSpecific reads just this value and
        ' ProcessPrivList blanks it rather than deleting it.
        CT_RFLs(3).sValue = "OpenLastPath"

        ReDim Preserve CT_RFLs(4)

        CT_RFLs(4).sProgram = "WinRar"
        CT_RFLs(4).sType = "Viewed Files"
        CT_RFLs(4).sRegKey = "Software\WinRAR\ArcHistory"

        ReDim Preserve CT_RFLs(5)

        CT_RFLs(5).sProgram = "WinAce"
        CT_RFLs(5).sType = "Viewed Files"
        CT_RFLs(5).sRegKey = "Software\e-merge\WinAce\2.0\Favorites"
        CT_RFLs(5).sFileMask = ".zip"

        ReDim Preserve CT_RFLs(6)

        CT_RFLs(6).sProgram = "Dependency Walker"
        CT_RFLs(6).sType = "Opened Files"
        CT_RFLs(6).sRegKey = "Software\Microsoft\Dependency Walker\Recent File List"

        ReDim Preserve CT_RFLs(7)

        CT_RFLs(7).sProgram = "EditPlus"
        CT_RFLs(7).sType = "Opened Directories"
        CT_RFLs(7).sRegKey = "Software\ES-Computing\EditPlus 2\Recent Dir List"

        ReDim Preserve CT_RFLs(8)

        CT_RFLs(8).sProgram = "EditPlus"
        CT_RFLs(8).sType = "Opened Files"
        CT_RFLs(8).sRegKey = "Software\ES-Computing\EditPlus 2\Recent File List"

        ReDim Preserve CT_RFLs(9)

        CT_RFLs(9).sProgram = "MS Management Console"
        CT_RFLs(9).sType = "Opened Files"
        CT_RFLs(9).sRegKey = "Software\Microsoft\Microsoft Management Console\Recent File List"

        ReDim Preserve CT_RFLs(10)

        CT_RFLs(10).sProgram = "MS Paint"
        CT_RFLs(10).sType = "Opened Files"
        CT_RFLs(10).sRegKey = "Software\Microsoft\Windows\CurrentVersion\Applets\Paint\Recent File List"

        ReDim Preserve CT_RFLs(11)

        CT_RFLs(11).sProgram = "MS WordPad"
        CT_RFLs(11).sType = "Opened Files"
        CT_RFLs(11).sRegKey = "Software\Microsoft\Windows\CurrentVersion\Applets\Wordpad\Recent File List"

        ' Must equal the highest index filled above, because PopulatePrivacyTreeview loops from 1
        ' to this count.
        lCT_RFLs = 11
    End Sub

    ''' <summary>
    ''' Builds the three top-level option groups with every box checked. Only the per-program
    ''' children under the first group carry a Tag, holding one or more CT_RFLs indexes that
    ''' ListThisNodePriv later reads.
    ''' </summary>
    Public Sub PopulatePrivacyTreeview()
        frmMain.tvwPriv.Nodes.Clear()
        Dim i As Long

        frmMain.tvwPriv.Nodes.Add("recentUtility", "Utilities")
        ' The first node added is Nodes(0); the "ie" and "windows" groups added later become
        ' Nodes(1) and Nodes(2), and GenPrivChangeList depends on those positions.
        frmMain.tvwPriv.Nodes(0).Checked = True

        Dim bFound As Boolean = False
        ' Only entries whose key exists under HKEY_CURRENT_USER get a node, so programs with no
        ' history are not offered.
        For i = 1 To lCT_RFLs
            If fDoesKeyExist("HKEY_CURRENT_USER\" & CT_RFLs(i).sRegKey) = True Then
                bFound = False
                Try
                    ' Merges consecutive CT_RFLs entries of the same program into one node. For
                    ' example, when the keys for entries 1 and 2 share a program name, the first
                    ' creates a node with Tag 1 and the second finds it as the last child and
                    ' extends the Tag to "1;2". Only the last child is compared, so entries are
                    ' grouped only when they are adjacent in CT_RFLs.
                    If CType(frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Tag, Boolean) = True _
                    AndAlso frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Name = "recentUtility" & _
                                                                CT_RFLs(i).sProgram.Replace(" ", "") Then
                        ' The Tag becomes a semicolon-separated index list that ListThisNodePriv
                        ' splits back into CT_RFLs indexes.
                        frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Tag = _
                            frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Tag & ";" & i
                        bFound = True
                    End If
                Catch ex As Exception
                End Try
                ' bFound stays False when there are no children yet: the index Count - 1 is then
                ' -1, and the resulting exception is swallowed above, so a new node is created.
                If bFound = False Then
                    ' The node key is "recentUtility" plus the program name with its spaces
                    ' removed; ListThisNodePriv recognises utility nodes by that prefix.
                    frmMain.tvwPriv.Nodes(0).Nodes.Add("recentUtility" & CT_RFLs(i).sProgram.Replace(" ", ""), _
                                                   CT_RFLs(i).sProgram)
                    frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Tag = i
                    frmMain.tvwPriv.Nodes(0).Nodes(frmMain.tvwPriv.Nodes(0).Nodes.Count - 1).Checked = True
                End If
            End If
        Next i

        frmMain.tvwPriv.Nodes.Add("ie", "Internet Explorer")
        ' GenPrivChangeList reads these options by position: Nodes(1) children are History,
        ' Cookies, Temporary Internet Files in that order, and Nodes(2) children are the five
        ' Windows items below. Adding or reordering nodes shifts what each checkbox controls.
        frmMain.tvwPriv.Nodes(1).Nodes.Add("ieHist", "History")
        frmMain.tvwPriv.Nodes(1).Nodes.Add("ieCookies", "Cookies")
        frmMain.tvwPriv.Nodes(1).Nodes.Add("ieTemp", "Temporary Internet Files")
        frmMain.tvwPriv.Nodes(1).Checked = True
        frmMain.tvwPriv.Nodes(1).Nodes(0).Checked = True
        frmMain.tvwPriv.Nodes(1).Nodes(1).Checked = True
        frmMain.tvwPriv.Nodes(1).Nodes(2).Checked = True

        frmMain.tvwPriv.Nodes.Add("windows", "Windows")
        frmMain.tvwPriv.Nodes(2).Nodes.Add("windowsTemp", "Temporary Files")
        frmMain.tvwPriv.Nodes(2).Nodes.Add("windowsCdlg", "Common File Open Windows")
        frmMain.tvwPriv.Nodes(2).Nodes.Add("windowsRun", "Start Menu 'Run' Box")
        frmMain.tvwPriv.Nodes(2).Nodes.Add("windowsRecentDocs", "Start Menu Recent Documents")
        frmMain.tvwPriv.Nodes(2).Nodes.Add("windowsLog", "Log Files")
        frmMain.tvwPriv.Nodes(2).Checked = True
        frmMain.tvwPriv.Nodes(2).Nodes(0).Checked = True
        frmMain.tvwPriv.Nodes(2).Nodes(1).Checked = True
        frmMain.tvwPriv.Nodes(2).Nodes(2).Checked = True
        frmMain.tvwPriv.Nodes(2).Nodes(3).Checked = True
        frmMain.tvwPriv.Nodes(2).Nodes(4).Checked = True

        frmMain.tvwPriv.ExpandAll()
    End Sub

    ''' <summary>
    ''' InitCT_RFLs must run first, because PopulatePrivacyTreeview loops over lCT_RFLs and reads
    ''' CT_RFLs.
    ''' </summary>
    Public Sub UpdatePrivOptTreeviews()
        InitCT_RFLs()
        PopulatePrivacyTreeview()
    End Sub

    ''' <summary>
    ''' Rebuilds the preview grid and report from the current checkboxes. Counters are reset first,
    ''' and the browser cache step assigns lTotalSpaceGained before the file and registry steps add
    ''' to it. Grid rows appear in this order: browser cache items, temp and log files inserted
    ''' during generation, shell recent items, then per-program items. Each row's column 4 is the
    ''' index into the array its type name selects.
    ''' </summary>
    Public Sub GenPrivChangeList()
        Dim i As Long
        Dim n As TreeNode, n2 As TreeNode, n3 As TreeNode
        ' Grid row buffer with five columns: type, program, name, size, and array index. It is
        ' reused for every row.
        Dim vRow(4) As Object
        Dim bCl_Hist As Boolean, bCl_Cookies As Boolean, bCl_Temp As Boolean

        frmMain.gridPrivOpt.Rows.Clear()

        lTotalSpaceGained = 0
        lPrivacyItems = 0
        lRecentFileCount = 0
        modIE.lIEHistCount = 0
        modIE.lIECookieCount = 0
        modIE.lIECacheItemCount = 0

        frmMain.txtPrivOptReport.Text = ""

        'cache item gen
        bCl_Hist = False : bCl_Cookies = False : bCl_Temp = False
        ' The checkbox positions are fixed by PopulatePrivacyTreeview: under Nodes(1), the
        ' children are history, cookies and temporary files, in that order.
        If frmMain.tvwPriv.Nodes(1).Nodes(0).Checked = True Then bCl_Hist = True
        If frmMain.tvwPriv.Nodes(1).Nodes(1).Checked = True Then bCl_Cookies = True
        If frmMain.tvwPriv.Nodes(1).Nodes(2).Checked = True Then bCl_Temp = True
        ' modIE.lGetIECacheItems fills the modIE arrays and counts for the requested kinds and
        ' returns their byte total. The result is assigned, not added, so this call must come
        ' before every step that adds to lTotalSpaceGained.
        lTotalSpaceGained = modIE.lGetIECacheItems(bCl_Cookies, bCl_Hist, bCl_Temp)

        If bCl_Cookies = True Then
            For i = 1 To modIE.lIECookieCount
                vRow(0) = "Cookie"
                vRow(1) = "Internet Explorer"
                vRow(2) = modIE.IECookies(i).sDomain & " on " & modIE.IECookies(i).sDate
                vRow(3) = modIE.IECookies(i).sSize
                vRow(4) = i
                frmMain.gridPrivOpt.Rows.Add(vRow)
            Next
        End If
        If bCl_Hist = True Then
            For i = 1 To modIE.lIEHistCount
                vRow(0) = "Browser History"
                vRow(1) = "Internet Explorer"
                vRow(2) = modIE.IEHistItems(i).sURL & " on " & modIE.IEHistItems(i).sDate
                vRow(3) = modIE.IEHistItems(i).sSize
                vRow(4) = i
                frmMain.gridPrivOpt.Rows.Add(vRow)
            Next
        End If
        If bCl_Temp = True Then
            For i = 1 To modIE.lIECacheItemCount
                vRow(0) = "Temporary Internet File"
                vRow(1) = "Internet Explorer"
                vRow(2) = modIE.IECacheItems(i).sFile & " on " & modIE.IECacheItems(i).sDate
                vRow(3) = modIE.IECacheItems(i).sSize
                vRow(4) = i
                frmMain.gridPrivOpt.Rows.Add(vRow)
            Next
        End If

        ' Temp and log generators insert their own grid rows directly, so their rows follow the
        ' browser rows.
        If frmMain.tvwPriv.Nodes(2).Nodes(0).Checked = True Then GenList_temp() 'temp files
        If frmMain.tvwPriv.Nodes(2).Nodes(4).Checked = True Then GenList_log() 'log files

        ' The common dialog list runs only when LastVisitedMRU exists, because GenList_recentCDLG
        ' reads that key without checking it.
        If frmMain.tvwPriv.Nodes(2).Nodes(1).Checked = True AndAlso _
        fDoesKeyExist("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\ComDlg32\LastVisitedMRU") _
        = True Then GenList_recentCDLG()

        If frmMain.tvwPriv.Nodes(2).Nodes(2).Checked = True Then GenList_recentStartMenuRun()
        If frmMain.tvwPriv.Nodes(2).Nodes(3).Checked = True Then GenList_recentWindows()

        ' Rows for everything AddRecentFile collected from the Run box, common dialog and recent
        ' document steps.
        For i = 1 To lRecentFileCount
            vRow(0) = RecentFiles(i).sType
            vRow(1) = RecentFiles(i).sProgram
            vRow(2) = RecentFiles(i).sFileName
            vRow(3) = RecentFiles(i).sSize
            vRow(4) = i
            frmMain.gridPrivOpt.Rows.Add(vRow)
        Next

        ' Walks three levels of the tree. Only checked per-program nodes under the first group
        ' have a Tag, and every other node returns from ListThisNodePriv at once.
        For Each n In frmMain.tvwPriv.Nodes
            If n.Checked = True Then ListThisNodePriv(n)
            Application.DoEvents()
            For Each n2 In n.Nodes
                If n2.Checked = True Then ListThisNodePriv(n2)
                Application.DoEvents()
                For Each n3 In n2.Nodes
                    If n3.Checked = True Then ListThisNodePriv(n3)
                    Application.DoEvents()
                Next
            Next
        Next

        For i = 1 To lPrivacyItems
            vRow(0) = PrivacyItems(i).sType
            vRow(1) = PrivacyItems(i).sProgram
            vRow(2) = PrivacyItems(i).sFileName
            vRow(3) = PrivacyItems(i).sSize
            vRow(4) = i
            frmMain.gridPrivOpt.Rows.Insert(frmMain.gridPrivOpt.RowCount, vRow)
        Next

        frmMain.txtPrivOptReport.Text = ""

        frmMain.txtPrivOptReport.Text = "History Eraser Report" & vbNewLine & vbNewLine
        ' When temporary files are unchecked, the report shows zero for them, whatever
        ' lGetIECacheItems counted.
        If bCl_Temp = False Then modIE.lIECacheItemCount = 0
        With frmMain.txtPrivOptReport
            .Text = .Text & "Total Space to be Gained: " & modFile.sBytesToString(lTotalSpaceGained) & vbNewLine & vbNewLine
            .Text = .Text & "Number of IE Cookies: " & modIE.lIECookieCount & vbNewLine
            .Text = .Text & "Number of IE Temporary Internet Files: " & modIE.lIECacheItemCount & vbNewLine
            .Text = .Text & "Number of IE History Entries: " & modIE.lIEHistCount & vbNewLine
            .Text = .Text & "Number of Windows Recent Items: " & lRecentFileCount & vbNewLine
            .Text = .Text & "Number of General Recent Items: " & lPrivacyItems
        End With

        ' Switches to the report tab and moves the caret to the end of the report text.
        frmMain.tabPrivOpt.SelectTab(1)
        frmMain.txtPrivOptReport.SelectionStart = frmMain.txtPrivOptReport.Text.Length
    End Sub

    ''' <summary>
    ''' Deletes every row now in the grid. For each row, column 0 picks the array and the deletion
    ''' method, and column 4 is the 1-based index into that array. Each deletion is wrapped so that
    ''' one failure skips only that row. Browser rows mark their kind so the matching special folder
    ''' is emptied after the loop. The grid and report are cleared at the end, but the arrays are
    ''' left as they are.
    ''' </summary>
    Public Sub ProcessPrivList()
        Dim sName As String
        Dim bieSessions As Boolean = False
        Dim bieHistory As Boolean = False
        Dim bieCache As Boolean = False
        Dim rKey As RegistryKey
        Dim lIter As Integer
        Dim lRow As Integer

        For lRow = 0 To (frmMain.gridPrivOpt.RowCount - 1)
            sName = frmMain.gridPrivOpt.Rows(lRow).Cells(0).Value
            lIter = frmMain.gridPrivOpt.Rows(lRow).Cells(4).Value
            Select Case sName

                ' Log and temp rows both index RemFiles and delete the file directly.
                Case "Log File"
                    Try
                        System.IO.File.Delete(RemFiles(lIter).sFileName)
                    Catch ex As Exception
                    End Try

                Case "Temp File"
                    Try
                        System.IO.File.Delete(RemFiles(lIter).sFileName)
                    Catch ex As Exception
                    End Try

                ' Recent documents are removed in two places: the RecentDocs registry value and
                ' the matching .lnk shortcut in the Recent folder. If the value delete throws, the
                ' shortcut is not deleted.
                Case "Recent Document"
                    Try
                        ' Stored key paths may start with "HKEY_CURRENT_USER\"; removing that
                        ' prefix makes them relative to Registry.CurrentUser. Paths stored without
                        ' it, as GenList_recentCDLG stores them, pass through unchanged.
                        rKey = Registry.CurrentUser.OpenSubKey(RecentFiles(lIter).sRegKeyToDel.Replace( _
                                                            "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(RecentFiles(lIter).sRegValToDel)
                        File.Delete(RecentFiles(lIter).sFilToDel)
                    Catch ex As Exception
                    End Try

                Case "Recent Command"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(RecentFiles(lIter).sRegKeyToDel.Replace( _
                                                            "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(RecentFiles(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                Case "Recent File"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(RecentFiles(lIter).sRegKeyToDel.Replace( _
                                                       "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(RecentFiles(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                ' The cases from here to "Opened Directories" correspond to sType values defined
                ' in CT_RFLs and index PrivacyItems.
                Case "Opened Files"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(PrivacyItems(lIter).sRegKeyToDel.Replace( _
                                                                  "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(PrivacyItems(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                Case "Extracted Files"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(PrivacyItems(lIter).sRegKeyToDel.Replace( _
                                                                  "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(PrivacyItems(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                Case "Last Folder"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(PrivacyItems(lIter).sRegKeyToDel.Replace( _
                                                                  "HKEY_CURRENT_USER\", ""), True)
                        ' This type comes from the single-value CT_RFLs entry (fClearVal True), so
                        ' the value is set to an empty string rather than removed.
                        rKey.SetValue(PrivacyItems(lIter).sRegValToDel, "")
                    Catch ex As Exception
                    End Try

                Case "Viewed Files"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(PrivacyItems(lIter).sRegKeyToDel.Replace( _
                                                                  "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(PrivacyItems(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                Case "Opened Directories"
                    Try
                        rKey = Registry.CurrentUser.OpenSubKey(PrivacyItems(lIter).sRegKeyToDel.Replace( _
                                                                  "HKEY_CURRENT_USER\", ""), True)
                        rKey.DeleteValue(PrivacyItems(lIter).sRegValToDel)
                    Catch ex As Exception
                    End Try

                ' The URL is copied to unmanaged ANSI memory for the DeleteUrlCacheEntry call, and
                ' that buffer is freed afterwards.
                Case "Cookie"
                    bieSessions = True
                    Try
                        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(IECookies(lIter).sURL)
                        DeleteUrlCacheEntry(ptr)
                        Marshal.FreeHGlobal(ptr)
                    Catch ex As Exception
                    End Try

                Case "Browser History"
                    bieHistory = True
                    Try
                        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(IEHistItems(lIter).sURL)
                        DeleteUrlCacheEntry(ptr)
                        Marshal.FreeHGlobal(ptr)
                    Catch ex As Exception
                    End Try

                Case "Temporary Internet File"
                    bieCache = True
                    Try
                        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(IECacheItems(lIter).sURL)
                        DeleteUrlCacheEntry(ptr)
                        Marshal.FreeHGlobal(ptr)
                    Catch ex As Exception
                    End Try
            End Select
            ' Each registry row opens its own key, which is closed once the row is done.
            If rKey IsNot Nothing Then rKey.Close() : rKey = Nothing
        Next

        ' After the row loop, each browser item kind that had at least one row triggers deletion
        ' of all top-level files in its special folder. The Try wraps the whole loop, so the first
        ' file that cannot be deleted ends deletion for that folder.
        Try
            If bieSessions = True Then
                Dim s() As String = Directory.GetFiles(System.Environment. _
                                                    GetFolderPath(Environment.SpecialFolder.Cookies))
                Dim t As String

                For Each t In s
                    File.Delete(t)
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If bieHistory = True Then
                Dim s() As String = Directory.GetFiles(System.Environment. _
                                                    GetFolderPath(Environment.SpecialFolder.History))
                Dim t As String
                For Each t In s
                    File.Delete(t)
                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If bieCache = True Then
                Dim s() As String = Directory.GetFiles(System.Environment. _
                                                    GetFolderPath(Environment.SpecialFolder.InternetCache))
                Dim t As String
                For Each t In s
                    File.Delete(t)
                Next
            End If
        Catch ex As Exception
        End Try

        frmMain.txtPrivOptReport.Text = ""
        frmMain.gridPrivOpt.Rows.Clear()
        frmMain.tabPrivOpt.SelectTab(0)
    End Sub

    ''' <summary>
    ''' Expands one checked tree node into PrivacyItems. A node with an empty Tag returns at once.
    ''' For a utility node, each index in its Tag, such as "7;8", calls GenPrivListSpecific with
    ''' that CT_RFLs entry.
    ''' </summary>
    Private Sub ListThisNodePriv(ByVal n As TreeNode)
        If Len(n.Tag) = 0 Then Exit Sub
        'get the utilities group
        If Left(n.Name, ("recentUtility").Length) = "recentUtility" Then
            For Each item As String In Split(n.Tag, ";")
                GenPrivListSpecific(CT_RFLs(CInt(item)).sRegKey, CT_RFLs(CInt(item)).sValue, CT_RFLs(CInt(item)).sFileMask, _
                                    CT_RFLs(CInt(item)).sProgram, CT_RFLs(CInt(item)).sType)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads one CT_RFLs location under HKEY_CURRENT_USER and appends PrivacyItems. If the key is
    ''' missing, OpenSubKey gives Nothing, the next call throws, and the exception is swallowed, so
    ''' nothing is added. Size is estimated from string lengths in characters, not from any file.
    ''' </summary>
    Public Sub GenPrivListSpecific(ByVal sKey As String, ByVal sVal As String, ByVal sFileMask As String, _
                                   ByVal sProgram As String, ByVal sType As String)
        Dim rKey As RegistryKey = Nothing
        Dim sValData As String, sValName As String

        Try
            rKey = Registry.CurrentUser.OpenSubKey(sKey)

            ' Single-value mode: one item, marked fClearVal so that the value is blanked later. An
            ' empty or missing value adds nothing.
            If sVal <> "" Then
                sValData = rKey.GetValue(sVal)
                If sValData <> "" Then
                    lPrivacyItems += 1
                    ReDim Preserve PrivacyItems(lPrivacyItems)
                    With PrivacyItems(lPrivacyItems)
                        .sFileName = sValData
                        .sRegKeyToDel = sKey
                        .sRegValToDel = sVal
                        .sProgram = sProgram
                        .sType = sType
                        ' Counts only the data length; for example, data "C:\dir" adds 6.
                        lTotalSpaceGained += sValData.Length
                        .sSize = modFile.sBytesToString(sValData.Length)
                        .fClearVal = True
                    End With
                End If
            Else
                'loop through each value in key
                For Each sValName In rKey.GetValueNames
                    sValData = rKey.GetValue(sValName)
                    'If the value found is a file location
                    If modFile.sParsePathFromString(sValData) <> "" Then
                        'add it to the tree
                        lPrivacyItems += 1
                        ReDim Preserve PrivacyItems(lPrivacyItems)
                        With PrivacyItems(lPrivacyItems)
                            .sFileName = sValData
                            .sRegKeyToDel = sKey
                            .sRegValToDel = sValName
                            .sProgram = sProgram
                            .sType = sType
                            ' Counts both name and data; for example, value name "0" with data
                            ' "C:\a.zip" adds 1 + 8 = 9.
                            lTotalSpaceGained += sValData.Length + sValName.Length
                            .sSize = modFile.sBytesToString(sValData.Length + sValName.Length)
                            .fClearVal = False
                        End With
                    End If
                Next sValName
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Gen Lists"


    ''' <summary>
    ''' Returns True when the key can be opened and its value names read. A missing key makes
    ''' OpenSubKey return Nothing, and the GetValueNames call then throws, which gives False. Only
    ''' HKEY_LOCAL_MACHINE and HKEY_CURRENT_USER paths are recognised; any other root returns False.
    ''' The return type is not declared, so the result is an Object holding a Boolean.
    ''' </summary>
    Public Function fDoesKeyExist(ByVal sKey As String)
        Dim rKey As RegistryKey

        ' InStr returns the match position, and any position above zero counts as True here; the
        ' root and its trailing backslash are then removed so the path is relative to the hive.
        If InStr(sKey, "HKEY_LOCAL_MACHINE") Then
            sKey = sKey.Replace("HKEY_LOCAL_MACHINE\", "")
            Try
                rKey = Registry.LocalMachine.OpenSubKey(sKey)
                rKey.GetValueNames()
            Catch ex As Exception
                Return False
            End Try
            Return True
        ElseIf InStr(sKey, "HKEY_CURRENT_USER") Then
            sKey = sKey.Replace("HKEY_CURRENT_USER\", "")
            Try
                rKey = Registry.CurrentUser.OpenSubKey(sKey)
                rKey.GetValueNames()
            Catch ex As Exception
                Return False
            End Try
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Lists files directly in the WINDIR folder whose extension is ".log", without going into
    ''' subfolders. Each match is appended to RemFiles and inserted into the grid at once, with
    ''' column 4 holding its RemFiles index.
    ''' </summary>
    Public Sub GenList_log()
        Dim dir As DirectoryInfo

        dir = New DirectoryInfo(System.Environment.GetEnvironmentVariable("WINDIR"))

        Dim file As System.IO.FileInfo
        Dim vRow(4) As Object

        For Each file In dir.GetFiles
            If file.Extension = ".log" Then
                lRemFileCount += 1
                ReDim Preserve RemFiles(lRemFileCount)
                RemFiles(lRemFileCount).sFileName = file.FullName
                RemFiles(lRemFileCount).sSize = modFile.sBytesToString(file.Length)
                RemFiles(lRemFileCount).sType = "Log File"
                RemFiles(lRemFileCount).sProgram = "Windows"
                vRow(0) = RemFiles(lRemFileCount).sType
                vRow(1) = RemFiles(lRemFileCount).sProgram
                vRow(2) = RemFiles(lRemFileCount).sFileName
                vRow(3) = RemFiles(lRemFileCount).sSize
                vRow(4) = lRemFileCount
                frmMain.gridPrivOpt.Rows.Insert(frmMain.gridPrivOpt.RowCount, vRow)
            End If
            System.Windows.Forms.Application.DoEvents()
        Next 'file
    End Sub

    ''' <summary>
    ''' Scans the TEMP folder and then WINDIR\Temp, adding each folder's byte total to
    ''' lTotalSpaceGained.
    ''' </summary>
    Public Sub GenList_temp()
        lTotalSpaceGained += lTempHelper(System.Environment.GetEnvironmentVariable("TEMP"))
        lTotalSpaceGained += lTempHelper(System.Environment.GetEnvironmentVariable("WINDIR") & "\Temp")
    End Sub

    ''' <summary>
    ''' Lists each file directly inside sInDir as a "Temp File" in RemFiles and the grid, and
    ''' returns the bytes found. Subfolders are not listed; their sizes only count toward the total,
    ''' through modFile.lGetDirSize. An exception stops the scan, and the bytes counted up to that
    ''' point are still returned.
    ''' </summary>
    Private Function lTempHelper(ByVal sInDir As String) As Long
        Dim dir As DirectoryInfo, dirs As DirectoryInfo, file As FileInfo
        Dim lTempTotalSpaceGained As Long
        Dim vRow(4) As Object

        dir = New DirectoryInfo(sInDir)

        Try
            For Each file In dir.GetFiles
                lRemFileCount += 1
                ReDim Preserve RemFiles(lRemFileCount)
                RemFiles(lRemFileCount).sFileName = file.FullName
                RemFiles(lRemFileCount).sSize = modFile.sBytesToString(file.Length)
                RemFiles(lRemFileCount).sType = "Temp File"
                RemFiles(lRemFileCount).sProgram = "Windows"
                vRow(0) = RemFiles(lRemFileCount).sType
                vRow(1) = RemFiles(lRemFileCount).sProgram
                vRow(2) = RemFiles(lRemFileCount).sFileName
                vRow(3) = RemFiles(lRemFileCount).sSize
                vRow(4) = lRemFileCount
                frmMain.gridPrivOpt.Rows.Insert(frmMain.gridPrivOpt.RowCount, vRow)
                lTempTotalSpaceGained += file.Length
                Application.DoEvents()
            Next file

            For Each dirs In dir.GetDirectories
                lTempTotalSpaceGained += modFile.lGetDirSize(dirs.FullName)
                Application.DoEvents()
            Next dirs
        Catch ex As Exception
        End Try

        Return lTempTotalSpaceGained
    End Function

    ''' <summary>
    ''' Reads the RecentDocs values and lists each one whose shortcut exists in the Recent folder.
    ''' The Recent folder path is set first, because AddRecentFile builds the delete path from it.
    ''' </summary>
    Public Sub GenList_recentWindows()
        'for non-directory specific items like Start Menu items only
        'begin recent documents check
        sRecentFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Recent)
        Dim rKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\" & _
                                                                  "Explorer\RecentDocs")
        If rKey Is Nothing Then Exit Sub
        Dim b() As Byte
        Dim sValName As String, sValData As String, sFilesize As String
        Dim fInfo As FileInfo, lTotalSize As Long
        For Each sValName In rKey.GetValueNames() 'loop through each value in key
            ' Skips the two bookkeeping values, so only per-document entries are read.
            If (sValName <> "MRUListEx") And (sValName <> "ViewStream") Then 'we dont care about mrulist numbers
                b = rKey.GetValue(sValName)
                ' Each value is binary data that begins with a UTF-16 name. Decoding it as Unicode
                ' and cutting at the first null character keeps just that name; for example, bytes
                ' decoding to "notes.txt" followed by a null and more data give "notes.txt".
                sValData = System.Text.Encoding.Unicode.GetString(b) 'default encoding is bogus, causes null chars
                If InStr(sValData, Chr(0)) Then sValData = Microsoft.VisualBasic.Left(sValData, InStr(sValData, Chr(0)) - 1)
                ' The size counts the raw registry value plus the shortcut file; for example, a
                ' 120-byte value and a 900-byte .lnk give 1020.
                lTotalSize = b.Length
                Try
                    fInfo = New FileInfo(sRecentFolder & "\" & sValData & ".lnk")
                    ' FileInfo.Length throws when the shortcut does not exist, so entries without
                    ' a .lnk are skipped and add nothing to the totals.
                    lTotalSize += fInfo.Length
                    lTotalSpaceGained += lTotalSize
                    sFilesize = modFile.sBytesToString(lTotalSize)
                    AddRecentFile(sRecentFolder & "\" & sValData & ".lnk", _
                        "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\RecentDocs", _
                            sValName, "Start Menu Recent Docs", sValData, sFilesize, "Recent Document")
                Catch ex As Exception
                End Try
            End If
        Next sValName
        'end


    End Sub

    ''' <summary>
    ''' Lists every RunMRU value, each sized by the length of its text, as a "Recent Command". The
    ''' Recent folder path is not used for deletion, because ProcessPrivList removes only the
    ''' registry value for this type.
    ''' </summary>
    Public Sub GenList_recentStartMenuRun()
        Dim rKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\" & _
                                                                  "Explorer\RunMRU")
        ' A profile that has never used the Run box has no such key, and nothing to list.
        If rKey Is Nothing Then Exit Sub

        Dim sValData As String, sFilesize As String, sValName As String
        For Each sValName In rKey.GetValueNames() 'loop through each value in key
            sValData = rKey.GetValue(sValName)
            sFilesize = modFile.sBytesToString(Len(sValData))
            AddRecentFile("", "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\" & _
                            "RunMRU", sValName, "Start Menu 'Run' Box", sValData, sFilesize, "Recent Command")
        Next sValName
    End Sub

    ''' <summary>
    ''' Lists common dialog history in two passes: LastVisitedMRU values, then the values in each
    ''' OpenSaveMRU subkey. Both store key paths without the hive prefix, which ProcessPrivList
    ''' accepts because it only removes that prefix when present.
    ''' </summary>
    Public Sub GenList_recentCDLG()
        Dim rKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\" & _
                                                                  "CurrentVersion\Explorer\ComDlg32\LastVisitedMRU")
        Dim rSubKey As RegistryKey
        Dim sValData As String, sValName As String

        'check for file ext specific instances of Comdlgs LastVisitedMRU
        For Each sValName In rKey.GetValueNames() 'loop through each value in key
            If sValName <> "MRUList" Then
                ' LastVisitedMRU values hold two UTF-16 strings separated by nulls. The first null
                ' is replaced with a visible separator and a trailing null is dropped; for
                ' example, "a.exe", null, "C:\dir", null becomes "a.exe  -  C:\dir".
                sValData = System.Text.Encoding.Unicode.GetString(rKey.GetValue(sValName))
                sValData = Replace(sValData, Chr(0), "  -  ", , 1)
                If Right(sValData, 1) = Chr(0) Then sValData = Microsoft.VisualBasic.Left(sValData, Len(sValData) - 1)
                AddRecentFile("", "Software\Microsoft\Windows\CurrentVersion\Explorer\ComDlg32\LastVisitedMRU", _
                                sValName, "Common File Open Window", sValData, _
                                modFile.sBytesToString(Len(sValData)), "Recent File")
            End If
        Next sValName
        System.Windows.Forms.Application.DoEvents()

        'check for extension specific lists with mrus
        rKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\" & _
                                               "ComDlg32\OpenSaveMRU")
        Dim sSubKeyFullName As String
        ' Each OpenSaveMRU subkey holds its own MRU values. The subkey name, plus a trailing
        ' backslash, is stored in the key path so that ProcessPrivList reopens that subkey.
        For Each sSubKeyFullName In rKey.GetSubKeyNames
            rSubKey = rKey.OpenSubKey(sSubKeyFullName)
            For Each sValName In rSubKey.GetValueNames() 'loop through each value in key
                If sValName <> "MRUList" Then
                    ' These values are read as strings, and each item's size is their length in
                    ' characters.
                    sValData = rSubKey.GetValue(sValName)
                    AddRecentFile("", "Software\Microsoft\Windows\CurrentVersion\Explorer\ComDlg32\" & _
                                  "OpenSaveMRU\" & sSubKeyFullName & "\", sValName, _
                                  "Common File Open Window", sValData, _
                                  modFile.sBytesToString(Len(sValData)), "Recent File")
                End If
            Next sValName
            System.Windows.Forms.Application.DoEvents()
        Next sSubKeyFullName

        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

    ''' <summary>
    ''' Appends one record to RecentFiles. The delete path is always built from sRecentFolder, the
    ''' display name and ".lnk", so it points into the Recent folder that GenList_recentWindows set.
    ''' ProcessPrivList deletes that file only for "Recent Document" rows.
    ''' </summary>
    Public Sub AddRecentFile(ByVal sFilToDel As String, ByVal sRegKeyToDel As String, ByVal sRegValToDel As String, _
                                    ByVal sProgram As String, ByVal sFileName As String, ByVal sSize As String, ByVal sType As String)
        lRecentFileCount += 1
        ReDim Preserve RecentFiles(lRecentFileCount)
        RecentFiles(lRecentFileCount).sFilToDel = sRecentFolder & "\" & sFileName & ".lnk"
        RecentFiles(lRecentFileCount).sRegKeyToDel = sRegKeyToDel
        RecentFiles(lRecentFileCount).sRegValToDel = sRegValToDel
        RecentFiles(lRecentFileCount).sProgram = sProgram
        RecentFiles(lRecentFileCount).sFileName = sFileName
        RecentFiles(lRecentFileCount).sSize = sSize
        RecentFiles(lRecentFileCount).sType = sType
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Module
