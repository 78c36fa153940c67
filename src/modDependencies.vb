' Lets the user pick a file and shows its version details, file details and imported DLLs in three
' grids on frmMain. DependsBrowse loads the file into the module-level df, taking the import list
' from PE_COFF_HEADER. It then sets fDepLoaded and calls DependsDisplayUpdate. That routine
' refills the grids from df and calls DllNav, which lists the functions taken from the DLL in the
' selected top-right row.
Imports ProCleaner.modPEHeader.PE_COFF_HEADER

Module modDependencies
    ''' <summary>
    ''' Holds one browsed file. fImp is True only when imp came from a successful parse, and the
    ''' display code reads imp only then.
    ''' </summary>
    Public Structure DEPENDENCY_FILE
        Dim fi As IO.FileInfo
        Dim fvi As FileVersionInfo
        Dim imp() As DLLImport
        Dim fImp As Boolean
    End Structure

    Public df As DEPENDENCY_FILE
    Public fDepLoaded As Boolean = False

    Sub DependsBrowse()
        Dim sFilename As String

        ' A cancelled dialog keeps the last FileName, so its result is checked as well as an
        ' empty FileName.
        If frmMain.ofdDepends.ShowDialog() = DialogResult.Cancel Then Exit Sub

        If frmMain.ofdDepends.FileName = "" Then Exit Sub

        sFilename = frmMain.ofdDepends.FileName
        frmMain.txtDependsFileName.Text = sFilename

        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(sFilename)
        Dim fi As New IO.FileInfo(sFilename)

        ' Only the PE parse is guarded. If it throws, fImp becomes False and the import grids stay
        ' empty, while the version and file details below are still stored and shown.
        Try
            Dim pe As New modPEHeader.PE_COFF_HEADER
            pe.LoadPEFile(sFilename)

            With df
                .imp = pe.DllImports
                .fImp = True
            End With
        Catch ex As Exception
            MsgBox("The following error occurred loading the file: " & vbCrLf & vbCrLf & """" & ex.Message & """" & vbCrLf & vbCrLf & _
            "DLL Imports will not be viewable.")

            df.fImp = False
        End Try

        With df
            .fi = fi
            .fvi = fvi
        End With

        fDepLoaded = True

        DependsDisplayUpdate()
    End Sub

    Sub DependsDisplayUpdate()
        Dim sRow As String()
        ' Two slots, label and value, are refilled for every row, since each Rows.Add copies the
        ' values into its new row.
        ReDim sRow(1)

        frmMain.gridDependsLeft.Rows.Clear()
        With df.fvi
            sRow(0) = "File Description"
            sRow(1) = .FileDescription
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "Original Filename"
            sRow(1) = .OriginalFilename
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "Intenal Name"
            sRow(1) = .InternalName
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "Company Name"
            sRow(1) = .CompanyName
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "Legal Copyright"
            sRow(1) = .LegalCopyright
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "Legal Trademarks"
            sRow(1) = .LegalTrademarks
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "File Version"
            sRow(1) = .FileVersion
            frmMain.gridDependsLeft.Rows.Add(sRow)
        End With
        With df.fi
            sRow(0) = "Full Filename"
            sRow(1) = .FullName
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "File Extension"
            sRow(1) = .Extension
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "File Size"
            sRow(1) = sBytesToString(.Length)
            frmMain.gridDependsLeft.Rows.Add(sRow)
            sRow(0) = "File Creation Date"
            sRow(1) = .CreationTime
            frmMain.gridDependsLeft.Rows.Add(sRow)
        End With

        'The Imports
        frmMain.gridDependsRightTop.Rows.Clear()
        frmMain.gridDependsRightBottom.Rows.Clear()
        If df.fImp Then
            Dim i As Integer
            For i = 0 To df.imp.Length - 1
                ' Unnamed imports are skipped, so column 1 keeps the df.imp index instead of
                ' relying on row position. With entry 1 unnamed, the rows hold 0, 2, 3, and DllNav
                ' reads that index back.
                If df.imp(i).Name <> "" Then
                    sRow(0) = df.imp(i).Name
                    sRow(1) = i
                    frmMain.gridDependsRightTop.Rows.Insert(frmMain.gridDependsRightTop.Rows.Count, sRow)
                End If
            Next
            ' This fills the function list for the current row. DllNav reads CurrentRow, which
            ' exists only when at least one named import has been added.
            If frmMain.gridDependsRightTop.CurrentRow IsNot Nothing Then DllNav()
        End If
    End Sub

    ''' <summary>
    ''' Shows named imports first, then ordinal imports, so ordinal 17 appears as "17 (Ordinal)".
    ''' The column header names the DLL.
    ''' </summary>
    Sub DllNav()
        ' df.imp is read only when a file is loaded and its imports parsed.
        If Not fDepLoaded Or Not df.fImp Then Exit Sub

        Dim iDLL As Integer
        iDLL = frmMain.gridDependsRightTop.CurrentRow.Cells(1).Value

        frmMain.gridDependsRightBottom.Rows.Clear()
        frmMain.gridDependsRightBottom.Columns(0).HeaderText = "Functions Imported From '" & frmMain.gridDependsRightTop.CurrentRow.Cells(0).Value & "'"
        ' fName and fOrd say which list exists, so a DLL imported only by ordinal shows just
        ' ordinals.
        If df.imp(iDLL).fName Then
            Dim s As String
            For Each s In df.imp(iDLL).ImportsByName
                frmMain.gridDependsRightBottom.Rows.Add(s)
            Next
        End If
        If df.imp(iDLL).fOrd Then
            Dim i As Integer
            For Each i In df.imp(iDLL).ImportsByOrdinal
                frmMain.gridDependsRightBottom.Rows.Add(i & " (Ordinal)")
            Next
        End If
    End Sub
End Module
