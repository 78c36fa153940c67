''' <summary>
''' Opens the main window and the design form and checks what they show right after loading: the
''' options tree's three roots, and an image on the toolbar button and on each navigation button.
''' </summary>
Public Class MainFormTests
    Inherits Sandbox

    <Fact>
    Public Sub MainFormStartsWithItsOptionsTree()
        Dim frm As ProCleaner.frmMain = Main()

        Assert.True(frm.Visible)
        Assert.Equal({"Utilities", "Internet Explorer", "Windows"}, frm.tvwPriv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    <Fact>
    Public Sub DesignFormOpensWithItsImages()
        Using frm As New ProCleaner.frmDesign()
            frm.Show()
            ' DoEvents lets the shown form finish loading before its images are read.
            Application.DoEvents()

            Assert.NotNull(frm.ToolStripButton1.Image)
            For Each btn As Button In {frm.btnSecurity, frm.btnHome, frm.btnSettings, frm.btnPrivacy, frm.btbUninstallNav,
                                       frm.btnStartupManager, frm.btnDependencyViewer, frm.btnHelp}
                Assert.NotNull(btn.Image)
            Next
        End Using
    End Sub
End Class
