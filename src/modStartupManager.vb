' Lists the programs set to run at startup, whether from registry Run keys or from the user's
' Start Menu Startup folder, and lets the user disable, enable or remove them. LoadStartups is the
' entry point: it resets both counters, refills the two shared 1-based arrays and then rebuilds
' the grid, where each row stores its array index so that StartupNav and the action methods can
' find its record again. Disabling a registry entry deletes the value and records it as a
' "key;name;data" line in the regsmdisabled list. Disabling a Start Menu file moves it into the
' application folder and records a "backupName;originalPath" line in smsdisabled. Enabling
' reverses these steps, and each action ends by reloading everything. Option Compare Text makes
' the plain string comparisons here case-insensitive, so ".LNK" matches ".lnk".
Option Compare Text

Module modStartupManager
#Region "Structures"
    ''' <summary>
    ''' One registry startup entry. sKey holds the full key name including the hive, e.g.
    ''' "HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Run", and sBackup holds the
    ''' entry's regsmdisabled line only while it is disabled.
    ''' </summary>
    Structure RegistryStartup
        Public sKey As String
        Public sValName As String
        Public sValData As String
        Public valKind As Microsoft.Win32.RegistryValueKind
        Public sStartupName As String
        Public sStartupFile As String
        Public startupIcon As System.Drawing.Icon
        Public sStatus As String
        Public sRtf As String
        Public sBackup As String
    End Structure

    ''' <summary>
    ''' One Start Menu startup entry. For a disabled entry, sFolder and sFileName still describe the
    ''' original location, while sBackup holds its "backupName;originalPath" line from smsdisabled.
    ''' </summary>
    Structure StartMenuStartup
        Public sFolder As String
        Public sFileName As String
        Public fIsLink As Boolean
        Public sLinkTarget As String
        Public sStatus As String
        Public startupIcon As System.Drawing.Icon
        Public sRtf As String
        Public sBackup As String
    End Structure
#End Region
#Region "Variables"
    ''' <summary>
    ''' Index 0 is never filled. Entries run from 1 to lRegStartups, and each ReDim Preserve grows
    ''' the array by one slot as an entry is added.
    ''' </summary>
    Public RegStartups() As RegistryStartup
    Public lRegStartups As Long
    Public SMStartups() As StartMenuStartup
    Public lSMStartups As Long
#End Region

    Public Sub LoadStartMenuStartups()
        Dim StartupFolder As String
        StartupFolder = Environment.GetFolderPath(Environment.SpecialFolder.Startup)

        Dim fileinfo As System.IO.FileInfo
        Dim fso As New System.IO.DirectoryInfo(StartupFolder)

        ' Files are appended after any entries already loaded, so the registry entries keep the
        ' lower indexes.
        For Each fileinfo In fso.GetFiles

            ' Desktop.ini is skipped because it is folder metadata rather than a startup item.
            If Not fileinfo.Name = "." And Not fileinfo.Name = ".." And Not fileinfo.Name = "Desktop.ini" Then
                lSMStartups = lSMStartups + 1
                ' When the counter restarts at 1 on a reload, this shrinks the array to the new
                ' size and then regrows it, so a reused slot keeps whatever fields are not
                ' assigned below.
                ReDim Preserve SMStartups(lSMStartups)

                SMStartups(lSMStartups).sFolder = StartupFolder
                SMStartups(lSMStartups).sFileName = fileinfo.Name

                ' This icon comes from the file itself (the shortcut when it is a .lnk) and
                ' remains the fallback if the shortcut's target has no usable icon.
                SMStartups(lSMStartups).startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(StartupFolder + "\" + fileinfo.Name)
                '------------------------

                If fileinfo.Extension = ".lnk" Then
                    SMStartups(lSMStartups).fIsLink = True
                    ' The shortcut is resolved to its target path, which StartupNav later uses to
                    ' read version information.
                    Dim Shortcut As New ShellShortcut(StartupFolder + "\" + fileinfo.Name)
                    SMStartups(lSMStartups).sLinkTarget = Shortcut.Path

                    ' For shortcuts, the target's icon replaces the shortcut's own icon. A missing or
                    ' empty target keeps the shortcut's own icon.
                    Try
                        SMStartups(lSMStartups).startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(Shortcut.Path)
                    Catch
                    End Try
                    Shortcut.Dispose()
                Else
                    SMStartups(lSMStartups).fIsLink = False
                    ' A plain file is its own target, so the link target is just its full path.
                    SMStartups(lSMStartups).sLinkTarget = StartupFolder & "\" & fileinfo.Name
                End If

                SMStartups(lSMStartups).sStatus = "Enabled"
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one "Disabled" Start Menu entry for each line of smsdisabled, creating an empty list
    ''' first so that OpenText always finds a file.
    ''' </summary>
    Public Sub LoadDisabledStartMenuStartups()
        If Not IO.File.Exists(Application.StartupPath & "\smsdisabled") Then
            IO.File.WriteAllText(Application.StartupPath & "\smsdisabled", "")
        End If

        Using rStreamReader As IO.StreamReader = IO.File.OpenText(Application.StartupPath & "\smsdisabled")

            Dim sLine, sDisplayName, sSource As String

            Do While Not rStreamReader.EndOfStream
                sLine = rStreamReader.ReadLine

                lSMStartups = lSMStartups + 1
                ReDim Preserve SMStartups(lSMStartups)

                sDisplayName = Left$(sLine, InStr(sLine, ";") - 1)
                sLine = sLine.Replace(sDisplayName & ";", "")
                sSource = sLine

                ' The exact line is kept so that enabling or removing the entry can find and drop
                ' it from the list.
                SMStartups(lSMStartups).sBackup = sDisplayName & ";" & sSource

                'folder and file name
                Dim StartupFolder As String = Left$(sSource, InStrRev(sSource, "\") - 1)

                Dim fileinfo As New IO.FileInfo(Application.StartupPath & "\" & sDisplayName)

                SMStartups(lSMStartups).sFolder = StartupFolder
                ' Everything after the last backslash of the source path becomes the file name,
                ' e.g. "App.lnk".
                SMStartups(lSMStartups).sFileName = sSource.Replace(StartupFolder & "\", "")

                ' The icon is read from the moved copy in the application folder, because the
                ' original path no longer exists while the entry is disabled.
                SMStartups(lSMStartups).startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(Application.StartupPath & "\" & sDisplayName)

                ' The shortcut test uses the original file name, because the backup name carries a
                ' tick suffix instead of ".lnk".
                If Right$(sSource, 4) = ".lnk" Then
                    SMStartups(lSMStartups).fIsLink = True
                    Dim Shortcut As New ShellShortcut(Application.StartupPath & "\" & sDisplayName)
                    SMStartups(lSMStartups).sLinkTarget = Shortcut.Path

                    Try
                        SMStartups(lSMStartups).startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(Shortcut.Path)
                    Catch
                    End Try
                    Shortcut.Dispose()
                Else
                    SMStartups(lSMStartups).fIsLink = False
                    SMStartups(lSMStartups).sLinkTarget = sSource
                End If

                SMStartups(lSMStartups).sStatus = "Disabled"

            Loop
        End Using
    End Sub

    ''' <summary>
    ''' sSelectName is the grid name of a row to reselect after the reload. When it is empty, the
    ''' current cell is left wherever the cleared and refilled grid puts it.
    ''' </summary>
    Public Sub LoadStartups(Optional ByVal sSelectName As String = "")
        Dim lCounter As Long
        Dim row(5) As Object
        ' Both counters must be reset before loading. Otherwise every loader would keep appending
        ' to the previous contents.
        lRegStartups = 0
        lSMStartups = 0

        ' The loaders must run in this order because each one appends after the current counter.
        ' Rows then list enabled registry entries, disabled registry entries, Start Menu files and
        ' disabled Start Menu files.
        LoadRegStartups()
        LoadDisabledRegStartups()
        LoadStartMenuStartups()
        LoadDisabledStartMenuStartups()

        frmMain.gridStartupManager.Rows.Clear()

        For lCounter = 1 To lRegStartups
            ' Only entries whose key is filled are shown.
            If Not RegStartups(lCounter).sKey = "" Then
                row(0) = RegStartups(lCounter).startupIcon
                row(1) = RegStartups(lCounter).sStartupName
                row(2) = "Registry"
                row(3) = RegStartups(lCounter).sStatus
                ' Column 4 stores the array index, and column 2 selects which array that index
                ' belongs to. StartupNav and the action methods depend on both.
                row(4) = lCounter
                frmMain.gridStartupManager.Rows.Insert(frmMain.gridStartupManager.RowCount, row)
                frmMain.gridStartupManager.Rows(frmMain.gridStartupManager.RowCount - 1).Height = 36
            End If
        Next lCounter

        For lCounter = 1 To lSMStartups
            row(0) = SMStartups(lCounter).startupIcon
            ' The last four characters are dropped, so "App.lnk" shows as "App". A name shorter
            ' than four characters would make Left$ fail.
            row(1) = Left$(SMStartups(lCounter).sFileName, Len(SMStartups(lCounter).sFileName) - 4)
            row(2) = "Start Menu"
            row(3) = SMStartups(lCounter).sStatus
            row(4) = lCounter
            row(5) = SMStartups(lCounter).sBackup
            frmMain.gridStartupManager.Rows.Insert(frmMain.gridStartupManager.RowCount, row)
            frmMain.gridStartupManager.Rows(frmMain.gridStartupManager.RowCount - 1).Height = 36
        Next lCounter

        ' The loop runs through every row, so if several rows share the name, the last match
        ' becomes current.
        If Not sSelectName = "" Then
            For Each sRow As DataGridViewRow In frmMain.gridStartupManager.Rows
                Application.DoEvents()
                If sRow.Cells(1).Value = sSelectName Then
                    frmMain.gridStartupManager.CurrentCell = sRow.Cells(0)
                End If
            Next
        End If

        ' Refreshes the details pane and button states for whichever row is now current.
        StartupNav()
    End Sub

    ''' <summary>
    ''' Reads three machine-level keys and two user-level keys. A key that does not exist comes back
    ''' as Nothing, and LoadRegStartupsThis skips it.
    ''' </summary>
    Public Sub LoadRegStartups()
        Dim regKey As Microsoft.Win32.RegistryKey

        'machine level
        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        LoadRegStartupsThis(regKey)

        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce")
        LoadRegStartupsThis(regKey)

        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnceEx")
        LoadRegStartupsThis(regKey)

        'user level
        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        LoadRegStartupsThis(regKey)

        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\RunOnce")
        LoadRegStartupsThis(regKey)
    End Sub

    ''' <summary>
    ''' Appends one enabled entry for each string value in the key and then closes the key. Values
    ''' of any other kind are not listed at all.
    ''' </summary>
    Public Sub LoadRegStartupsThis(ByRef regKey As Microsoft.Win32.RegistryKey)
        Dim sValData, sVal As String
        Dim valKind As Microsoft.Win32.RegistryValueKind

        If regKey Is Nothing Then Exit Sub

        For Each sVal In regKey.GetValueNames
            valKind = regKey.GetValueKind(sVal)

            ' Only REG_SZ values are read. Expandable, multi-string and binary values are never
            ' listed.
            If valKind = Microsoft.Win32.RegistryValueKind.String Then
                sValData = regKey.GetValue(sVal)
                lRegStartups = lRegStartups + 1
                ReDim Preserve RegStartups(lRegStartups)
                With RegStartups(lRegStartups)
                    ' RegistryKey.Name includes the hive prefix, which the enable, disable and
                    ' remove methods look for to choose the hive.
                    .sKey = regKey.Name
                    .sStatus = "Enabled"
                    ' The slot may still hold a disabled entry's line from the last load.
                    .sBackup = ""
                    .sStartupName = sVal
                    .sValData = sValData
                    .sValName = sVal
                    ' The executable path is taken out of the value data, which may carry quotes
                    ' or arguments.
                    .sStartupFile = modFile.sParsePathFromString(sValData)
                    Try
                        ' ExtractAssociatedIcon throws when the file cannot be found. The entry
                        ' then shows the error icon and a missing status, and StartupNav disables
                        ' both Enable and Disable for it.
                        .startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(.sStartupFile)
                    Catch
                        .startupIcon = System.Drawing.SystemIcons.Error
                        .sStatus = "Missing - Recommend Remove"
                    End Try
                End With
            End If
        Next
        regKey.Close()
    End Sub

    ''' <summary>
    ''' Loads the regsmdisabled list, creating an empty one first. Each line is
    ''' "key;valueName;valueData", and lines with no ';' are skipped.
    ''' </summary>
    Public Sub LoadDisabledRegStartups()
        If Not IO.File.Exists(Application.StartupPath & "\regsmdisabled") Then
            IO.File.WriteAllText(Application.StartupPath & "\regsmdisabled", "")
        End If

        Dim rStreamReader As IO.StreamReader
        rStreamReader = IO.File.OpenText(Application.StartupPath & "\regsmdisabled")

        Dim sLine, sKey, sBackup, sStartupName, sValData As String

        Do While Not rStreamReader.EndOfStream
            sLine = rStreamReader.ReadLine

            ' InStr returns the position of ';', and any position above zero counts as True.
            If InStr(sLine, ";") Then
                sBackup = sLine

                'key
                sKey = Left$(sLine, InStr(sLine, ";") - 1)
                ' Replace removes every occurrence of "key;", not just the first, before the value
                ' name is split off the same way.
                sLine = sLine.Replace(sKey & ";", "")

                'value name (startup name)
                sStartupName = Left$(sLine, InStr(sLine, ";") - 1)
                ' The remainder is the value data as written, so a ';' inside the data survives.
                ' For example, "HKEY_CURRENT_USER\...\Run;Tool;C:\t.exe -a;b" gives the name
                ' "Tool" and the data "C:\t.exe -a;b".
                sLine = sLine.Replace(sStartupName & ";", "")

                'value data
                sValData = sLine

                lRegStartups = lRegStartups + 1
                ReDim Preserve RegStartups(lRegStartups)

                With RegStartups(lRegStartups)
                    .sKey = sKey
                    .sStatus = "Disabled"

                    .sStartupName = sStartupName
                    .sValData = sValData
                    .sValName = sStartupName
                    ' Parsed the same way as for an enabled entry, so a disabled entry whose file
                    ' is gone also shows as missing.
                    .sStartupFile = modFile.sParsePathFromString(sValData)

                    .sBackup = sBackup

                    Try
                        .startupIcon = System.Drawing.Icon.ExtractAssociatedIcon(.sStartupFile)
                    Catch
                        .startupIcon = System.Drawing.SystemIcons.Error
                        .sStatus = "Missing - Recommend Remove"
                    End Try
                End With
            End If
        Loop
        rStreamReader.Close()
    End Sub

    ''' <summary>
    ''' Shows the current row's icon and details and sets which of Disable, Enable and Remove may be
    ''' used. The record is found through column 2 (its type) and column 4 (its array index).
    ''' </summary>
    Public Sub StartupNav()
        Dim sStartupFile As String = Nothing
        Dim startupIcon As System.Drawing.Icon = Nothing
        Dim startupFileInfo As System.Diagnostics.FileVersionInfo
        Dim sRtf As String = Nothing, sLocation As String = Nothing, sDisplayName As String = Nothing, sStatus As String = Nothing

        ' With no entries listed there is no row to show, and nothing for the buttons to act on.
        If frmMain.gridStartupManager.CurrentRow Is Nothing Then
            frmMain.btnDisable.Enabled = False
            frmMain.btnEnable.Enabled = False
            frmMain.btnRemove.Enabled = False
            Exit Sub
        End If

        ' Only the "Registry" and "Start Menu" types are handled. Any other value would leave the
        ' icon Nothing.
        If frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Registry" Then
            startupIcon = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).startupIcon
            sRtf = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sRtf
            sLocation = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sKey
            sDisplayName = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sStartupName
            sStatus = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sStatus
            sStartupFile = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sStartupFile
        ElseIf frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Start Menu" Then
            startupIcon = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).startupIcon
            sRtf = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sRtf
            sLocation = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sFolder
            ' Applies the same four-character trim as the grid's name column, so the label matches
            ' the row.
            sDisplayName = Left$(SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sFileName, Len(SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sFileName) - 4)
            sStatus = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sStatus
            sStartupFile = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sLinkTarget
        End If

        ' The picture is repainted and pending messages are processed before the slower version
        ' lookup below.
        frmMain.picStartupIcon.Image = startupIcon.ToBitmap()
        frmMain.picStartupIcon.Refresh()
        Application.DoEvents()

        ' The status text decides the buttons. Enabled entries can be disabled, disabled entries
        ' can be enabled, and any other status, such as missing, allows only Remove.
        If frmMain.gridStartupManager.CurrentRow.Cells(3).Value = "Enabled" Then
            frmMain.btnDisable.Enabled = True
            frmMain.btnEnable.Enabled = False
            frmMain.btnRemove.Enabled = True
        ElseIf frmMain.gridStartupManager.CurrentRow.Cells(3).Value = "Disabled" Then
            frmMain.btnDisable.Enabled = False
            frmMain.btnEnable.Enabled = True
            frmMain.btnRemove.Enabled = True
        Else
            frmMain.btnDisable.Enabled = False
            frmMain.btnEnable.Enabled = False 'don't allow enabling for a missing file, since it won't say anything.
            frmMain.btnRemove.Enabled = True
        End If

        ' A non-empty sRtf stored in the record is shown as it is. Otherwise the text is built
        ' from an RTF template resource whose placeholder words are replaced.
        If sRtf = "" Then
            If IO.File.Exists(sStartupFile) Then 'grab more information on the file
                startupFileInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sStartupFile)
                sRtf = My.Resources.rtfStartup.ToString
                sRtf = sRtf.Replace("STARTUPTYPE", frmMain.gridStartupManager.CurrentRow.Cells(2).Value)
                ' Backslashes start control words in RTF, so each one in the location is doubled
                ' to show as a literal character.
                sRtf = sRtf.Replace("STARTUPLOCATION", sLocation.Replace("\", "\\"))
                sRtf = sRtf.Replace("STARTUPDISPLAYNAME", sDisplayName)
                sRtf = sRtf.Replace("STARTUPSTATUS", sStatus)
                frmMain.lblStartupItem.Text = sDisplayName
                ' The version fields come from the file's version resource. A field the file does
                ' not provide may come back as Nothing.
                sRtf = sRtf.Replace("COMPANYNAME", startupFileInfo.CompanyName)
                sRtf = sRtf.Replace("FILEDESCRIPTION", startupFileInfo.FileDescription)
                sRtf = sRtf.Replace("FILEVERSION", startupFileInfo.FileVersion)
                sRtf = sRtf.Replace("INTERNALNAME", startupFileInfo.InternalName)
                sRtf = sRtf.Replace("ORIGINALFILENAME", startupFileInfo.OriginalFilename)
                sRtf = sRtf.Replace("PRODUCTNAME", startupFileInfo.ProductName)
                sRtf = sRtf.Replace("PRODUCTVERSION", startupFileInfo.ProductVersion)
                sRtf = sRtf.Replace("LEGALCOPYRIGHTS", startupFileInfo.LegalCopyright)
                sRtf = sRtf.Replace("LEGALTRADEMARKS", startupFileInfo.LegalTrademarks)
                sRtf = sRtf.Replace("COMMENTS", startupFileInfo.Comments)
                sRtf = sRtf.Replace("PRIVATEBUILD", startupFileInfo.PrivateBuild)
                sRtf = sRtf.Replace("SPECIALBUILD", startupFileInfo.SpecialBuild)
                frmMain.rtbStartup.Rtf = sRtf
            Else
                sRtf = My.Resources.rtfStartupNotFound.ToString
                sRtf = sRtf.Replace("STARTUPTYPE", frmMain.gridStartupManager.CurrentRow.Cells(2).Value)
                sRtf = sRtf.Replace("STARTUPLOCATION", sLocation.Replace("\", "\\"))
                sRtf = sRtf.Replace("STARTUPDISPLAYNAME", sDisplayName)
                sRtf = sRtf.Replace("STARTUPSTATUS", sStatus)
                frmMain.lblStartupItem.Text = sDisplayName
            End If

            frmMain.rtbStartup.Rtf = sRtf
        Else
            frmMain.rtbStartup.Rtf = sRtf
        End If
    End Sub

    Public Sub StartupEnable()
        ' The name is read before the reload, because LoadStartups clears the grid. It is then
        ' passed back so the same item is selected again.
        Dim sStartupName As String = frmMain.gridStartupManager.CurrentRow.Cells(1).Value

        If MsgBox("Enable '" & sStartupName & "' to run at startup?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Registry" Then
                ' The record is passed by value, so any changes the enable routine makes to its
                ' copy never reach the array, which is rebuilt right after.
                StartupBackupRegEnable(RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)))
                LoadStartups(sStartupName)
            ElseIf frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Start Menu" Then
                StartupBackupSMEnable(SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)))
                LoadStartups(sStartupName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as StartupEnable, except that the disable routines are called.
    ''' </summary>
    Public Sub StartupDisable()
        Dim sStartupName As String = frmMain.gridStartupManager.CurrentRow.Cells(1).Value

        If MsgBox("Disable '" & sStartupName & "' from running at startup? (You can re-enable it at any time in the future)", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Registry" Then
                StartupBackupReg(RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)))
                LoadStartups(sStartupName)
            ElseIf frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Start Menu" Then
                StartupBackupSM(SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)))
                LoadStartups(sStartupName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disables a Start Menu item by moving its file into the application folder under a unique
    ''' name and then recording that name together with the original full path in smsdisabled.
    ''' </summary>
    Public Sub StartupBackupSM(ByVal SMStartup As StartMenuStartup)
        ' Three characters are dropped and the dot is kept, so "App.lnk" becomes "App.".
        Dim sName As String = Left$(SMStartup.sFileName, Len(SMStartup.sFileName) - 3)
        ' Appending the current tick count, e.g. "App.638123...", keeps two disabled items with
        ' the same name from colliding in the application folder.
        Dim sbackup As String = sName & Now.Ticks.ToString
        Try
            ' If the move fails, the method leaves before touching the list, so no line is
            ' recorded for a file that is still in place.
            System.IO.File.Move(SMStartup.sFolder & "\" & SMStartup.sFileName, Application.StartupPath & "\" & sbackup)
        Catch ex As Exception
            MsgBox("Unable to move the file: '" & SMStartup.sFolder & "\" & SMStartup.sFileName & "'  -  The file is likely in use. Please close this file, and then try again.", MsgBoxStyle.Information)
            Exit Sub
        End Try

        Dim sLine As String
        ' The whole list is read and then written back with the new line at the end, which amounts
        ' to appending it.
        sLine = IO.File.ReadAllText(Application.StartupPath & "\smsdisabled")
        Dim rStreamWriter As IO.StreamWriter
        rStreamWriter = IO.File.CreateText(Application.StartupPath & "\smsdisabled")
        rStreamWriter.Write(sLine)
        rStreamWriter.WriteLine(sbackup & ";" & SMStartup.sFolder & "\" & SMStartup.sFileName)
        rStreamWriter.Close()

    End Sub

    ''' <summary>
    ''' Reverses StartupBackupSM: the backup file is moved back to its original path, and then every
    ''' list line equal to the entry's stored line is dropped.
    ''' </summary>
    Public Sub StartupBackupSMEnable(ByVal SMStartup As StartMenuStartup)
        Application.DoEvents()

        ' The stored line looks like "App.6381;C:\...\Startup\App.lnk". The part before ';' names
        ' the backup file, and the rest is the destination.
        Dim sSource As String = SMStartup.sBackup
        Dim sOriginalName As String = Left$(SMStartup.sBackup, InStr(SMStartup.sBackup, ";") - 1)
        Dim sDestination As String = sSource.Replace(sOriginalName & ";", "")

        Try
            ' If the move fails, the method leaves and the list line stays, so the entry still
            ' shows as disabled.
            System.IO.File.Move(Application.StartupPath & "\" & sOriginalName, sDestination)
        Catch ex As Exception
            MsgBox("Unable to move the file: '" & sDestination & "'  -  The file is likely in use. Please close this file, and then try again.", MsgBoxStyle.Information)
            Exit Sub
        End Try

        'clean the file up
        Dim lLines() As String
        lLines = IO.File.ReadAllLines(Application.StartupPath & "\smsdisabled")
        Dim rStreamWriter As IO.StreamWriter
        rStreamWriter = IO.File.CreateText(Application.StartupPath & "\smsdisabled")

        ' Lines are compared as whole strings, so any exact duplicates of the line are removed
        ' too.
        For Each sLine As String In lLines
            If Not sLine = SMStartup.sBackup Then
                rStreamWriter.WriteLine(sLine)
            End If
        Next sLine

        rStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Writes the value back into its key and then removes the matching line from regsmdisabled.
    ''' </summary>
    Public Sub StartupBackupRegEnable(ByVal regItem As RegistryStartup)
        Dim rStreamWriter As IO.StreamWriter
        Dim regWriteKey As Microsoft.Win32.RegistryKey

        Dim sVal As String
        ' The line is rebuilt in the same "key;name;data" form that StartupBackupReg wrote, so
        ' that it matches exactly.
        sVal = regItem.sKey & ";" & regItem.sValName & ";" & regItem.sValData

        ' OpenSubKey takes a path relative to the hive, so the hive prefix from RegistryKey.Name
        ' is stripped first.
        If InStr(regItem.sKey, "HKEY_LOCAL_MACHINE", CompareMethod.Text) Then
            regItem.sKey = regItem.sKey.Replace("HKEY_LOCAL_MACHINE\", "")
            regWriteKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regItem.sKey, True)
            ' A String argument makes SetValue write a REG_SZ value, the only kind the loader
            ' lists.
            regWriteKey.SetValue(regItem.sValName, regItem.sValData)
            regWriteKey.Close()
        ElseIf InStr(regItem.sKey, "HKEY_CURRENT_USER", CompareMethod.Text) Then
            regItem.sKey = regItem.sKey.Replace("HKEY_CURRENT_USER\", "")
            regWriteKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regItem.sKey, True)
            regWriteKey.SetValue(regItem.sValName, regItem.sValData)
            regWriteKey.Close()
        End If

        'clean the file up
        Dim lLines() As String
        Dim sLine As String
        ' The list is rewritten without the matching line even when the key was under neither
        ' hive.
        lLines = IO.File.ReadAllLines(Application.StartupPath & "\regsmdisabled")
        rStreamWriter = IO.File.CreateText(Application.StartupPath & "\regsmdisabled")

        For Each sLine In lLines
            If Not sLine = sVal Then
                rStreamWriter.WriteLine(sLine)
            End If
        Next sLine

        rStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Disables a registry entry by deleting its value and then appending a "key;name;data" line to
    ''' regsmdisabled.
    ''' </summary>
    Public Sub StartupBackupReg(ByVal regItem As RegistryStartup)
        Dim regWriteKey As Microsoft.Win32.RegistryKey

        If InStr(regItem.sKey, "HKEY_LOCAL_MACHINE", CompareMethod.Text) Then
            regItem.sKey = regItem.sKey.Replace("HKEY_LOCAL_MACHINE\", "")
            regWriteKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regItem.sKey, True)
            ' The hive prefix is put back after opening, so the recorded key keeps the full form
            ' that the loader and StartupBackupRegEnable expect.
            regItem.sKey = "HKEY_LOCAL_MACHINE\" & regItem.sKey
            regWriteKey.DeleteValue(regItem.sValName)

            ' After a successful delete, GetValue returns Nothing, which compares equal to "". A
            ' value that is still present shows the message and stops before the list is written.
            If Not regWriteKey.GetValue(regItem.sValName) = "" Then
                MsgBox("Due to a registry permissions issue ProCleaner was unable to disable this startup item. If you are running Windows Vista, this is a known bug we are working on.", MsgBoxStyle.Information)
                Exit Sub
            End If

            regWriteKey.Close()
        ElseIf InStr(regItem.sKey, "HKEY_CURRENT_USER", CompareMethod.Text) Then
            regItem.sKey = regItem.sKey.Replace("HKEY_CURRENT_USER\", "")
            regWriteKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regItem.sKey, True)
            regItem.sKey = "HKEY_CURRENT_USER\" & regItem.sKey
            regWriteKey.DeleteValue(regItem.sValName)

            If Not regWriteKey.GetValue(regItem.sValName) = "" Then
                MsgBox("Due to a registry permissions issue ProCleaner was unable to disable this startup item. If you are running Windows Vista, this is a known bug we are working on.", MsgBoxStyle.Information)
                Exit Sub
            End If

            regWriteKey.Close()
        End If

        Dim sLine As String
        ' The list is read in full and rewritten with the new line added at the end.
        sLine = IO.File.ReadAllText(Application.StartupPath & "\regsmdisabled")
        Dim rStreamWriter As IO.StreamWriter
        rStreamWriter = IO.File.CreateText(Application.StartupPath & "\regsmdisabled")
        rStreamWriter.Write(sLine)
        ' The value data is written as it is, and the loader keeps everything after the second
        ' ';', so data containing ';' reads back unchanged.
        rStreamWriter.WriteLine(regItem.sKey & ";" & regItem.sValName & ";" & regItem.sValData)
        rStreamWriter.Close()
    End Sub

    ''' <summary>
    ''' Removes the current entry for good. Disabled entries are only dropped from their list, while
    ''' enabled ones are deleted from the registry or the Startup folder. The grid is then reloaded.
    ''' </summary>
    Public Sub StartupRemove()
        Dim sStartupName As String = frmMain.gridStartupManager.CurrentRow.Cells(1).Value

        If MsgBox("Remove the '" & sStartupName & "' startup entry?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Registry" Then
                ' A disabled registry entry exists only as a line in the list, so removing it only
                ' rewrites the list. Only disabled entries have that line, whatever their status
                ' shows, since a disabled entry whose file is gone shows as missing.
                If RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sBackup <> "" Then 'key items from disabled list
                    Dim lLines() As String
                    Dim sLine As String
                    lLines = IO.File.ReadAllLines(Application.StartupPath & "\regsmdisabled")
                    Dim rStreamWriter As IO.StreamWriter
                    rStreamWriter = IO.File.CreateText(Application.StartupPath & "\regsmdisabled")
                    For Each sLine In lLines
                        If Not sLine = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sBackup Then
                            rStreamWriter.WriteLine(sLine)
                        End If
                    Next sLine
                    rStreamWriter.Close()
                Else
                    ' An enabled registry entry is removed by deleting its value from the key
                    ' named in the record, with the hive chosen from the prefix.
                    Dim regItem As RegistryStartup = RegStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value))
                    Dim regKeyToRemove As Microsoft.Win32.RegistryKey
                    If InStr(regItem.sKey, "HKEY_LOCAL_MACHINE", CompareMethod.Text) Then
                        regItem.sKey = regItem.sKey.Replace("HKEY_LOCAL_MACHINE\", "")
                        regKeyToRemove = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regItem.sKey, True)
                        regKeyToRemove.DeleteValue(regItem.sValName)
                        If Not regKeyToRemove.GetValue(regItem.sValName) = "" Then
                            MsgBox("Unable to delete the startup item. If you are running Windows Vista, this is a known bug which we are working on.", MsgBoxStyle.Information)
                        End If
                        regKeyToRemove.Close()
                    ElseIf InStr(regItem.sKey, "HKEY_CURRENT_USER", CompareMethod.Text) Then
                        regItem.sKey = regItem.sKey.Replace("HKEY_CURRENT_USER\", "")
                        regKeyToRemove = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regItem.sKey, True)
                        regKeyToRemove.DeleteValue(regItem.sValName)
                        If Not regKeyToRemove.GetValue(regItem.sValName) = "" Then
                            MsgBox("Unable to delete the startup item. If you are running Windows Vista, this is a known bug which we are working on.", MsgBoxStyle.Information)
                        End If
                        regKeyToRemove.Close()
                    End If
                End If
            ElseIf frmMain.gridStartupManager.CurrentRow.Cells(2).Value = "Start Menu" Then
                ' For Start Menu rows the status text picks the branch. A disabled entry only
                ' loses its list line, and its moved copy stays in the application folder.
                If frmMain.gridStartupManager.CurrentRow.Cells(3).Value = "Disabled" Then
                    Dim lLines() As String
                    Dim sLine As String
                    lLines = IO.File.ReadAllLines(Application.StartupPath & "\smsdisabled")
                    Dim rStreamWriter As IO.StreamWriter
                    rStreamWriter = IO.File.CreateText(Application.StartupPath & "\smsdisabled")
                    For Each sLine In lLines
                        If Not sLine = SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sBackup Then
                            rStreamWriter.WriteLine(sLine)
                        End If
                    Next sLine
                    rStreamWriter.Close()
                Else
                    ' An entry that is not disabled is removed by deleting the file from its
                    ' Startup folder.
                    IO.File.Delete(SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sFolder & "\" & SMStartups(CInt(frmMain.gridStartupManager.CurrentRow.Cells(4).Value)).sFileName)
                End If
            End If

            ' The reload has no name to reselect, because the removed row no longer exists.
            LoadStartups()
        End If
    End Sub

End Module
