<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_settings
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_UserName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_Password = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_ServiceAddress = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmb_ElementMode = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.num_RefreshFocus = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.num_RefreshOutFocus = New System.Windows.Forms.NumericUpDown()
        Me.chk_AutoReload = New System.Windows.Forms.CheckBox()
        Me.lbl_Message = New System.Windows.Forms.Label()
        Me.btn_Save = New System.Windows.Forms.Button()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        CType(Me.num_RefreshFocus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_RefreshOutFocus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "User name"
        '
        'txt_UserName
        '
        Me.txt_UserName.Location = New System.Drawing.Point(200, 12)
        Me.txt_UserName.Name = "txt_UserName"
        Me.txt_UserName.Size = New System.Drawing.Size(260, 20)
        Me.txt_UserName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Password"
        '
        'txt_Password
        '
        Me.txt_Password.Location = New System.Drawing.Point(200, 38)
        Me.txt_Password.Name = "txt_Password"
        Me.txt_Password.Size = New System.Drawing.Size(260, 20)
        Me.txt_Password.TabIndex = 1
        Me.txt_Password.UseSystemPasswordChar = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Specification service address"
        '
        'txt_ServiceAddress
        '
        Me.txt_ServiceAddress.Location = New System.Drawing.Point(200, 64)
        Me.txt_ServiceAddress.Name = "txt_ServiceAddress"
        Me.txt_ServiceAddress.Size = New System.Drawing.Size(260, 20)
        Me.txt_ServiceAddress.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Place keynotes by"
        '
        'cmb_ElementMode
        '
        Me.cmb_ElementMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_ElementMode.Items.AddRange(New Object() {"Element", "Material", "User"})
        Me.cmb_ElementMode.Location = New System.Drawing.Point(200, 90)
        Me.cmb_ElementMode.Name = "cmb_ElementMode"
        Me.cmb_ElementMode.Size = New System.Drawing.Size(120, 21)
        Me.cmb_ElementMode.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Check for changes (seconds)"
        '
        'num_RefreshFocus
        '
        Me.num_RefreshFocus.Location = New System.Drawing.Point(200, 118)
        Me.num_RefreshFocus.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.num_RefreshFocus.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.num_RefreshFocus.Name = "num_RefreshFocus"
        Me.num_RefreshFocus.Size = New System.Drawing.Size(80, 20)
        Me.num_RefreshFocus.TabIndex = 4
        Me.num_RefreshFocus.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 146)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "... when MasterKey is not in focus"
        '
        'num_RefreshOutFocus
        '
        Me.num_RefreshOutFocus.Location = New System.Drawing.Point(200, 144)
        Me.num_RefreshOutFocus.Maximum = New Decimal(New Integer() {3600, 0, 0, 0})
        Me.num_RefreshOutFocus.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.num_RefreshOutFocus.Name = "num_RefreshOutFocus"
        Me.num_RefreshOutFocus.Size = New System.Drawing.Size(80, 20)
        Me.num_RefreshOutFocus.TabIndex = 5
        Me.num_RefreshOutFocus.Value = New Decimal(New Integer() {90, 0, 0, 0})
        '
        'chk_AutoReload
        '
        Me.chk_AutoReload.AutoSize = True
        Me.chk_AutoReload.Location = New System.Drawing.Point(15, 172)
        Me.chk_AutoReload.Name = "chk_AutoReload"
        Me.chk_AutoReload.TabIndex = 6
        Me.chk_AutoReload.Text = "Reload the Revit keynote table when the specification changes"
        '
        'lbl_Message
        '
        Me.lbl_Message.AutoSize = True
        Me.lbl_Message.ForeColor = System.Drawing.Color.Red
        Me.lbl_Message.Location = New System.Drawing.Point(12, 200)
        Me.lbl_Message.Name = "lbl_Message"
        '
        'btn_Save
        '
        Me.btn_Save.Location = New System.Drawing.Point(304, 224)
        Me.btn_Save.Name = "btn_Save"
        Me.btn_Save.Size = New System.Drawing.Size(75, 23)
        Me.btn_Save.TabIndex = 7
        Me.btn_Save.Text = "Save"
        '
        'btn_Cancel
        '
        Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Cancel.Location = New System.Drawing.Point(385, 224)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.btn_Cancel.TabIndex = 8
        Me.btn_Cancel.Text = "Cancel"
        '
        'frm_settings
        '
        Me.AcceptButton = Me.btn_Save
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_Cancel
        Me.ClientSize = New System.Drawing.Size(472, 259)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_UserName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_Password)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txt_ServiceAddress)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmb_ElementMode)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.num_RefreshFocus)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.num_RefreshOutFocus)
        Me.Controls.Add(Me.chk_AutoReload)
        Me.Controls.Add(Me.lbl_Message)
        Me.Controls.Add(Me.btn_Save)
        Me.Controls.Add(Me.btn_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_settings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MasterKey Settings"
        CType(Me.num_RefreshFocus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_RefreshOutFocus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_UserName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_Password As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_ServiceAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmb_ElementMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents num_RefreshFocus As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents num_RefreshOutFocus As System.Windows.Forms.NumericUpDown
    Friend WithEvents chk_AutoReload As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_Message As System.Windows.Forms.Label
    Friend WithEvents btn_Save As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
End Class
