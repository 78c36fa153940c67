<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tpPrivOpt = New System.Windows.Forms.TabPage()
        Me.tabPrivOpt = New System.Windows.Forms.TabControl()
        Me.tpPrivOptions = New System.Windows.Forms.TabPage()
        Me.tvwPriv = New System.Windows.Forms.TreeView()
        Me.btnPrivScan = New System.Windows.Forms.Button()
        Me.tpPrivResults = New System.Windows.Forms.TabPage()
        Me.gridPrivOpt = New System.Windows.Forms.DataGridView()
        Me.colPrivType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrivProgram = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrivItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrivSize = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrivIndex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtPrivOptReport = New System.Windows.Forms.TextBox()
        Me.btnPrivClean = New System.Windows.Forms.Button()
        Me.tpStartup = New System.Windows.Forms.TabPage()
        Me.gridStartupManager = New System.Windows.Forms.DataGridView()
        Me.colStartupIcon = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colStartupName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartupType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartupStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartupIndex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStartupBackup = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlStartupItem = New System.Windows.Forms.Panel()
        Me.picStartupIcon = New System.Windows.Forms.PictureBox()
        Me.lblStartupItem = New System.Windows.Forms.Label()
        Me.rtbStartup = New System.Windows.Forms.RichTextBox()
        Me.pnlStartupButtons = New System.Windows.Forms.Panel()
        Me.btnEnable = New System.Windows.Forms.Button()
        Me.btnDisable = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.tpDepends = New System.Windows.Forms.TabPage()
        Me.pnlDependsRight = New System.Windows.Forms.Panel()
        Me.gridDependsRightBottom = New System.Windows.Forms.DataGridView()
        Me.colDependsFunction = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridDependsRightTop = New System.Windows.Forms.DataGridView()
        Me.colDependsDll = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDependsDllIndex = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gridDependsLeft = New System.Windows.Forms.DataGridView()
        Me.colDependsProperty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDependsValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlDependsFile = New System.Windows.Forms.Panel()
        Me.txtDependsFileName = New System.Windows.Forms.TextBox()
        Me.btnDependsBrowse = New System.Windows.Forms.Button()
        Me.ofdDepends = New System.Windows.Forms.OpenFileDialog()
        Me.tabMain.SuspendLayout()
        Me.tpPrivOpt.SuspendLayout()
        Me.tabPrivOpt.SuspendLayout()
        Me.tpPrivOptions.SuspendLayout()
        Me.tpPrivResults.SuspendLayout()
        CType(Me.gridPrivOpt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpStartup.SuspendLayout()
        CType(Me.gridStartupManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStartupItem.SuspendLayout()
        CType(Me.picStartupIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStartupButtons.SuspendLayout()
        Me.tpDepends.SuspendLayout()
        Me.pnlDependsRight.SuspendLayout()
        CType(Me.gridDependsRightBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDependsRightTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDependsLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDependsFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tpPrivOpt)
        Me.tabMain.Controls.Add(Me.tpStartup)
        Me.tabMain.Controls.Add(Me.tpDepends)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(900, 620)
        Me.tabMain.TabIndex = 0
        '
        'tpPrivOpt
        '
        Me.tpPrivOpt.Controls.Add(Me.tabPrivOpt)
        Me.tpPrivOpt.Name = "tpPrivOpt"
        Me.tpPrivOpt.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrivOpt.TabIndex = 0
        Me.tpPrivOpt.Text = "Privacy && Optimization"
        Me.tpPrivOpt.UseVisualStyleBackColor = True
        '
        'tabPrivOpt
        '
        Me.tabPrivOpt.Controls.Add(Me.tpPrivOptions)
        Me.tabPrivOpt.Controls.Add(Me.tpPrivResults)
        Me.tabPrivOpt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPrivOpt.Name = "tabPrivOpt"
        Me.tabPrivOpt.SelectedIndex = 0
        Me.tabPrivOpt.TabIndex = 0
        '
        'tpPrivOptions
        '
        Me.tpPrivOptions.Controls.Add(Me.tvwPriv)
        Me.tpPrivOptions.Controls.Add(Me.btnPrivScan)
        Me.tpPrivOptions.Name = "tpPrivOptions"
        Me.tpPrivOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrivOptions.TabIndex = 0
        Me.tpPrivOptions.Text = "Options"
        Me.tpPrivOptions.UseVisualStyleBackColor = True
        '
        'tvwPriv
        '
        Me.tvwPriv.CheckBoxes = True
        Me.tvwPriv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwPriv.Name = "tvwPriv"
        Me.tvwPriv.TabIndex = 0
        '
        'btnPrivScan
        '
        Me.btnPrivScan.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnPrivScan.Name = "btnPrivScan"
        Me.btnPrivScan.Size = New System.Drawing.Size(75, 30)
        Me.btnPrivScan.TabIndex = 1
        Me.btnPrivScan.Text = "Scan"
        Me.btnPrivScan.UseVisualStyleBackColor = True
        '
        'tpPrivResults
        '
        Me.tpPrivResults.Controls.Add(Me.gridPrivOpt)
        Me.tpPrivResults.Controls.Add(Me.txtPrivOptReport)
        Me.tpPrivResults.Controls.Add(Me.btnPrivClean)
        Me.tpPrivResults.Name = "tpPrivResults"
        Me.tpPrivResults.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrivResults.TabIndex = 1
        Me.tpPrivResults.Text = "Results"
        Me.tpPrivResults.UseVisualStyleBackColor = True
        '
        'gridPrivOpt
        '
        Me.gridPrivOpt.AllowUserToAddRows = False
        Me.gridPrivOpt.AllowUserToDeleteRows = False
        Me.gridPrivOpt.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridPrivOpt.BackgroundColor = System.Drawing.Color.White
        Me.gridPrivOpt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPrivType, Me.colPrivProgram, Me.colPrivItem, Me.colPrivSize, Me.colPrivIndex})
        Me.gridPrivOpt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridPrivOpt.Name = "gridPrivOpt"
        Me.gridPrivOpt.ReadOnly = True
        Me.gridPrivOpt.RowHeadersVisible = False
        Me.gridPrivOpt.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridPrivOpt.TabIndex = 0
        '
        'colPrivType
        '
        Me.colPrivType.HeaderText = "Type"
        Me.colPrivType.Name = "colPrivType"
        '
        'colPrivProgram
        '
        Me.colPrivProgram.HeaderText = "Program"
        Me.colPrivProgram.Name = "colPrivProgram"
        '
        'colPrivItem
        '
        Me.colPrivItem.FillWeight = 250.0!
        Me.colPrivItem.HeaderText = "Item"
        Me.colPrivItem.Name = "colPrivItem"
        '
        'colPrivSize
        '
        Me.colPrivSize.FillWeight = 50.0!
        Me.colPrivSize.HeaderText = "Size"
        Me.colPrivSize.Name = "colPrivSize"
        '
        'colPrivIndex
        '
        Me.colPrivIndex.HeaderText = "Index"
        Me.colPrivIndex.Name = "colPrivIndex"
        Me.colPrivIndex.Visible = False
        '
        'txtPrivOptReport
        '
        Me.txtPrivOptReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.txtPrivOptReport.Multiline = True
        Me.txtPrivOptReport.Name = "txtPrivOptReport"
        Me.txtPrivOptReport.ReadOnly = True
        Me.txtPrivOptReport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPrivOptReport.Size = New System.Drawing.Size(260, 500)
        Me.txtPrivOptReport.TabIndex = 1
        '
        'btnPrivClean
        '
        Me.btnPrivClean.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnPrivClean.Name = "btnPrivClean"
        Me.btnPrivClean.Size = New System.Drawing.Size(75, 30)
        Me.btnPrivClean.TabIndex = 2
        Me.btnPrivClean.Text = "Clean"
        Me.btnPrivClean.UseVisualStyleBackColor = True
        '
        'tpStartup
        '
        Me.tpStartup.Controls.Add(Me.rtbStartup)
        Me.tpStartup.Controls.Add(Me.pnlStartupItem)
        Me.tpStartup.Controls.Add(Me.pnlStartupButtons)
        Me.tpStartup.Controls.Add(Me.gridStartupManager)
        Me.tpStartup.Name = "tpStartup"
        Me.tpStartup.Padding = New System.Windows.Forms.Padding(3)
        Me.tpStartup.TabIndex = 1
        Me.tpStartup.Text = "Startup Manager"
        Me.tpStartup.UseVisualStyleBackColor = True
        '
        'gridStartupManager
        '
        Me.gridStartupManager.AllowUserToAddRows = False
        Me.gridStartupManager.AllowUserToDeleteRows = False
        Me.gridStartupManager.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridStartupManager.BackgroundColor = System.Drawing.Color.White
        Me.gridStartupManager.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colStartupIcon, Me.colStartupName, Me.colStartupType, Me.colStartupStatus, Me.colStartupIndex, Me.colStartupBackup})
        Me.gridStartupManager.Dock = System.Windows.Forms.DockStyle.Left
        Me.gridStartupManager.MultiSelect = False
        Me.gridStartupManager.Name = "gridStartupManager"
        Me.gridStartupManager.ReadOnly = True
        Me.gridStartupManager.RowHeadersVisible = False
        Me.gridStartupManager.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridStartupManager.Size = New System.Drawing.Size(500, 500)
        Me.gridStartupManager.TabIndex = 0
        '
        'colStartupIcon
        '
        Me.colStartupIcon.FillWeight = 20.0!
        Me.colStartupIcon.HeaderText = ""
        Me.colStartupIcon.Name = "colStartupIcon"
        Me.colStartupIcon.ValuesAreIcons = True
        '
        'colStartupName
        '
        Me.colStartupName.HeaderText = "Name"
        Me.colStartupName.Name = "colStartupName"
        '
        'colStartupType
        '
        Me.colStartupType.FillWeight = 60.0!
        Me.colStartupType.HeaderText = "Type"
        Me.colStartupType.Name = "colStartupType"
        '
        'colStartupStatus
        '
        Me.colStartupStatus.HeaderText = "Status"
        Me.colStartupStatus.Name = "colStartupStatus"
        '
        'colStartupIndex
        '
        Me.colStartupIndex.HeaderText = "Index"
        Me.colStartupIndex.Name = "colStartupIndex"
        Me.colStartupIndex.Visible = False
        '
        'colStartupBackup
        '
        Me.colStartupBackup.HeaderText = "Backup"
        Me.colStartupBackup.Name = "colStartupBackup"
        Me.colStartupBackup.Visible = False
        '
        'pnlStartupItem
        '
        Me.pnlStartupItem.Controls.Add(Me.picStartupIcon)
        Me.pnlStartupItem.Controls.Add(Me.lblStartupItem)
        Me.pnlStartupItem.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStartupItem.Name = "pnlStartupItem"
        Me.pnlStartupItem.Size = New System.Drawing.Size(380, 48)
        Me.pnlStartupItem.TabIndex = 1
        '
        'picStartupIcon
        '
        Me.picStartupIcon.Location = New System.Drawing.Point(8, 8)
        Me.picStartupIcon.Name = "picStartupIcon"
        Me.picStartupIcon.Size = New System.Drawing.Size(32, 32)
        Me.picStartupIcon.TabIndex = 0
        Me.picStartupIcon.TabStop = False
        '
        'lblStartupItem
        '
        Me.lblStartupItem.AutoSize = True
        Me.lblStartupItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblStartupItem.Location = New System.Drawing.Point(48, 14)
        Me.lblStartupItem.Name = "lblStartupItem"
        Me.lblStartupItem.TabIndex = 1
        '
        'rtbStartup
        '
        Me.rtbStartup.BackColor = System.Drawing.Color.White
        Me.rtbStartup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbStartup.Name = "rtbStartup"
        Me.rtbStartup.ReadOnly = True
        Me.rtbStartup.TabIndex = 2
        Me.rtbStartup.Text = ""
        '
        'pnlStartupButtons
        '
        Me.pnlStartupButtons.Controls.Add(Me.btnEnable)
        Me.pnlStartupButtons.Controls.Add(Me.btnDisable)
        Me.pnlStartupButtons.Controls.Add(Me.btnRemove)
        Me.pnlStartupButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStartupButtons.Name = "pnlStartupButtons"
        Me.pnlStartupButtons.Size = New System.Drawing.Size(380, 40)
        Me.pnlStartupButtons.TabIndex = 3
        '
        'btnEnable
        '
        Me.btnEnable.Location = New System.Drawing.Point(8, 6)
        Me.btnEnable.Name = "btnEnable"
        Me.btnEnable.Size = New System.Drawing.Size(90, 28)
        Me.btnEnable.TabIndex = 0
        Me.btnEnable.Text = "Enable"
        Me.btnEnable.UseVisualStyleBackColor = True
        '
        'btnDisable
        '
        Me.btnDisable.Location = New System.Drawing.Point(104, 6)
        Me.btnDisable.Name = "btnDisable"
        Me.btnDisable.Size = New System.Drawing.Size(90, 28)
        Me.btnDisable.TabIndex = 1
        Me.btnDisable.Text = "Disable"
        Me.btnDisable.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(200, 6)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(90, 28)
        Me.btnRemove.TabIndex = 2
        Me.btnRemove.Text = "Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'tpDepends
        '
        Me.tpDepends.Controls.Add(Me.pnlDependsRight)
        Me.tpDepends.Controls.Add(Me.gridDependsLeft)
        Me.tpDepends.Controls.Add(Me.pnlDependsFile)
        Me.tpDepends.Name = "tpDepends"
        Me.tpDepends.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDepends.TabIndex = 2
        Me.tpDepends.Text = "Dependency Viewer"
        Me.tpDepends.UseVisualStyleBackColor = True
        '
        'pnlDependsRight
        '
        Me.pnlDependsRight.Controls.Add(Me.gridDependsRightBottom)
        Me.pnlDependsRight.Controls.Add(Me.gridDependsRightTop)
        Me.pnlDependsRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDependsRight.Name = "pnlDependsRight"
        Me.pnlDependsRight.TabIndex = 2
        '
        'gridDependsRightBottom
        '
        Me.gridDependsRightBottom.AllowUserToAddRows = False
        Me.gridDependsRightBottom.AllowUserToDeleteRows = False
        Me.gridDependsRightBottom.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridDependsRightBottom.BackgroundColor = System.Drawing.Color.White
        Me.gridDependsRightBottom.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDependsFunction})
        Me.gridDependsRightBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridDependsRightBottom.Name = "gridDependsRightBottom"
        Me.gridDependsRightBottom.ReadOnly = True
        Me.gridDependsRightBottom.RowHeadersVisible = False
        Me.gridDependsRightBottom.TabIndex = 1
        '
        'colDependsFunction
        '
        Me.colDependsFunction.HeaderText = "Functions Imported"
        Me.colDependsFunction.Name = "colDependsFunction"
        '
        'gridDependsRightTop
        '
        Me.gridDependsRightTop.AllowUserToAddRows = False
        Me.gridDependsRightTop.AllowUserToDeleteRows = False
        Me.gridDependsRightTop.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridDependsRightTop.BackgroundColor = System.Drawing.Color.White
        Me.gridDependsRightTop.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDependsDll, Me.colDependsDllIndex})
        Me.gridDependsRightTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.gridDependsRightTop.MultiSelect = False
        Me.gridDependsRightTop.Name = "gridDependsRightTop"
        Me.gridDependsRightTop.ReadOnly = True
        Me.gridDependsRightTop.RowHeadersVisible = False
        Me.gridDependsRightTop.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gridDependsRightTop.Size = New System.Drawing.Size(480, 220)
        Me.gridDependsRightTop.TabIndex = 0
        '
        'colDependsDll
        '
        Me.colDependsDll.HeaderText = "Imported DLLs"
        Me.colDependsDll.Name = "colDependsDll"
        '
        'colDependsDllIndex
        '
        Me.colDependsDllIndex.HeaderText = "Index"
        Me.colDependsDllIndex.Name = "colDependsDllIndex"
        Me.colDependsDllIndex.Visible = False
        '
        'gridDependsLeft
        '
        Me.gridDependsLeft.AllowUserToAddRows = False
        Me.gridDependsLeft.AllowUserToDeleteRows = False
        Me.gridDependsLeft.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gridDependsLeft.BackgroundColor = System.Drawing.Color.White
        Me.gridDependsLeft.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDependsProperty, Me.colDependsValue})
        Me.gridDependsLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.gridDependsLeft.Name = "gridDependsLeft"
        Me.gridDependsLeft.ReadOnly = True
        Me.gridDependsLeft.RowHeadersVisible = False
        Me.gridDependsLeft.Size = New System.Drawing.Size(400, 500)
        Me.gridDependsLeft.TabIndex = 1
        '
        'colDependsProperty
        '
        Me.colDependsProperty.FillWeight = 60.0!
        Me.colDependsProperty.HeaderText = "Property"
        Me.colDependsProperty.Name = "colDependsProperty"
        '
        'colDependsValue
        '
        Me.colDependsValue.HeaderText = "Value"
        Me.colDependsValue.Name = "colDependsValue"
        '
        'pnlDependsFile
        '
        Me.pnlDependsFile.Controls.Add(Me.txtDependsFileName)
        Me.pnlDependsFile.Controls.Add(Me.btnDependsBrowse)
        Me.pnlDependsFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlDependsFile.Name = "pnlDependsFile"
        Me.pnlDependsFile.Padding = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.pnlDependsFile.Size = New System.Drawing.Size(880, 34)
        Me.pnlDependsFile.TabIndex = 0
        '
        'txtDependsFileName
        '
        Me.txtDependsFileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDependsFileName.Name = "txtDependsFileName"
        Me.txtDependsFileName.ReadOnly = True
        Me.txtDependsFileName.TabIndex = 0
        '
        'btnDependsBrowse
        '
        Me.btnDependsBrowse.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDependsBrowse.Name = "btnDependsBrowse"
        Me.btnDependsBrowse.Size = New System.Drawing.Size(90, 26)
        Me.btnDependsBrowse.TabIndex = 1
        Me.btnDependsBrowse.Text = "Browse..."
        Me.btnDependsBrowse.UseVisualStyleBackColor = True
        '
        'ofdDepends
        '
        Me.ofdDepends.Filter = "Programs and libraries (*.exe;*.dll)|*.exe;*.dll|All files (*.*)|*.*"
        Me.ofdDepends.Title = "Open a PE32 file"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 620)
        Me.Controls.Add(Me.tabMain)
        Me.Name = "frmMain"
        Me.Text = "ProCleaner"
        Me.tabMain.ResumeLayout(False)
        Me.tpPrivOpt.ResumeLayout(False)
        Me.tabPrivOpt.ResumeLayout(False)
        Me.tpPrivOptions.ResumeLayout(False)
        Me.tpPrivResults.ResumeLayout(False)
        Me.tpPrivResults.PerformLayout()
        CType(Me.gridPrivOpt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpStartup.ResumeLayout(False)
        CType(Me.gridStartupManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStartupItem.ResumeLayout(False)
        Me.pnlStartupItem.PerformLayout()
        CType(Me.picStartupIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStartupButtons.ResumeLayout(False)
        Me.tpDepends.ResumeLayout(False)
        Me.pnlDependsRight.ResumeLayout(False)
        CType(Me.gridDependsRightBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDependsRightTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDependsLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDependsFile.ResumeLayout(False)
        Me.pnlDependsFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tpPrivOpt As System.Windows.Forms.TabPage
    Friend WithEvents tabPrivOpt As System.Windows.Forms.TabControl
    Friend WithEvents tpPrivOptions As System.Windows.Forms.TabPage
    Friend WithEvents tvwPriv As System.Windows.Forms.TreeView
    Friend WithEvents btnPrivScan As System.Windows.Forms.Button
    Friend WithEvents tpPrivResults As System.Windows.Forms.TabPage
    Friend WithEvents gridPrivOpt As System.Windows.Forms.DataGridView
    Friend WithEvents colPrivType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrivProgram As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrivItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrivSize As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrivIndex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtPrivOptReport As System.Windows.Forms.TextBox
    Friend WithEvents btnPrivClean As System.Windows.Forms.Button
    Friend WithEvents tpStartup As System.Windows.Forms.TabPage
    Friend WithEvents gridStartupManager As System.Windows.Forms.DataGridView
    Friend WithEvents colStartupIcon As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colStartupName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartupType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartupStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartupIndex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStartupBackup As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlStartupItem As System.Windows.Forms.Panel
    Friend WithEvents picStartupIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lblStartupItem As System.Windows.Forms.Label
    Friend WithEvents rtbStartup As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlStartupButtons As System.Windows.Forms.Panel
    Friend WithEvents btnEnable As System.Windows.Forms.Button
    Friend WithEvents btnDisable As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents tpDepends As System.Windows.Forms.TabPage
    Friend WithEvents pnlDependsRight As System.Windows.Forms.Panel
    Friend WithEvents gridDependsRightBottom As System.Windows.Forms.DataGridView
    Friend WithEvents colDependsFunction As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridDependsRightTop As System.Windows.Forms.DataGridView
    Friend WithEvents colDependsDll As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDependsDllIndex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridDependsLeft As System.Windows.Forms.DataGridView
    Friend WithEvents colDependsProperty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDependsValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlDependsFile As System.Windows.Forms.Panel
    Friend WithEvents txtDependsFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnDependsBrowse As System.Windows.Forms.Button
    Friend WithEvents ofdDepends As System.Windows.Forms.OpenFileDialog
End Class
