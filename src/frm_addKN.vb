' A modal dialog collects a new key number, a spell-checked WPF text box hosted in an ElementHost,
' and a combo-box choice, and returns them as one string. addKN stores the existing entries, shows
' the dialog and then returns result. While the key is typed, it is checked against the existing
' entries, and OK is disabled on a match.
Imports System.Windows

Public Class frm_addKN
    ''' <summary>
    ''' Stays Nothing unless OK is pressed with a non-empty key, so Cancel or closing the window
    ''' returns Nothing to the caller of addKN.
    ''' </summary>
    Dim result As String = Nothing
    Dim kValue As New List(Of String)
    Dim uniqueNo As Boolean = True
    ''' <summary>
    ''' Nothing in this file reassigns it, so the first branch of TextBox_Value_TextChanged is taken
    ''' only when the key box is empty.
    ''' </summary>
    Dim orgonalKey As String = ""
    Dim Txtbox_Text As New System.Windows.Controls.TextBox

    Public Function addKN(ByVal ValList As List(Of String)) As String
        kValue = ValList
        ComboBox1.SelectedIndex = 0
        AddHandler TextBox_Value.TextChanged, AddressOf TextBox_Value_TextChanged
        Me.ShowDialog()
        Return result
    End Function

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        If TextBox_Value.Text = "" Then
            MsgBox("You must enter a value into the Key Number field.")
            Exit Sub
        End If
        ' Joins the three values with "*"; for example, key "12", text "abc" and combo index 2
        ' give "12*abc*2".
        result = TextBox_Value.Text & "*" & Txtbox_Text.Text & "*" & ComboBox1.SelectedIndex.ToString
        Me.Close()
    End Sub

    Private Sub TextBox_Value_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If TextBox_Value.Text = orgonalKey Then
            TextBox_Value.BackColor = System.Drawing.Color.White
            Label_error.Visible = False
            CheckBox1.Visible = True
            uniqueNo = True
            Button_OK.Enabled = True
        Else
            For Each kn In kValue
                ' Only the part before the first tab is compared, as an exact case-sensitive
                ' match; an entry "12" & vbTab & "abc" blocks the key "12".
                Dim fields() As String = Split(kn, vbTab)
                If TextBox_Value.Text = fields(0) Then
                    TextBox_Value.BackColor = System.Drawing.Color.Red
                    CheckBox1.Visible = False
                    Label_error.Visible = True
                    uniqueNo = False
                    Button_OK.Enabled = False
                    Exit Sub
                End If
            Next
            TextBox_Value.BackColor = System.Drawing.Color.White
            Label_error.Visible = False
            CheckBox1.Visible = True
            uniqueNo = True
            Button_OK.Enabled = True
        End If
    End Sub

    Private Sub frm_addKN_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
    Private Sub TextBox_text_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If CheckBox1.Checked = False Then
            ' Detached so that assigning Text below does not re-enter this handler.
            RemoveHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
            Dim selStart As Integer = Txtbox_Text.SelectionStart
            Dim selLength As Integer = Txtbox_Text.SelectionLength
            Txtbox_Text.Text = SharedCode.txtFormater(Txtbox_Text.Text)
            ' Assigning Text moves the caret, so the saved selection is put back.
            Txtbox_Text.SelectionStart = selStart
            Txtbox_Text.SelectionLength = selLength
            Txtbox_Text.ToolTip = Txtbox_Text.Text
            AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        End If
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Txtbox_Text.TextWrapping = Windows.TextWrapping.Wrap
        Txtbox_Text.AcceptsReturn = False
        Txtbox_Text.VerticalScrollBarVisibility = Windows.Controls.ScrollBarVisibility.Auto
        AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        Txtbox_Text.SpellCheck.IsEnabled = True
        Txtbox_Text.Height = 20
        Txtbox_Text.VerticalAlignment = Windows.VerticalAlignment.Center

        ' Done after InitializeComponent, which creates ElementHost_KetTxt.
        ElementHost_KetTxt.Child = Txtbox_Text
    End Sub

End Class
