Partial Class frm_mewMainUI
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SuperTabColorTable1 As DevComponents.DotNetBar.Rendering.SuperTabColorTable = New DevComponents.DotNetBar.Rendering.SuperTabColorTable()
        Dim SuperTabLinearGradientColorTable1 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemColorTable1 As DevComponents.DotNetBar.Rendering.SuperTabItemColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemColorTable()
        Dim SuperTabColorStates1 As DevComponents.DotNetBar.Rendering.SuperTabColorStates = New DevComponents.DotNetBar.Rendering.SuperTabColorStates()
        Dim SuperTabItemStateColorTable1 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable3 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable3 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable4 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable4 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable2 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_mewMainUI))
        Dim SuperTabItemColorTable2 As DevComponents.DotNetBar.Rendering.SuperTabItemColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemColorTable()
        Dim SuperTabColorStates2 As DevComponents.DotNetBar.Rendering.SuperTabColorStates = New DevComponents.DotNetBar.Rendering.SuperTabColorStates()
        Dim SuperTabItemStateColorTable9 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable24 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable10 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable25 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable11 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable26 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemColorTable3 As DevComponents.DotNetBar.Rendering.SuperTabItemColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemColorTable()
        Dim SuperTabColorStates3 As DevComponents.DotNetBar.Rendering.SuperTabColorStates = New DevComponents.DotNetBar.Rendering.SuperTabColorStates()
        Dim SuperTabItemStateColorTable12 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable27 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable13 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable28 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable14 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable29 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemColorTable4 As DevComponents.DotNetBar.Rendering.SuperTabItemColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemColorTable()
        Dim SuperTabColorStates4 As DevComponents.DotNetBar.Rendering.SuperTabColorStates = New DevComponents.DotNetBar.Rendering.SuperTabColorStates()
        Dim SuperTabItemStateColorTable15 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable30 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable16 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable31 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable17 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable32 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemColorTable5 As DevComponents.DotNetBar.Rendering.SuperTabItemColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemColorTable()
        Dim SuperTabColorStates5 As DevComponents.DotNetBar.Rendering.SuperTabColorStates = New DevComponents.DotNetBar.Rendering.SuperTabColorStates()
        Dim SuperTabItemStateColorTable18 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable33 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Dim SuperTabItemStateColorTable19 As DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable = New DevComponents.DotNetBar.Rendering.SuperTabItemStateColorTable()
        Dim SuperTabLinearGradientColorTable34 As DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable = New DevComponents.DotNetBar.Rendering.SuperTabLinearGradientColorTable()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMS_MSRMCMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshFromServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.CMS_LoadCustomKeynotes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMS_CKNEditors = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveKeynoteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditKeynoteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tmr_Search = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_EKNRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.SuperTabControl1 = New DevComponents.DotNetBar.SuperTabControl()
        Me.SuperTabControlPanel1 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.MaskedTextBoxAdv2 = New DevComponents.DotNetBar.Controls.MaskedTextBoxAdv()
        Me.AdvTree_SpecList = New DevComponents.AdvTree.AdvTree()
        Me.CMS_ProjectsReload = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NodeConnector4 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle4 = New DevComponents.DotNetBar.ElementStyle()
        Me.SuperTabItem1 = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel2 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.AdvTree_KNTree = New DevComponents.AdvTree.AdvTree()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.MaskedTextBoxAdv1 = New DevComponents.DotNetBar.Controls.MaskedTextBoxAdv()
        Me.SuperTabItem2 = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel3 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.AdvTree3 = New DevComponents.AdvTree.AdvTree()
        Me.Node7 = New DevComponents.AdvTree.Node()
        Me.Node8 = New DevComponents.AdvTree.Node()
        Me.NodeConnector3 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle3 = New DevComponents.DotNetBar.ElementStyle()
        Me.SuperTabItem3 = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel4 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.AdvTree2 = New DevComponents.AdvTree.AdvTree()
        Me.Node3 = New DevComponents.AdvTree.Node()
        Me.Node5 = New DevComponents.AdvTree.Node()
        Me.Node1 = New DevComponents.AdvTree.Node()
        Me.Node9 = New DevComponents.AdvTree.Node()
        Me.Node2 = New DevComponents.AdvTree.Node()
        Me.Node39 = New DevComponents.AdvTree.Node()
        Me.Node40 = New DevComponents.AdvTree.Node()
        Me.Node41 = New DevComponents.AdvTree.Node()
        Me.Node42 = New DevComponents.AdvTree.Node()
        Me.Node10 = New DevComponents.AdvTree.Node()
        Me.Node11 = New DevComponents.AdvTree.Node()
        Me.Node12 = New DevComponents.AdvTree.Node()
        Me.Node13 = New DevComponents.AdvTree.Node()
        Me.Node14 = New DevComponents.AdvTree.Node()
        Me.Node15 = New DevComponents.AdvTree.Node()
        Me.Node16 = New DevComponents.AdvTree.Node()
        Me.Node17 = New DevComponents.AdvTree.Node()
        Me.Node18 = New DevComponents.AdvTree.Node()
        Me.Node19 = New DevComponents.AdvTree.Node()
        Me.Node20 = New DevComponents.AdvTree.Node()
        Me.Node21 = New DevComponents.AdvTree.Node()
        Me.Node22 = New DevComponents.AdvTree.Node()
        Me.Node23 = New DevComponents.AdvTree.Node()
        Me.Node24 = New DevComponents.AdvTree.Node()
        Me.Node25 = New DevComponents.AdvTree.Node()
        Me.Node26 = New DevComponents.AdvTree.Node()
        Me.Node27 = New DevComponents.AdvTree.Node()
        Me.Node28 = New DevComponents.AdvTree.Node()
        Me.Node29 = New DevComponents.AdvTree.Node()
        Me.Node30 = New DevComponents.AdvTree.Node()
        Me.Node31 = New DevComponents.AdvTree.Node()
        Me.Node32 = New DevComponents.AdvTree.Node()
        Me.Node33 = New DevComponents.AdvTree.Node()
        Me.Node34 = New DevComponents.AdvTree.Node()
        Me.Node35 = New DevComponents.AdvTree.Node()
        Me.Node36 = New DevComponents.AdvTree.Node()
        Me.Node37 = New DevComponents.AdvTree.Node()
        Me.Node38 = New DevComponents.AdvTree.Node()
        Me.Node4 = New DevComponents.AdvTree.Node()
        Me.Node6 = New DevComponents.AdvTree.Node()
        Me.NodeConnector2 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle2 = New DevComponents.DotNetBar.ElementStyle()
        Me.SuperTabItem4 = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel5 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.SuperTabItem5 = New DevComponents.DotNetBar.SuperTabItem()
        Me.CMS_KeynoteOP = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReinstateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ElementStyle5 = New DevComponents.DotNetBar.ElementStyle()
        Me.Bar1 = New DevComponents.DotNetBar.Bar()
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem()
        Me.SPlitBtn_Host = New DevComponents.DotNetBar.ButtonItem()
        Me.SplitBtn_Element = New DevComponents.DotNetBar.ButtonItem()
        Me.SplitBtn_Material = New DevComponents.DotNetBar.ButtonItem()
        Me.PlitBtn_User = New DevComponents.DotNetBar.ButtonItem()
        Me.SplitButtonExportParent = New DevComponents.DotNetBar.ButtonItem()
        Me.SplitButtonExportText = New DevComponents.DotNetBar.ButtonItem()
        Me.SplitButtonExportExcel = New DevComponents.DotNetBar.ButtonItem()
        Me.Btn_Linked = New DevComponents.DotNetBar.ButtonItem()
        Me.BottomPLaceholder = New System.Windows.Forms.TextBox()
        Me.ProgressBarX1 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.Timer_Status = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_RefreshCheck = New System.Windows.Forms.Timer(Me.components)
        Me.ElementStyle6 = New DevComponents.DotNetBar.ElementStyle()
        Me.ElementStyle7 = New DevComponents.DotNetBar.ElementStyle()
        Me.SuperTooltip1 = New DevComponents.DotNetBar.SuperTooltip()
        Me.tooltipDisplayDelay = New System.Windows.Forms.Timer(Me.components)
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.CMS_MSRMCMenu.SuspendLayout()
        Me.CMS_LoadCustomKeynotes.SuspendLayout()
        Me.CMS_CKNEditors.SuspendLayout()
        CType(Me.SuperTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControl1.SuspendLayout()
        Me.SuperTabControlPanel1.SuspendLayout()
        CType(Me.AdvTree_SpecList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_ProjectsReload.SuspendLayout()
        Me.SuperTabControlPanel2.SuspendLayout()
        CType(Me.AdvTree_KNTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControlPanel3.SuspendLayout()
        CType(Me.AdvTree3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControlPanel4.SuspendLayout()
        CType(Me.AdvTree2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControlPanel5.SuspendLayout()
        Me.CMS_KeynoteOP.SuspendLayout()
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshToolStripMenuItem, Me.TestExportToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(132, 48)
        Me.ContextMenuStrip1.Text = "Refresh"
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.RefreshToolStripMenuItem.Text = "Refresh"
        '
        'TestExportToolStripMenuItem
        '
        Me.TestExportToolStripMenuItem.Name = "TestExportToolStripMenuItem"
        Me.TestExportToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.TestExportToolStripMenuItem.Text = "Test export"
        '
        'CMS_MSRMCMenu
        '
        Me.CMS_MSRMCMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshFromServerToolStripMenuItem})
        Me.CMS_MSRMCMenu.Name = "CMS_MSRMCMenu"
        Me.CMS_MSRMCMenu.Size = New System.Drawing.Size(178, 26)
        '
        'RefreshFromServerToolStripMenuItem
        '
        Me.RefreshFromServerToolStripMenuItem.Name = "RefreshFromServerToolStripMenuItem"
        Me.RefreshFromServerToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.RefreshFromServerToolStripMenuItem.Text = "Refresh from Server"
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2007Silver
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.White, System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(26, Byte), Integer)))
        '
        'CMS_LoadCustomKeynotes
        '
        Me.CMS_LoadCustomKeynotes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.CMS_LoadCustomKeynotes.Name = "CMS_MSRMCMenu"
        Me.CMS_LoadCustomKeynotes.Size = New System.Drawing.Size(223, 26)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(222, 22)
        Me.ToolStripMenuItem1.Text = "Import Custom Keynote File"
        '
        'CMS_CKNEditors
        '
        Me.CMS_CKNEditors.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.RemoveKeynoteToolStripMenuItem, Me.EditKeynoteToolStripMenuItem})
        Me.CMS_CKNEditors.Name = "CMS_MSRMCMenu"
        Me.CMS_CKNEditors.Size = New System.Drawing.Size(164, 70)
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(163, 22)
        Me.ToolStripMenuItem2.Text = "Add Keynote"
        '
        'RemoveKeynoteToolStripMenuItem
        '
        Me.RemoveKeynoteToolStripMenuItem.Name = "RemoveKeynoteToolStripMenuItem"
        Me.RemoveKeynoteToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.RemoveKeynoteToolStripMenuItem.Text = "Remove Keynote"
        '
        'EditKeynoteToolStripMenuItem
        '
        Me.EditKeynoteToolStripMenuItem.Name = "EditKeynoteToolStripMenuItem"
        Me.EditKeynoteToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.EditKeynoteToolStripMenuItem.Text = "Edit Keynote"
        '
        'Tmr_Search
        '
        Me.Tmr_Search.Interval = 700
        '
        'SuperTabControl1
        '
        Me.SuperTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.SuperTabControl1.ControlBox.CloseBox.Name = ""
        '
        '
        '
        Me.SuperTabControl1.ControlBox.MenuBox.Name = ""
        Me.SuperTabControl1.ControlBox.Name = ""
        Me.SuperTabControl1.ControlBox.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SuperTabControl1.ControlBox.MenuBox, Me.SuperTabControl1.ControlBox.CloseBox})
        Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel2)
        Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel1)
        Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel3)
        Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel4)
        Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel5)
        Me.SuperTabControl1.HorizontalText = False
        Me.SuperTabControl1.Location = New System.Drawing.Point(0, 23)
        Me.SuperTabControl1.Name = "SuperTabControl1"
        Me.SuperTabControl1.ReorderTabsEnabled = False
        Me.SuperTabControl1.RotateVerticalText = True
        Me.SuperTabControl1.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.SuperTabControl1.SelectedTabIndex = 0
        Me.SuperTabControl1.Size = New System.Drawing.Size(317, 601)
        Me.SuperTabControl1.TabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Left
        Me.SuperTabControl1.TabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SuperTabControl1.TabHorizontalSpacing = 10
        Me.SuperTabControl1.TabIndex = 30
        Me.SuperTabControl1.Tabs.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SuperTabItem1, Me.SuperTabItem2, Me.SuperTabItem3, Me.SuperTabItem4, Me.SuperTabItem5})
        SuperTabLinearGradientColorTable1.Colors = New System.Drawing.Color() {System.Drawing.SystemColors.Control}
        SuperTabColorTable1.Background = SuperTabLinearGradientColorTable1
        Me.SuperTabControl1.TabStripColor = SuperTabColorTable1
        Me.SuperTabControl1.TabStyle = DevComponents.DotNetBar.eSuperTabStyle.OfficeMobile2014
        Me.SuperTabControl1.TabVerticalSpacing = 5
        Me.SuperTabControl1.Text = "SuperTabControl1"
        '
        'SuperTabControlPanel1
        '
        Me.SuperTabControlPanel1.Controls.Add(Me.MaskedTextBoxAdv2)
        Me.SuperTabControlPanel1.Controls.Add(Me.AdvTree_SpecList)
        Me.SuperTabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabControlPanel1.Name = "SuperTabControlPanel1"
        Me.SuperTabControlPanel1.Size = New System.Drawing.Size(293, 601)
        Me.SuperTabControlPanel1.TabIndex = 1
        Me.SuperTabControlPanel1.TabItem = Me.SuperTabItem1
        '
        'MaskedTextBoxAdv2
        '
        '
        '
        '
        Me.MaskedTextBoxAdv2.BackgroundStyle.Class = "TextBoxBorder"
        Me.MaskedTextBoxAdv2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.MaskedTextBoxAdv2.ButtonClear.Shortcut = CType(327768, DevComponents.DotNetBar.eShortcut)
        Me.MaskedTextBoxAdv2.ButtonClear.Visible = True
        Me.MaskedTextBoxAdv2.ButtonCustom.Image = CType(resources.GetObject("MaskedTextBoxAdv2.ButtonCustom.Image"), System.Drawing.Image)
        Me.MaskedTextBoxAdv2.ButtonCustom.Shortcut = CType(327770, DevComponents.DotNetBar.eShortcut)
        Me.MaskedTextBoxAdv2.ButtonCustom.Visible = True
        Me.MaskedTextBoxAdv2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MaskedTextBoxAdv2.Location = New System.Drawing.Point(0, 581)
        Me.MaskedTextBoxAdv2.Name = "MaskedTextBoxAdv2"
        Me.MaskedTextBoxAdv2.Size = New System.Drawing.Size(293, 20)
        Me.MaskedTextBoxAdv2.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.MaskedTextBoxAdv2.TabIndex = 22
        Me.MaskedTextBoxAdv2.Text = ""
        '
        'AdvTree_SpecList
        '
        Me.AdvTree_SpecList.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree_SpecList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdvTree_SpecList.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.AdvTree_SpecList.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree_SpecList.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AdvTree_SpecList.ContextMenuStrip = Me.CMS_ProjectsReload
        Me.AdvTree_SpecList.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree_SpecList.Location = New System.Drawing.Point(0, 0)
        Me.AdvTree_SpecList.Name = "AdvTree_SpecList"
        Me.AdvTree_SpecList.NodesConnector = Me.NodeConnector4
        Me.AdvTree_SpecList.NodeStyle = Me.ElementStyle4
        Me.AdvTree_SpecList.PathSeparator = ";"
        Me.AdvTree_SpecList.Size = New System.Drawing.Size(293, 569)
        Me.AdvTree_SpecList.Styles.Add(Me.ElementStyle4)
        Me.AdvTree_SpecList.TabIndex = 1
        Me.AdvTree_SpecList.Text = "AdvTree4"
        '
        'CMS_ProjectsReload
        '
        Me.CMS_ProjectsReload.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4})
        Me.CMS_ProjectsReload.Name = "ContextMenuStrip1"
        Me.CMS_ProjectsReload.Size = New System.Drawing.Size(217, 26)
        Me.CMS_ProjectsReload.Text = "Refresh"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(216, 22)
        Me.ToolStripMenuItem4.Text = "Reload Project Information"
        '
        'NodeConnector4
        '
        Me.NodeConnector4.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle4
        '
        Me.ElementStyle4.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle4.Name = "ElementStyle4"
        Me.ElementStyle4.TextColor = System.Drawing.SystemColors.ControlText
        '
        'SuperTabItem1
        '
        Me.SuperTabItem1.AttachedControl = Me.SuperTabControlPanel1
        Me.SuperTabItem1.GlobalItem = False
        Me.SuperTabItem1.Name = "SuperTabItem1"
        SuperTabLinearGradientColorTable3.Colors = New System.Drawing.Color() {System.Drawing.SystemColors.Control}
        SuperTabItemStateColorTable1.Background = SuperTabLinearGradientColorTable3
        SuperTabColorStates1.Normal = SuperTabItemStateColorTable1
        SuperTabLinearGradientColorTable4.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable3.Background = SuperTabLinearGradientColorTable4
        SuperTabItemStateColorTable3.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates1.Selected = SuperTabItemStateColorTable3
        SuperTabLinearGradientColorTable2.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable4.Background = SuperTabLinearGradientColorTable2
        SuperTabItemStateColorTable4.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates1.SelectedMouseOver = SuperTabItemStateColorTable4
        SuperTabItemColorTable1.Default = SuperTabColorStates1
        Me.SuperTabItem1.TabColor = SuperTabItemColorTable1
        Me.SuperTabItem1.Text = "Specification Library"
        '
        'SuperTabControlPanel2
        '
        Me.SuperTabControlPanel2.Controls.Add(Me.AdvTree_KNTree)
        Me.SuperTabControlPanel2.Controls.Add(Me.MaskedTextBoxAdv1)
        Me.SuperTabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabControlPanel2.Name = "SuperTabControlPanel2"
        Me.SuperTabControlPanel2.Size = New System.Drawing.Size(293, 601)
        Me.SuperTabControlPanel2.TabIndex = 0
        Me.SuperTabControlPanel2.TabItem = Me.SuperTabItem2
        '
        'AdvTree_KNTree
        '
        Me.AdvTree_KNTree.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree_KNTree.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.AdvTree_KNTree.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree_KNTree.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AdvTree_KNTree.CellEdit = True
        Me.AdvTree_KNTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvTree_KNTree.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree_KNTree.Location = New System.Drawing.Point(0, 0)
        Me.AdvTree_KNTree.Name = "AdvTree_KNTree"
        Me.AdvTree_KNTree.NodesConnector = Me.NodeConnector1
        Me.AdvTree_KNTree.NodeStyle = Me.ElementStyle1
        Me.AdvTree_KNTree.PathSeparator = ";"
        Me.AdvTree_KNTree.Size = New System.Drawing.Size(293, 581)
        Me.AdvTree_KNTree.Styles.Add(Me.ElementStyle1)
        Me.AdvTree_KNTree.TabIndex = 22
        Me.AdvTree_KNTree.Text = "AdvTree1"
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        Me.ElementStyle1.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        '
        'MaskedTextBoxAdv1
        '
        '
        '
        '
        Me.MaskedTextBoxAdv1.BackgroundStyle.Class = "TextBoxBorder"
        Me.MaskedTextBoxAdv1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.MaskedTextBoxAdv1.ButtonClear.Shortcut = CType(327768, DevComponents.DotNetBar.eShortcut)
        Me.MaskedTextBoxAdv1.ButtonClear.Visible = True
        Me.MaskedTextBoxAdv1.ButtonCustom.Image = CType(resources.GetObject("MaskedTextBoxAdv1.ButtonCustom.Image"), System.Drawing.Image)
        Me.MaskedTextBoxAdv1.ButtonCustom.Shortcut = CType(327770, DevComponents.DotNetBar.eShortcut)
        Me.MaskedTextBoxAdv1.ButtonCustom.Visible = True
        Me.MaskedTextBoxAdv1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MaskedTextBoxAdv1.Location = New System.Drawing.Point(0, 581)
        Me.MaskedTextBoxAdv1.Name = "MaskedTextBoxAdv1"
        Me.MaskedTextBoxAdv1.Size = New System.Drawing.Size(293, 20)
        Me.MaskedTextBoxAdv1.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.MaskedTextBoxAdv1.TabIndex = 21
        Me.MaskedTextBoxAdv1.Text = ""
        '
        'SuperTabItem2
        '
        Me.SuperTabItem2.AttachedControl = Me.SuperTabControlPanel2
        Me.SuperTabItem2.GlobalItem = False
        Me.SuperTabItem2.Name = "SuperTabItem2"
        SuperTabLinearGradientColorTable24.Colors = New System.Drawing.Color() {System.Drawing.SystemColors.Control}
        SuperTabItemStateColorTable9.Background = SuperTabLinearGradientColorTable24
        SuperTabColorStates2.Normal = SuperTabItemStateColorTable9
        SuperTabLinearGradientColorTable25.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable10.Background = SuperTabLinearGradientColorTable25
        SuperTabItemStateColorTable10.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates2.Selected = SuperTabItemStateColorTable10
        SuperTabLinearGradientColorTable26.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable11.Background = SuperTabLinearGradientColorTable26
        SuperTabItemStateColorTable11.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates2.SelectedMouseOver = SuperTabItemStateColorTable11
        SuperTabItemColorTable2.Default = SuperTabColorStates2
        Me.SuperTabItem2.TabColor = SuperTabItemColorTable2
        Me.SuperTabItem2.Text = "Keynotes"
        '
        'SuperTabControlPanel3
        '
        Me.SuperTabControlPanel3.Controls.Add(Me.AdvTree3)
        Me.SuperTabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel3.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabControlPanel3.Name = "SuperTabControlPanel3"
        Me.SuperTabControlPanel3.Size = New System.Drawing.Size(293, 601)
        Me.SuperTabControlPanel3.TabIndex = 0
        Me.SuperTabControlPanel3.TabItem = Me.SuperTabItem3
        '
        'AdvTree3
        '
        Me.AdvTree3.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree3.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.AdvTree3.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AdvTree3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvTree3.ExpandButtonType = DevComponents.AdvTree.eExpandButtonType.Triangle
        Me.AdvTree3.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree3.Location = New System.Drawing.Point(0, 0)
        Me.AdvTree3.Name = "AdvTree3"
        Me.AdvTree3.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node7})
        Me.AdvTree3.NodesConnector = Me.NodeConnector3
        Me.AdvTree3.NodeStyle = Me.ElementStyle3
        Me.AdvTree3.PathSeparator = ";"
        Me.AdvTree3.Size = New System.Drawing.Size(293, 601)
        Me.AdvTree3.Styles.Add(Me.ElementStyle3)
        Me.AdvTree3.TabIndex = 2
        Me.AdvTree3.Text = "AdvTree3"
        '
        'Node7
        '
        Me.Node7.Expanded = True
        Me.Node7.Name = "Node7"
        Me.Node7.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node8})
        Me.Node7.Text = "Go to Standards New Zealand Library"
        '
        'Node8
        '
        Me.Node8.Name = "Node8"
        '
        'NodeConnector3
        '
        Me.NodeConnector3.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle3
        '
        Me.ElementStyle3.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle3.Name = "ElementStyle3"
        Me.ElementStyle3.TextColor = System.Drawing.SystemColors.ControlText
        '
        'SuperTabItem3
        '
        Me.SuperTabItem3.AttachedControl = Me.SuperTabControlPanel3
        Me.SuperTabItem3.GlobalItem = False
        Me.SuperTabItem3.Name = "SuperTabItem3"
        SuperTabLinearGradientColorTable27.Colors = New System.Drawing.Color() {System.Drawing.SystemColors.Control}
        SuperTabItemStateColorTable12.Background = SuperTabLinearGradientColorTable27
        SuperTabColorStates3.Normal = SuperTabItemStateColorTable12
        SuperTabLinearGradientColorTable28.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable13.Background = SuperTabLinearGradientColorTable28
        SuperTabItemStateColorTable13.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates3.Selected = SuperTabItemStateColorTable13
        SuperTabLinearGradientColorTable29.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable14.Background = SuperTabLinearGradientColorTable29
        SuperTabItemStateColorTable14.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates3.SelectedMouseOver = SuperTabItemStateColorTable14
        SuperTabItemColorTable3.Default = SuperTabColorStates3
        Me.SuperTabItem3.TabColor = SuperTabItemColorTable3
        Me.SuperTabItem3.Text = "NZ Standards Library"
        '
        'SuperTabControlPanel4
        '
        Me.SuperTabControlPanel4.Controls.Add(Me.AdvTree2)
        Me.SuperTabControlPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel4.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabControlPanel4.Name = "SuperTabControlPanel4"
        Me.SuperTabControlPanel4.Size = New System.Drawing.Size(293, 601)
        Me.SuperTabControlPanel4.TabIndex = 0
        Me.SuperTabControlPanel4.TabItem = Me.SuperTabItem4
        '
        'AdvTree2
        '
        Me.AdvTree2.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree2.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.AdvTree2.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AdvTree2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvTree2.ExpandButtonType = DevComponents.AdvTree.eExpandButtonType.Triangle
        Me.AdvTree2.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree2.Location = New System.Drawing.Point(0, 0)
        Me.AdvTree2.Name = "AdvTree2"
        Me.AdvTree2.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node3, Me.Node4})
        Me.AdvTree2.NodesConnector = Me.NodeConnector2
        Me.AdvTree2.NodeStyle = Me.ElementStyle2
        Me.AdvTree2.PathSeparator = ";"
        Me.AdvTree2.Size = New System.Drawing.Size(293, 601)
        Me.AdvTree2.Styles.Add(Me.ElementStyle2)
        Me.AdvTree2.TabIndex = 2
        Me.AdvTree2.Text = "AdvTree2"
        '
        'Node3
        '
        Me.Node3.Expanded = True
        Me.Node3.Name = "Node3"
        Me.Node3.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node5, Me.Node1, Me.Node9, Me.Node2, Me.Node39, Me.Node40, Me.Node41, Me.Node42, Me.Node10, Me.Node11, Me.Node12, Me.Node13, Me.Node14, Me.Node15, Me.Node16, Me.Node17, Me.Node18, Me.Node19, Me.Node20, Me.Node21, Me.Node22, Me.Node23, Me.Node24, Me.Node25, Me.Node26, Me.Node27, Me.Node28, Me.Node29, Me.Node30, Me.Node31, Me.Node32, Me.Node33, Me.Node34, Me.Node35, Me.Node36, Me.Node37, Me.Node38})
        Me.Node3.Text = "Acceptable Solutions"
        '
        'Node5
        '
        Me.Node5.Expanded = True
        Me.Node5.Name = "Node5"
        Me.Node5.Text = "B1 Structure"
        '
        'Node1
        '
        Me.Node1.Expanded = True
        Me.Node1.Name = "Node1"
        Me.Node1.Text = "B2 Durability"
        '
        'Node9
        '
        Me.Node9.Name = "Node9"
        Me.Node9.Text = "C1 Objectives of clauses C2 to C6 (Protection from fire)"
        '
        'Node2
        '
        Me.Node2.Expanded = True
        Me.Node2.Name = "Node2"
        Me.Node2.Text = "C2 Prevention of Fire occurring"
        '
        'Node39
        '
        Me.Node39.Expanded = True
        Me.Node39.Name = "Node39"
        Me.Node39.Text = "C3 Fire affecting areas beyond the fire source"
        '
        'Node40
        '
        Me.Node40.Expanded = True
        Me.Node40.Name = "Node40"
        Me.Node40.Text = "C4 Movement to place of safety"
        '
        'Node41
        '
        Me.Node41.Expanded = True
        Me.Node41.Name = "Node41"
        Me.Node41.Text = "C5 Access and safety for fire fighting operations"
        '
        'Node42
        '
        Me.Node42.Expanded = True
        Me.Node42.Name = "Node42"
        Me.Node42.Text = "C6 Structural stability"
        '
        'Node10
        '
        Me.Node10.Name = "Node10"
        Me.Node10.Text = "D1 Access Routes"
        '
        'Node11
        '
        Me.Node11.Name = "Node11"
        Me.Node11.Text = "D2 Mechanical Installations for Access"
        '
        'Node12
        '
        Me.Node12.Name = "Node12"
        Me.Node12.Text = "E1 Surface Water"
        '
        'Node13
        '
        Me.Node13.Name = "Node13"
        Me.Node13.Text = "E2 External Moisture"
        '
        'Node14
        '
        Me.Node14.Name = "Node14"
        Me.Node14.Text = "E3 Internal Moisture"
        '
        'Node15
        '
        Me.Node15.Name = "Node15"
        Me.Node15.Text = "F1 Hazardous Agents on Site"
        '
        'Node16
        '
        Me.Node16.Name = "Node16"
        Me.Node16.Text = "F2 Hazardous Building Materials"
        '
        'Node17
        '
        Me.Node17.Name = "Node17"
        Me.Node17.Text = "F3 Hazardous Substances and Processes"
        '
        'Node18
        '
        Me.Node18.Name = "Node18"
        Me.Node18.Text = "F4 Safety from Falling"
        '
        'Node19
        '
        Me.Node19.Name = "Node19"
        Me.Node19.Text = "F5 Construction and Demolition Hazards"
        '
        'Node20
        '
        Me.Node20.Name = "Node20"
        Me.Node20.Text = "F6 Visibility in Escape Routes"
        '
        'Node21
        '
        Me.Node21.Name = "Node21"
        Me.Node21.Text = "F7 Warning Systems"
        '
        'Node22
        '
        Me.Node22.Name = "Node22"
        Me.Node22.Text = "F8 Signs"
        '
        'Node23
        '
        Me.Node23.Name = "Node23"
        Me.Node23.Text = "G1 Personal Hygiene"
        '
        'Node24
        '
        Me.Node24.Name = "Node24"
        Me.Node24.Text = "G2 Laundering"
        '
        'Node25
        '
        Me.Node25.Name = "Node25"
        Me.Node25.Text = "G3 Food Prep and Prevention of Contamination"
        '
        'Node26
        '
        Me.Node26.Name = "Node26"
        Me.Node26.Text = "G4 Ventilation"
        '
        'Node27
        '
        Me.Node27.Name = "Node27"
        Me.Node27.Text = "G5 Interior Environment"
        '
        'Node28
        '
        Me.Node28.Name = "Node28"
        Me.Node28.Text = "G6 Airbourne and Impact Sound"
        '
        'Node29
        '
        Me.Node29.Name = "Node29"
        Me.Node29.Text = "G7 Natural Light"
        '
        'Node30
        '
        Me.Node30.Name = "Node30"
        Me.Node30.Text = "G8 Artificial Light"
        '
        'Node31
        '
        Me.Node31.Name = "Node31"
        Me.Node31.Text = "G9 Electricity"
        '
        'Node32
        '
        Me.Node32.Name = "Node32"
        Me.Node32.Text = "G10 Piped Services"
        '
        'Node33
        '
        Me.Node33.Name = "Node33"
        Me.Node33.Text = "G11 Gas as an Energy Source"
        '
        'Node34
        '
        Me.Node34.Name = "Node34"
        Me.Node34.Text = "G12 Water Supplies"
        '
        'Node35
        '
        Me.Node35.Name = "Node35"
        Me.Node35.Text = "G13 Foul Water"
        '
        'Node36
        '
        Me.Node36.Name = "Node36"
        Me.Node36.Text = "G14 Industrial Liquid Waste"
        '
        'Node37
        '
        Me.Node37.Name = "Node37"
        Me.Node37.Text = "G15 Solid Waste"
        '
        'Node38
        '
        Me.Node38.Name = "Node38"
        Me.Node38.Text = "H1 Energy Efficiency"
        '
        'Node4
        '
        Me.Node4.Expanded = True
        Me.Node4.Name = "Node4"
        Me.Node4.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node6})
        Me.Node4.Text = "New Zealand Building Code"
        '
        'Node6
        '
        Me.Node6.Expanded = True
        Me.Node6.Name = "Node6"
        '
        'NodeConnector2
        '
        Me.NodeConnector2.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle2
        '
        Me.ElementStyle2.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle2.Name = "ElementStyle2"
        Me.ElementStyle2.TextColor = System.Drawing.SystemColors.ControlText
        '
        'SuperTabItem4
        '
        Me.SuperTabItem4.AttachedControl = Me.SuperTabControlPanel4
        Me.SuperTabItem4.GlobalItem = False
        Me.SuperTabItem4.Name = "SuperTabItem4"
        SuperTabLinearGradientColorTable30.Colors = New System.Drawing.Color() {System.Drawing.SystemColors.Control}
        SuperTabItemStateColorTable15.Background = SuperTabLinearGradientColorTable30
        SuperTabColorStates4.Normal = SuperTabItemStateColorTable15
        SuperTabLinearGradientColorTable31.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable16.Background = SuperTabLinearGradientColorTable31
        SuperTabItemStateColorTable16.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates4.Selected = SuperTabItemStateColorTable16
        SuperTabLinearGradientColorTable32.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable17.Background = SuperTabLinearGradientColorTable32
        SuperTabItemStateColorTable17.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates4.SelectedMouseOver = SuperTabItemStateColorTable17
        SuperTabItemColorTable4.Default = SuperTabColorStates4
        Me.SuperTabItem4.TabColor = SuperTabItemColorTable4
        Me.SuperTabItem4.Text = "NZ Building Code"
        '
        'SuperTabControlPanel5
        '
        Me.SuperTabControlPanel5.Controls.Add(Me.WebBrowser1)
        Me.SuperTabControlPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel5.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabControlPanel5.Name = "SuperTabControlPanel5"
        Me.SuperTabControlPanel5.Size = New System.Drawing.Size(293, 601)
        Me.SuperTabControlPanel5.TabIndex = 0
        Me.SuperTabControlPanel5.TabItem = Me.SuperTabItem5
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(293, 601)
        Me.WebBrowser1.TabIndex = 2
        Me.WebBrowser1.Url = New System.Uri("http://miproducts.co.nz/mobile2", System.UriKind.Absolute)
        '
        'SuperTabItem5
        '
        Me.SuperTabItem5.AttachedControl = Me.SuperTabControlPanel5
        Me.SuperTabItem5.GlobalItem = False
        Me.SuperTabItem5.Name = "SuperTabItem5"
        SuperTabLinearGradientColorTable33.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable18.Background = SuperTabLinearGradientColorTable33
        SuperTabItemStateColorTable18.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates5.Selected = SuperTabItemStateColorTable18
        SuperTabLinearGradientColorTable34.Colors = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))}
        SuperTabItemStateColorTable19.Background = SuperTabLinearGradientColorTable34
        SuperTabItemStateColorTable19.InnerBorder = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        SuperTabColorStates5.SelectedMouseOver = SuperTabItemStateColorTable19
        SuperTabItemColorTable5.Default = SuperTabColorStates5
        Me.SuperTabItem5.TabColor = SuperTabItemColorTable5
        Me.SuperTabItem5.Text = "miproducts Library"
        '
        'CMS_KeynoteOP
        '
        Me.CMS_KeynoteOP.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.DeleteToolStripMenuItem, Me.ReinstateToolStripMenuItem})
        Me.CMS_KeynoteOP.Name = "ContextMenuStrip1"
        Me.CMS_KeynoteOP.Size = New System.Drawing.Size(123, 70)
        Me.CMS_KeynoteOP.Text = "Refresh"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(122, 22)
        Me.ToolStripMenuItem3.Text = "Edit"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'ReinstateToolStripMenuItem
        '
        Me.ReinstateToolStripMenuItem.Name = "ReinstateToolStripMenuItem"
        Me.ReinstateToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.ReinstateToolStripMenuItem.Text = "Reinstate"
        '
        'ElementStyle5
        '
        Me.ElementStyle5.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle5.Name = "ElementStyle5"
        '
        'Bar1
        '
        Me.Bar1.AntiAlias = True
        Me.Bar1.BarType = DevComponents.DotNetBar.eBarType.MenuBar
        Me.Bar1.CanReorderTabs = False
        Me.Bar1.CanUndock = False
        Me.Bar1.DockTabStripHeight = 22
        Me.Bar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Bar1.IsMaximized = False
        Me.Bar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem1, Me.ButtonItem2, Me.ButtonItem3, Me.SPlitBtn_Host, Me.SplitButtonExportParent, Me.Btn_Linked})
        Me.Bar1.Location = New System.Drawing.Point(0, 20)
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Size = New System.Drawing.Size(317, 28)
        Me.Bar1.Stretch = True
        Me.Bar1.Style = CType(1, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.Bar1.TabIndex = 33
        Me.Bar1.TabStop = False
        Me.Bar1.Text = "Bar1"
        Me.Bar1.Visible = False
        '
        'ButtonItem1
        '
        Me.ButtonItem1.Image = My.Resources.Resources.reload
        Me.ButtonItem1.ImageFixedSize = New System.Drawing.Size(20, 20)
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "ButtonItem1"
        Me.ButtonItem1.Tooltip = "Refresh Project Information"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.Image = CType(resources.GetObject("ButtonItem2.Image"), System.Drawing.Image)
        Me.ButtonItem2.ImageFixedSize = New System.Drawing.Size(16, 16)
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "ButtonItem2"
        Me.ButtonItem2.Tooltip = "Audit & Assign"
        '
        'ButtonItem3
        '
        Me.ButtonItem3.Image = CType(resources.GetObject("ButtonItem3.Image"), System.Drawing.Image)
        Me.ButtonItem3.Name = "ButtonItem3"
        Me.ButtonItem3.Text = "Settings"
        Me.ButtonItem3.Tooltip = "Settings"
        '
        'SPlitBtn_Host
        '
        Me.SPlitBtn_Host.AutoExpandOnClick = True
        Me.SPlitBtn_Host.Image = CType(resources.GetObject("SPlitBtn_Host.Image"), System.Drawing.Image)
        Me.SPlitBtn_Host.Name = "SPlitBtn_Host"
        Me.SPlitBtn_Host.SplitButton = True
        Me.SPlitBtn_Host.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SplitBtn_Element, Me.SplitBtn_Material, Me.PlitBtn_User})
        '
        'SplitBtn_Element
        '
        Me.SplitBtn_Element.Image = CType(resources.GetObject("SplitBtn_Element.Image"), System.Drawing.Image)
        Me.SplitBtn_Element.Name = "SplitBtn_Element"
        Me.SplitBtn_Element.Text = "Element Keynote"
        '
        'SplitBtn_Material
        '
        Me.SplitBtn_Material.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.SplitBtn_Material.Image = CType(resources.GetObject("SplitBtn_Material.Image"), System.Drawing.Image)
        Me.SplitBtn_Material.Name = "SplitBtn_Material"
        Me.SplitBtn_Material.Text = "Material Keynote"
        '
        'PlitBtn_User
        '
        Me.PlitBtn_User.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta
        Me.PlitBtn_User.Image = CType(resources.GetObject("PlitBtn_User.Image"), System.Drawing.Image)
        Me.PlitBtn_User.Name = "PlitBtn_User"
        Me.PlitBtn_User.Text = "User Keynotes"
        '
        'SplitButtonExportParent
        '
        Me.SplitButtonExportParent.AutoExpandOnClick = True
        Me.SplitButtonExportParent.Image = My.Resources.Resources.export
        Me.SplitButtonExportParent.ImageFixedSize = New System.Drawing.Size(20, 20)
        Me.SplitButtonExportParent.Name = "SplitButtonExportParent"
        Me.SplitButtonExportParent.SplitButton = True
        Me.SplitButtonExportParent.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SplitButtonExportText, Me.SplitButtonExportExcel})
        Me.SplitButtonExportParent.Tooltip = "Export Options"
        '
        'SplitButtonExportText
        '
        Me.SplitButtonExportText.Image = My.Resources.Resources.text
        Me.SplitButtonExportText.Name = "SplitButtonExportText"
        Me.SplitButtonExportText.Text = "Text File"
        '
        'SplitButtonExportExcel
        '
        Me.SplitButtonExportExcel.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.SplitButtonExportExcel.Image = My.Resources.Resources.excel
        Me.SplitButtonExportExcel.Name = "SplitButtonExportExcel"
        Me.SplitButtonExportExcel.Text = "Excel"
        '
        'Btn_Linked
        '
        Me.Btn_Linked.Image = My.Resources.Resources.link
        Me.Btn_Linked.ImageFixedSize = New System.Drawing.Size(20, 20)
        Me.Btn_Linked.Name = "Btn_Linked"
        Me.Btn_Linked.Tooltip = "Status - Click for more information."
        '
        'BottomPLaceholder
        '
        Me.BottomPLaceholder.BackColor = System.Drawing.SystemColors.Control
        Me.BottomPLaceholder.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BottomPLaceholder.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPLaceholder.Location = New System.Drawing.Point(0, 635)
        Me.BottomPLaceholder.Name = "BottomPLaceholder"
        Me.BottomPLaceholder.Size = New System.Drawing.Size(317, 13)
        Me.BottomPLaceholder.TabIndex = 35
        '
        'ProgressBarX1
        '
        '
        '
        '
        Me.ProgressBarX1.BackColor = System.Drawing.Color.Red
        '
        '
        '
        Me.ProgressBarX1.BackgroundStyle.BackColor = System.Drawing.Color.Red
        Me.ProgressBarX1.BackgroundStyle.BackColor2 = System.Drawing.Color.Red
        Me.ProgressBarX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ProgressBarX1.ChunkColor = System.Drawing.SystemColors.Control
        Me.ProgressBarX1.ChunkColor2 = System.Drawing.SystemColors.Control
        Me.ProgressBarX1.Location = New System.Drawing.Point(216, 630)
        Me.ProgressBarX1.Name = "ProgressBarX1"
        Me.ProgressBarX1.Size = New System.Drawing.Size(89, 20)
        Me.ProgressBarX1.TabIndex = 36
        Me.ProgressBarX1.TabStop = False
        Me.ProgressBarX1.Text = "MasterKey is idle"
        Me.ProgressBarX1.TextVisible = True
        Me.ProgressBarX1.Value = 50
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        '
        'Timer_RefreshCheck
        '
        Me.Timer_RefreshCheck.Interval = 90000
        '
        'ElementStyle6
        '
        Me.ElementStyle6.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle6.Name = "ElementStyle6"
        '
        'ElementStyle7
        '
        Me.ElementStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.ElementStyle7.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(149, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.ElementStyle7.BackColorGradientAngle = 90
        Me.ElementStyle7.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ElementStyle7.BorderBottomWidth = 1
        Me.ElementStyle7.BorderColor = System.Drawing.Color.DarkGray
        Me.ElementStyle7.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ElementStyle7.BorderLeftWidth = 1
        Me.ElementStyle7.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ElementStyle7.BorderRightWidth = 1
        Me.ElementStyle7.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.ElementStyle7.BorderTopWidth = 1
        Me.ElementStyle7.CornerDiameter = 4
        Me.ElementStyle7.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle7.Description = "Red"
        Me.ElementStyle7.Name = "ElementStyle7"
        Me.ElementStyle7.PaddingBottom = 1
        Me.ElementStyle7.PaddingLeft = 1
        Me.ElementStyle7.PaddingRight = 1
        Me.ElementStyle7.PaddingTop = 1
        Me.ElementStyle7.TextColor = System.Drawing.Color.Black
        '
        'SuperTooltip1
        '
        Me.SuperTooltip1.DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.LightOrange)
        Me.SuperTooltip1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        '
        'tooltipDisplayDelay
        '
        Me.tooltipDisplayDelay.Interval = 1000
        '
        'LabelX1
        '
        '
        '
        '
        Me.LabelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX1.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelX1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelX1.Image = My.Resources.Resources.MasterKeyIconL
        Me.LabelX1.ImagePosition = DevComponents.DotNetBar.eImagePosition.Right
        Me.LabelX1.Location = New System.Drawing.Point(0, 0)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(317, 23)
        Me.LabelX1.TabIndex = 37
        Me.LabelX1.Text = "Project Unassigned to Specification"
        Me.LabelX1.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'frm_mewMainUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(317, 648)
        Me.Controls.Add(Me.LabelX1)
        Me.Controls.Add(Me.ProgressBarX1)
        Me.Controls.Add(Me.Bar1)
        Me.Controls.Add(Me.SuperTabControl1)
        Me.Controls.Add(Me.BottomPLaceholder)
        Me.Name = "frm_mewMainUI"
        Me.Text = "frm_mewMainUI"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.CMS_MSRMCMenu.ResumeLayout(False)
        Me.CMS_LoadCustomKeynotes.ResumeLayout(False)
        Me.CMS_CKNEditors.ResumeLayout(False)
        CType(Me.SuperTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControl1.ResumeLayout(False)
        Me.SuperTabControlPanel1.ResumeLayout(False)
        CType(Me.AdvTree_SpecList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_ProjectsReload.ResumeLayout(False)
        Me.SuperTabControlPanel2.ResumeLayout(False)
        CType(Me.AdvTree_KNTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControlPanel3.ResumeLayout(False)
        CType(Me.AdvTree3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControlPanel4.ResumeLayout(False)
        CType(Me.AdvTree2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControlPanel5.ResumeLayout(False)
        Me.CMS_KeynoteOP.ResumeLayout(False)
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
