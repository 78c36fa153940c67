Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' Each test runs in one: a fresh main window, its own TEMP, WINDIR and URL cache folders, and
''' a record of every registry value, key and file the test touches, put back on Dispose.
''' </summary>
Public MustInherit Class Sandbox
    Implements IDisposable

    Protected ReadOnly Root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ProCleaner.Tests-" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly undo As New Stack(Of Action)

    Protected Sub New()
        For Each sName As String In {"TEMP", "WINDIR", "WININET_CACHE"}
            Dim sOld As String = System.Environment.GetEnvironmentVariable(sName)
            System.Environment.SetEnvironmentVariable(sName, Directory.CreateDirectory(Path.Combine(Root, sName)).FullName)
            undo.Push(Sub() System.Environment.SetEnvironmentVariable(sName, sOld))
        Next
    End Sub

    ''' <summary>The program's main window, made anew and shown as the program shows it.</summary>
    Protected Function Main() As ProCleaner.frmMain
        ProCleaner.My.MyProject.Forms.frmMain = Nothing
        ProCleaner.My.MyProject.Forms.frmMain.Show()
        Application.DoEvents()
        Return ProCleaner.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>Sets a registry value, making its key if needed; both are undone on Dispose.</summary>
    Protected Sub SetValue(ByVal hive As RegistryKey, ByVal sKey As String, ByVal sName As String, ByVal value As Object,
                           Optional ByVal kind As RegistryValueKind = RegistryValueKind.String)
        MakeKey(hive, sKey)
        Using k As RegistryKey = hive.OpenSubKey(sKey, True)
            Dim old As Object = k.GetValue(sName)
            Dim oldKind As RegistryValueKind = If(old Is Nothing, kind, k.GetValueKind(sName))
            k.SetValue(sName, value, kind)
            undo.Push(Sub()
                          Using k2 As RegistryKey = hive.OpenSubKey(sKey, True)
                              If old Is Nothing Then k2.DeleteValue(sName, False) Else k2.SetValue(sName, old, oldKind)
                              ' Mono writes a changed key out later, which the end of the test run may cut off.
                              k2.Flush()
                          End Using
                      End Sub)
        End Using
    End Sub

    ''' <summary>Makes a registry key; the topmost key it had to make is deleted on Dispose.</summary>
    Protected Sub MakeKey(ByVal hive As RegistryKey, ByVal sKey As String)
        Dim sMissing As String = sKey
        Do While sMissing.Contains("\") AndAlso hive.OpenSubKey(sMissing.Substring(0, sMissing.LastIndexOf("\"c))) Is Nothing
            sMissing = sMissing.Substring(0, sMissing.LastIndexOf("\"c))
        Loop
        ' Mono keeps the deepest key's view alive and would write it back unless it is deleted itself.
        If hive.OpenSubKey(sKey) Is Nothing Then undo.Push(Sub()
                                                          hive.DeleteSubKeyTree(sKey, False)
                                                          hive.DeleteSubKeyTree(sMissing, False)
                                                      End Sub)
        hive.CreateSubKey(sKey).Close()
    End Sub

    ''' <summary>Writes a file; on Dispose it is deleted, or its old content put back.</summary>
    Protected Function WriteFile(ByVal sPath As String, ByVal data() As Byte) As String
        Keep(sPath)
        File.WriteAllBytes(sPath, data)
        Return sPath
    End Function

    ''' <summary>Puts the file back as it is now on Dispose, or deletes it if it is missing now.</summary>
    Protected Sub Keep(ByVal sPath As String)
        Dim old() As Byte = If(File.Exists(sPath), File.ReadAllBytes(sPath), Nothing)
        undo.Push(Sub()
                      If old Is Nothing Then File.Delete(sPath) Else File.WriteAllBytes(sPath, old)
                  End Sub)
    End Sub

    ''' <summary>Runs this on Dispose, before what was registered earlier.</summary>
    Protected Sub OnDispose(ByVal a As Action)
        undo.Push(a)
    End Sub

    ''' <summary>
    ''' Answers the next modal box that shows a button with this text: types sTyped into its file
    ''' name box when given, then clicks the button. The box's message is added to Seen.
    ''' </summary>
    Protected Sub Answer(ByVal sButton As String, Optional ByVal sTyped As String = Nothing)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   Dim btn As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = sButton)
                                   If btn Is Nothing OrElse f Is ProCleaner.My.MyProject.Forms.frmMain Then Continue For
                                   t.Dispose()
                                   Dim msg As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                   If msg IsNot Nothing Then Seen.Add(CStr(msg.GetValue(f)))
                                   If sTyped IsNot Nothing Then f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sTyped
                                   btn.PerformClick()
                                   Exit For
                               Next
                           End Sub
        t.Start()
    End Sub

    Protected ReadOnly Seen As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ProCleaner.My.MyProject.Forms.frmMain = Nothing
        Do While undo.Count > 0
            undo.Pop()()
        Loop
        Directory.Delete(Root, True)
    End Sub
End Class

Friend Module Grids
    ''' <summary>The values of one column, row by row.</summary>
    Function Column(ByVal grid As DataGridView, ByVal iColumn As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(iColumn).Value)).ToArray()
    End Function

    ''' <summary>Raises the grid's CellClick for a row, as a click on it does.</summary>
    Sub Click(ByVal grid As DataGridView, ByVal iRow As Integer)
        grid.CurrentCell = grid.Rows(iRow).Cells(0)
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, iRow)})
    End Sub
End Module
