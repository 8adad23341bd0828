Partial Class frm_mewMainUI
    Inherits System.Windows.Forms.Form

    Friend WithEvents Node36 As DevComponents.AdvTree.Node
    Friend WithEvents Node37 As DevComponents.AdvTree.Node
    Friend WithEvents Node38 As DevComponents.AdvTree.Node
    Friend WithEvents Node4 As DevComponents.AdvTree.Node
    Friend WithEvents Node6 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector2 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle2 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents SuperTabItem4 As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel3 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents AdvTree3 As DevComponents.AdvTree.AdvTree
    Friend WithEvents Node7 As DevComponents.AdvTree.Node
    Friend WithEvents Node8 As DevComponents.AdvTree.Node
    Friend WithEvents NodeConnector3 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle3 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents SuperTabItem3 As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents SuperTabControlPanel2 As DevComponents.DotNetBar.SuperTabControlPanel
    Friend WithEvents SuperTabItem2 As DevComponents.DotNetBar.SuperTabItem
    Friend WithEvents MaskedTextBoxAdv1 As DevComponents.DotNetBar.Controls.MaskedTextBoxAdv
    Friend WithEvents Bar1 As DevComponents.DotNetBar.Bar
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SPlitBtn_Host As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SplitBtn_Element As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SplitBtn_Material As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents PlitBtn_User As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SplitButtonExportParent As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SplitButtonExportText As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents SplitButtonExportExcel As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents BottomPLaceholder As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBarX1 As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer_Status As System.Windows.Forms.Timer
    Friend WithEvents MaskedTextBoxAdv2 As DevComponents.DotNetBar.Controls.MaskedTextBoxAdv
    Friend WithEvents TestExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CMS_KeynoteOP As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReinstateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonItem1 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Timer_RefreshCheck As System.Windows.Forms.Timer
    Friend WithEvents CMS_ProjectsReload As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Btn_Linked As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
End Class
