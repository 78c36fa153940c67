''' <summary>
''' The main window. Its controls are defined in the designer-generated partial class; the
''' handlers hand each job to its module.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        UpdatePrivOptTreeviews()
    End Sub

    Private Sub btnPrivScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrivScan.Click
        GenPrivChangeList()
    End Sub

    Private Sub btnPrivClean_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrivClean.Click
        ProcessPrivList()
    End Sub

    ' The list is loaded once its page is shown, since LoadStartups ends in StartupNav, which
    ' reads the current row of the grid.
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tabMain.SelectedIndexChanged
        If tabMain.SelectedTab Is tpStartup Then LoadStartups()
    End Sub

    Private Sub gridStartupManager_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles gridStartupManager.CellClick
        StartupNav()
    End Sub

    ' Mono's image cells paint images only, so the entry's icon is handed to it as one.
    Private Sub gridStartupManager_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles gridStartupManager.CellFormatting
        If TypeOf e.Value Is Drawing.Icon Then e.Value = CType(e.Value, Drawing.Icon).ToBitmap()
    End Sub

    Private Sub btnEnable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnable.Click
        StartupEnable()
    End Sub

    Private Sub btnDisable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDisable.Click
        StartupDisable()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        StartupRemove()
    End Sub

    Private Sub btnDependsBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDependsBrowse.Click
        DependsBrowse()
    End Sub

    Private Sub gridDependsRightTop_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles gridDependsRightTop.CellClick
        DllNav()
    End Sub
End Class
