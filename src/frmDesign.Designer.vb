<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDesign
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDesign))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.btnSecurity = New System.Windows.Forms.Button()
        Me.btnHome = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnPrivacy = New System.Windows.Forms.Button()
        Me.btbUninstallNav = New System.Windows.Forms.Button()
        Me.btnStartupManager = New System.Windows.Forms.Button()
        Me.btnDependencyViewer = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.dataSysInfo = New System.Windows.Forms.DataGridView()
        Me.SysProp = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SysVal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.dataSysInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(739, 25)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'btnSecurity
        '
        Me.btnSecurity.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnSecurity.Image = CType(resources.GetObject("btnSecurity.Image"), System.Drawing.Image)
        Me.btnSecurity.Location = New System.Drawing.Point(197, 166)
        Me.btnSecurity.Name = "btnSecurity"
        Me.btnSecurity.Size = New System.Drawing.Size(78, 85)
        Me.btnSecurity.TabIndex = 23
        Me.btnSecurity.Text = "Security"
        Me.btnSecurity.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnSecurity.UseVisualStyleBackColor = True
        '
        'btnHome
        '
        Me.btnHome.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnHome.Image = CType(resources.GetObject("btnHome.Image"), System.Drawing.Image)
        Me.btnHome.Location = New System.Drawing.Point(16, 166)
        Me.btnHome.Name = "btnHome"
        Me.btnHome.Size = New System.Drawing.Size(78, 85)
        Me.btnHome.TabIndex = 21
        Me.btnHome.Text = "Home"
        Me.btnHome.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnHome.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        Me.btnSettings.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnSettings.Image = CType(resources.GetObject("btnSettings.Image"), System.Drawing.Image)
        Me.btnSettings.Location = New System.Drawing.Point(100, 166)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(78, 85)
        Me.btnSettings.TabIndex = 22
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnPrivacy
        '
        Me.btnPrivacy.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnPrivacy.Image = CType(resources.GetObject("btnPrivacy.Image"), System.Drawing.Image)
        Me.btnPrivacy.Location = New System.Drawing.Point(281, 253)
        Me.btnPrivacy.Name = "btnPrivacy"
        Me.btnPrivacy.Size = New System.Drawing.Size(78, 85)
        Me.btnPrivacy.TabIndex = 24
        Me.btnPrivacy.Text = "Privacy && Optimization"
        Me.btnPrivacy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnPrivacy.UseVisualStyleBackColor = True
        '
        'btbUninstallNav
        '
        Me.btbUninstallNav.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btbUninstallNav.Image = CType(resources.GetObject("btbUninstallNav.Image"), System.Drawing.Image)
        Me.btbUninstallNav.Location = New System.Drawing.Point(379, 253)
        Me.btbUninstallNav.Name = "btbUninstallNav"
        Me.btbUninstallNav.Size = New System.Drawing.Size(78, 85)
        Me.btbUninstallNav.TabIndex = 25
        Me.btbUninstallNav.Text = "Uninstall Software"
        Me.btbUninstallNav.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btbUninstallNav.UseVisualStyleBackColor = True
        '
        'btnStartupManager
        '
        Me.btnStartupManager.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnStartupManager.Image = CType(resources.GetObject("btnStartupManager.Image"), System.Drawing.Image)
        Me.btnStartupManager.Location = New System.Drawing.Point(477, 253)
        Me.btnStartupManager.Name = "btnStartupManager"
        Me.btnStartupManager.Size = New System.Drawing.Size(78, 85)
        Me.btnStartupManager.TabIndex = 26
        Me.btnStartupManager.Text = "Startup Manager"
        Me.btnStartupManager.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnStartupManager.UseVisualStyleBackColor = True
        '
        'btnDependencyViewer
        '
        Me.btnDependencyViewer.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnDependencyViewer.Image = CType(resources.GetObject("btnDependencyViewer.Image"), System.Drawing.Image)
        Me.btnDependencyViewer.Location = New System.Drawing.Point(575, 253)
        Me.btnDependencyViewer.Name = "btnDependencyViewer"
        Me.btnDependencyViewer.Size = New System.Drawing.Size(78, 85)
        Me.btnDependencyViewer.TabIndex = 27
        Me.btnDependencyViewer.Text = "Dependency Viewer"
        Me.btnDependencyViewer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnDependencyViewer.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(674, 253)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(78, 85)
        Me.btnHelp.TabIndex = 28
        Me.btnHelp.Text = "Help Center"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'dataSysInfo
        '
        Me.dataSysInfo.AllowUserToAddRows = False
        Me.dataSysInfo.AllowUserToDeleteRows = False
        Me.dataSysInfo.AllowUserToResizeColumns = False
        Me.dataSysInfo.AllowUserToResizeRows = False
        Me.dataSysInfo.BackgroundColor = System.Drawing.Color.White
        Me.dataSysInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataSysInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SysProp, Me.SysVal})
        Me.dataSysInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataSysInfo.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dataSysInfo.Location = New System.Drawing.Point(0, 25)
        Me.dataSysInfo.Margin = New System.Windows.Forms.Padding(0)
        Me.dataSysInfo.Name = "dataSysInfo"
        Me.dataSysInfo.RowHeadersVisible = False
        Me.dataSysInfo.Size = New System.Drawing.Size(739, 566)
        Me.dataSysInfo.TabIndex = 29
        '
        'SysProp
        '
        Me.SysProp.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SysProp.HeaderText = "System Property"
        Me.SysProp.Name = "SysProp"
        Me.SysProp.Width = 99
        '
        'SysVal
        '
        Me.SysVal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.SysVal.HeaderText = "Value"
        Me.SysVal.Name = "SysVal"
        '
        'frmDesign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(739, 591)
        Me.Controls.Add(Me.dataSysInfo)
        Me.Controls.Add(Me.btnSecurity)
        Me.Controls.Add(Me.btnHome)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.btnPrivacy)
        Me.Controls.Add(Me.btbUninstallNav)
        Me.Controls.Add(Me.btnStartupManager)
        Me.Controls.Add(Me.btnDependencyViewer)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmDesign"
        Me.Text = "frmDesign"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.dataSysInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSecurity As System.Windows.Forms.Button
    Friend WithEvents btnHome As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents btnPrivacy As System.Windows.Forms.Button
    Friend WithEvents btbUninstallNav As System.Windows.Forms.Button
    Friend WithEvents btnStartupManager As System.Windows.Forms.Button
    Friend WithEvents btnDependencyViewer As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents dataSysInfo As System.Windows.Forms.DataGridView
    Friend WithEvents SysProp As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SysVal As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
