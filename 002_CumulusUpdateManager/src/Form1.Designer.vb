<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Root")
        Me.Ribbon1 = New System.Windows.Forms.Ribbon()
        Me.tbHome = New System.Windows.Forms.RibbonTab()
        Me.pnlAccount = New System.Windows.Forms.RibbonPanel()
        Me.btnLogin = New System.Windows.Forms.RibbonButton()
        Me.RibbonSeparator1 = New System.Windows.Forms.RibbonSeparator()
        Me.btnRefresh = New System.Windows.Forms.RibbonButton()
        Me.pnlApp = New System.Windows.Forms.RibbonPanel()
        Me.btnPublish = New System.Windows.Forms.RibbonButton()
        Me.btnTestUpdate = New System.Windows.Forms.RibbonButton()
        Me.btnRemoveApp = New System.Windows.Forms.RibbonButton()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pnlMaster = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.pnlVersion = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtVersionType = New System.Windows.Forms.ComboBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblVersioningLabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblNewVer = New System.Windows.Forms.Label()
        Me.txtApp = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbAppStruct = New System.Windows.Forms.GroupBox()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnAddFile = New System.Windows.Forms.Button()
        Me.tvAppStruct = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlMaster.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.pnlVersion.SuspendLayout()
        Me.gbAppStruct.SuspendLayout()
        Me.SuspendLayout()
        '
        'Ribbon1
        '
        Me.Ribbon1.CaptionBarVisible = False
        Me.Ribbon1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Ribbon1.Location = New System.Drawing.Point(0, 0)
        Me.Ribbon1.Minimized = False
        Me.Ribbon1.Name = "Ribbon1"
        '
        '
        '
        Me.Ribbon1.OrbDropDown.BorderRoundness = 8
        Me.Ribbon1.OrbDropDown.Location = New System.Drawing.Point(0, 0)
        Me.Ribbon1.OrbDropDown.Name = ""
        Me.Ribbon1.OrbDropDown.Size = New System.Drawing.Size(527, 447)
        Me.Ribbon1.OrbDropDown.TabIndex = 0
        Me.Ribbon1.OrbImage = Nothing
        Me.Ribbon1.OrbStyle = System.Windows.Forms.RibbonOrbStyle.Office_2013
        Me.Ribbon1.OrbVisible = False
        Me.Ribbon1.RibbonTabFont = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Ribbon1.Size = New System.Drawing.Size(720, 151)
        Me.Ribbon1.TabIndex = 0
        Me.Ribbon1.Tabs.Add(Me.tbHome)
        Me.Ribbon1.TabsMargin = New System.Windows.Forms.Padding(12, 2, 20, 0)
        Me.Ribbon1.Text = "Ribbon1"
        Me.Ribbon1.ThemeColor = System.Windows.Forms.RibbonTheme.Blue
        '
        'tbHome
        '
        Me.tbHome.Panels.Add(Me.pnlAccount)
        Me.tbHome.Panels.Add(Me.pnlApp)
        Me.tbHome.Text = "Home"
        '
        'pnlAccount
        '
        Me.pnlAccount.ButtonMoreVisible = False
        Me.pnlAccount.Items.Add(Me.btnLogin)
        Me.pnlAccount.Items.Add(Me.RibbonSeparator1)
        Me.pnlAccount.Items.Add(Me.btnRefresh)
        Me.pnlAccount.Text = "Account"
        '
        'btnLogin
        '
        Me.btnLogin.Image = My.Resources.Resources.gatelogofav32
        Me.btnLogin.SmallImage = CType(resources.GetObject("btnLogin.SmallImage"), System.Drawing.Image)
        Me.btnLogin.Text = "Login"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = My.Resources.Resources.Refresh_icon
        Me.btnRefresh.SmallImage = CType(resources.GetObject("btnRefresh.SmallImage"), System.Drawing.Image)
        Me.btnRefresh.Text = "Re-Login"
        '
        'pnlApp
        '
        Me.pnlApp.ButtonMoreVisible = False
        Me.pnlApp.Enabled = False
        Me.pnlApp.Items.Add(Me.btnPublish)
        Me.pnlApp.Items.Add(Me.btnTestUpdate)
        Me.pnlApp.Items.Add(Me.btnRemoveApp)
        Me.pnlApp.Text = "App Update"
        '
        'btnPublish
        '
        Me.btnPublish.Enabled = False
        Me.btnPublish.Image = My.Resources.Resources._62894_package_icon
        Me.btnPublish.SmallImage = CType(resources.GetObject("btnPublish.SmallImage"), System.Drawing.Image)
        Me.btnPublish.Text = "Publish App"
        '
        'btnTestUpdate
        '
        Me.btnTestUpdate.Enabled = False
        Me.btnTestUpdate.Image = My.Resources.Resources.Install_icon
        Me.btnTestUpdate.SmallImage = CType(resources.GetObject("btnTestUpdate.SmallImage"), System.Drawing.Image)
        Me.btnTestUpdate.Text = "Test Update"
        '
        'btnRemoveApp
        '
        Me.btnRemoveApp.Enabled = False
        Me.btnRemoveApp.Image = My.Resources.Resources.application_remove_icon
        Me.btnRemoveApp.SmallImage = CType(resources.GetObject("btnRemoveApp.SmallImage"), System.Drawing.Image)
        Me.btnRemoveApp.Text = "Remove App"
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(2, 556)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(16, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "---"
        '
        'pnlMaster
        '
        Me.pnlMaster.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlMaster.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMaster.Controls.Add(Me.TabControl1)
        Me.pnlMaster.Location = New System.Drawing.Point(0, 149)
        Me.pnlMaster.Name = "pnlMaster"
        Me.pnlMaster.Size = New System.Drawing.Size(720, 404)
        Me.pnlMaster.TabIndex = 2
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(718, 402)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.pnlVersion)
        Me.TabPage2.Controls.Add(Me.txtApp)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.gbAppStruct)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(710, 376)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Build Update"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'pnlVersion
        '
        Me.pnlVersion.Controls.Add(Me.Label2)
        Me.pnlVersion.Controls.Add(Me.txtVersionType)
        Me.pnlVersion.Controls.Add(Me.lblVersion)
        Me.pnlVersion.Controls.Add(Me.lblVersioningLabel)
        Me.pnlVersion.Controls.Add(Me.Label4)
        Me.pnlVersion.Controls.Add(Me.lblNewVer)
        Me.pnlVersion.Enabled = False
        Me.pnlVersion.Location = New System.Drawing.Point(320, 11)
        Me.pnlVersion.Name = "pnlVersion"
        Me.pnlVersion.Size = New System.Drawing.Size(382, 41)
        Me.pnlVersion.TabIndex = 24
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 13)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Current Version Number:"
        '
        'txtVersionType
        '
        Me.txtVersionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtVersionType.FormattingEnabled = True
        Me.txtVersionType.Items.AddRange(New Object() {"Major", "Minor", "Build"})
        Me.txtVersionType.Location = New System.Drawing.Point(256, 12)
        Me.txtVersionType.Name = "txtVersionType"
        Me.txtVersionType.Size = New System.Drawing.Size(121, 21)
        Me.txtVersionType.TabIndex = 35
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(133, 6)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(31, 13)
        Me.lblVersion.TabIndex = 31
        Me.lblVersion.Text = "-----"
        '
        'lblVersioningLabel
        '
        Me.lblVersioningLabel.AutoSize = True
        Me.lblVersioningLabel.Location = New System.Drawing.Point(191, 15)
        Me.lblVersioningLabel.Name = "lblVersioningLabel"
        Me.lblVersioningLabel.Size = New System.Drawing.Size(59, 13)
        Me.lblVersioningLabel.TabIndex = 34
        Me.lblVersioningLabel.Text = "Update to: "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 13)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "Next Version Number:"
        '
        'lblNewVer
        '
        Me.lblNewVer.AutoSize = True
        Me.lblNewVer.Location = New System.Drawing.Point(133, 22)
        Me.lblNewVer.Name = "lblNewVer"
        Me.lblNewVer.Size = New System.Drawing.Size(31, 13)
        Me.lblNewVer.TabIndex = 33
        Me.lblNewVer.Text = "-----"
        '
        'txtApp
        '
        Me.txtApp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtApp.FormattingEnabled = True
        Me.txtApp.Location = New System.Drawing.Point(15, 23)
        Me.txtApp.Name = "txtApp"
        Me.txtApp.Size = New System.Drawing.Size(299, 21)
        Me.txtApp.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Select Application"
        '
        'gbAppStruct
        '
        Me.gbAppStruct.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbAppStruct.Controls.Add(Me.lblSize)
        Me.gbAppStruct.Controls.Add(Me.btnRemove)
        Me.gbAppStruct.Controls.Add(Me.btnAddFile)
        Me.gbAppStruct.Controls.Add(Me.tvAppStruct)
        Me.gbAppStruct.Controls.Add(Me.btnAdd)
        Me.gbAppStruct.Location = New System.Drawing.Point(6, 54)
        Me.gbAppStruct.Name = "gbAppStruct"
        Me.gbAppStruct.Size = New System.Drawing.Size(697, 319)
        Me.gbAppStruct.TabIndex = 23
        Me.gbAppStruct.TabStop = False
        Me.gbAppStruct.Text = "Application Structure"
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.Location = New System.Drawing.Point(6, 16)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(119, 13)
        Me.lblSize.TabIndex = 23
        Me.lblSize.Text = "Total Size: calculating..."
        '
        'btnRemove
        '
        Me.btnRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemove.Location = New System.Drawing.Point(536, 103)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(155, 23)
        Me.btnRemove.TabIndex = 21
        Me.btnRemove.Text = "Remove Item"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnAddFile
        '
        Me.btnAddFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddFile.Location = New System.Drawing.Point(536, 64)
        Me.btnAddFile.Name = "btnAddFile"
        Me.btnAddFile.Size = New System.Drawing.Size(155, 23)
        Me.btnAddFile.TabIndex = 22
        Me.btnAddFile.Text = "Add App File(s)"
        Me.btnAddFile.UseVisualStyleBackColor = True
        '
        'tvAppStruct
        '
        Me.tvAppStruct.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvAppStruct.FullRowSelect = True
        Me.tvAppStruct.ImageIndex = 0
        Me.tvAppStruct.ImageList = Me.ImageList1
        Me.tvAppStruct.Location = New System.Drawing.Point(6, 35)
        Me.tvAppStruct.Name = "tvAppStruct"
        TreeNode4.Name = "Root"
        TreeNode4.Text = "Root"
        Me.tvAppStruct.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode4})
        Me.tvAppStruct.SelectedImageIndex = 2
        Me.tvAppStruct.Size = New System.Drawing.Size(522, 278)
        Me.tvAppStruct.TabIndex = 10
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Directory_opened_or_expanded_icon.png")
        Me.ImageList1.Images.SetKeyName(1, "directory-document-icon.png")
        Me.ImageList1.Images.SetKeyName(2, "Oxygen-Icons.org-Oxygen-Places-Folder-Tar-icon.png")
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(536, 35)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(155, 23)
        Me.btnAdd.TabIndex = 20
        Me.btnAdd.Text = "Add Folder"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Multiselect = True
        Me.OpenFileDialog1.Title = "Browse for a folder with the new files that need to be added to the application ..." &
    ""
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.Description = "Browse for a folder with the new files that need to be added to the application ..." &
    ""
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(720, 572)
        Me.Controls.Add(Me.pnlMaster)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.Ribbon1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(736, 611)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cumulus Update Manager"
        Me.pnlMaster.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.pnlVersion.ResumeLayout(False)
        Me.pnlVersion.PerformLayout()
        Me.gbAppStruct.ResumeLayout(False)
        Me.gbAppStruct.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Ribbon1 As System.Windows.Forms.Ribbon
    Friend WithEvents tbHome As System.Windows.Forms.RibbonTab
    Friend WithEvents pnlAccount As System.Windows.Forms.RibbonPanel
    Friend WithEvents btnLogin As System.Windows.Forms.RibbonButton
    Friend WithEvents RibbonSeparator1 As System.Windows.Forms.RibbonSeparator
    Friend WithEvents btnRefresh As System.Windows.Forms.RibbonButton
    Friend WithEvents pnlApp As System.Windows.Forms.RibbonPanel
    Friend WithEvents btnPublish As System.Windows.Forms.RibbonButton
    Friend WithEvents btnTestUpdate As System.Windows.Forms.RibbonButton
    Friend WithEvents btnRemoveApp As System.Windows.Forms.RibbonButton
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pnlMaster As System.Windows.Forms.Panel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents tvAppStruct As System.Windows.Forms.TreeView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents gbAppStruct As System.Windows.Forms.GroupBox
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAddFile As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtApp As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblNewVer As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtVersionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblVersioningLabel As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents pnlVersion As System.Windows.Forms.Panel

End Class
