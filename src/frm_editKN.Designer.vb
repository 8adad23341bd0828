<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_editKN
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
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ElementHost_KetTxt = New System.Windows.Forms.Integration.ElementHost()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label_error = New System.Windows.Forms.Label()
        Me.TextBox_Value = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox_text_old = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(629, 349)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(131, 52)
        Me.Button_OK.TabIndex = 4
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(477, 349)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(131, 52)
        Me.Button_Cancel.TabIndex = 5
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ElementHost_KetTxt)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.Label_error)
        Me.GroupBox1.Controls.Add(Me.TextBox_Value)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(23, 23)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(737, 304)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Keynote."
        '
        'ElementHost_KetTxt
        '
        Me.ElementHost_KetTxt.Location = New System.Drawing.Point(231, 77)
        Me.ElementHost_KetTxt.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ElementHost_KetTxt.Name = "ElementHost_KetTxt"
        Me.ElementHost_KetTxt.Size = New System.Drawing.Size(495, 210)
        Me.ElementHost_KetTxt.TabIndex = 7
        Me.ElementHost_KetTxt.Text = "ElementHost1"
        Me.ElementHost_KetTxt.Child = Nothing
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(231, 298)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(305, 29)
        Me.CheckBox1.TabIndex = 12
        Me.CheckBox1.Text = "Override Auto Text Formatting."
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        '
        'Label_error
        '
        Me.Label_error.AutoSize = True
        Me.Label_error.ForeColor = System.Drawing.Color.Red
        Me.Label_error.Location = New System.Drawing.Point(16, 126)
        Me.Label_error.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label_error.Name = "Label_error"
        Me.Label_error.Size = New System.Drawing.Size(221, 50)
        Me.Label_error.TabIndex = 8
        Me.Label_error.Text = "Error: Key Number must" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be unique."
        Me.Label_error.Visible = False
        '
        'TextBox_Value
        '
        Me.TextBox_Value.Location = New System.Drawing.Point(16, 77)
        Me.TextBox_Value.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.TextBox_Value.Name = "TextBox_Value"
        Me.TextBox_Value.Size = New System.Drawing.Size(172, 29)
        Me.TextBox_Value.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(226, 49)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 25)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Key Text"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 49)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 25)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Key Number"
        '
        'TextBox_text_old
        '
        Me.TextBox_text_old.Location = New System.Drawing.Point(254, 509)
        Me.TextBox_text_old.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.TextBox_text_old.Name = "TextBox_text_old"
        Me.TextBox_text_old.Size = New System.Drawing.Size(492, 29)
        Me.TextBox_text_old.TabIndex = 7
        Me.TextBox_text_old.Visible = False
        '
        'frm_editKN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(168.0!, 168.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(774, 425)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TextBox_text_old)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_editKN"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Keynote"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox_text_old As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Value As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label_error As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ElementHost_KetTxt As Global.System.Windows.Forms.Integration.ElementHost
End Class
