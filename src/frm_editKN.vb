' A modal dialog for editing or adding a key number with its text. editKN strips font tags from
' the incoming values, fills the fields, attaches the uniqueness check and shows the form modally.
' It then returns result, which only OK sets, as "number*text". While the key is edited, it is
' compared against the supplied key list. The text field is a WPF TextBox hosted in
' ElementHost_KetTxt and is reformatted after each edit unless CheckBox1 is checked.
Imports System.Windows.Forms
Imports System.Windows
Public Class frm_editKN
    ''' <summary>
    ''' Stays Nothing unless OK is pressed with a non-empty key, so Cancel or closing the window
    ''' makes editKN return Nothing.
    ''' </summary>
    Dim result As String = Nothing
    Dim kValue As New List(Of String)
    Dim uniqueNo As Boolean = True
    Dim orgonalKey As String = ""
    Dim Txtbox_Text As New System.Windows.Controls.TextBox
    Public Function editKN(ByVal knNumber As String, ByVal knText As String, ByVal ValList As List(Of String), ByVal frmTitleStr As String, ByVal cbiClause As Boolean, ByVal addKN As Boolean) As String

        ' Replace is case-sensitive, so each tag is removed in both its lower- and upper-case
        ' spelling. The text variants also drop the " - " that follows the opening tag.
        Try
            knNumber = knNumber.Replace("<font color='blue'>", "")
            knNumber = knNumber.Replace("<FONT COLOR='BLUE'>", "")
            knNumber = knNumber.Replace("<font color=""#FC973D"">", "")
            knNumber = knNumber.Replace("<FONT COLOR=""#FC973D"">", "")
            knNumber = knNumber.Replace("</font>", "")
            knNumber = knNumber.Replace("</FONT>", "")

            knText = knText.Replace("<font color='blue'> - ", "")
            knText = knText.Replace("<FONT COLOR='BLUE'> - ", "")
            knText = knText.Replace("<font color=""#FC973D""> - ", "")
            knText = knText.Replace("<FONT COLOR=""#FC973D""> - ", "")
            knText = knText.Replace("</font>", "")
            knText = knText.Replace("</FONT>", "")
        Catch ex As Exception

        End Try
        Me.Text = frmTitleStr

        kValue = ValList
        If addKN Then
            TextBox_Value.Text = ""
            Txtbox_Text.Text = ""
        Else
            TextBox_Value.Text = knNumber
            Txtbox_Text.Text = knText
        End If

        If cbiClause = True Then
            TextBox_Value.Enabled = False
        Else
            TextBox_Value.Enabled = True
        End If

        ' Recorded after tag stripping, so typing the original key again is accepted even though
        ' that key may also be in the list.
        orgonalKey = knNumber

        ' Attached after the fields are filled, so setting the initial key does not run the
        ' uniqueness check.
        AddHandler TextBox_Value.TextChanged, AddressOf TextBox_Value_TextChanged
        ' Blocks until the form closes, after which result holds the OK value or Nothing.
        ShowDialog()
        Return result
    End Function

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Close()
    End Sub
    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        If TextBox_Value.Text = "" Then
            MsgBox("You must enter a value into the Key Number field.")
        Else
            ' For example, key "4.2" and text "Fit valve" give "4.2*Fit valve".
            result = TextBox_Value.Text & "*" & Txtbox_Text.Text
            Close()
        End If
    End Sub

    Private Sub TextBox_Value_TextChanged(sender As Object, e As EventArgs)
        ' An exact match with the original key is accepted at once. Any other value is compared
        ' lower-cased against each list entry, so "kn1" clashes with "KN1". The first clash marks
        ' the field red, shows the error and disables OK. With no clash, the normal state is
        ' restored.
        If TextBox_Value.Text = orgonalKey Then
            TextBox_Value.BackColor = Drawing.Color.White
            Label_error.Visible = False
            CheckBox1.Visible = False
            uniqueNo = True
            Button_OK.Enabled = True
        Else
            For Each kn As String In kValue
                If TextBox_Value.Text.ToLower = kn.ToLower Then
                    TextBox_Value.BackColor = Drawing.Color.Red
                    Label_error.Visible = True
                    CheckBox1.Visible = False
                    uniqueNo = False
                    Button_OK.Enabled = False
                    Exit Sub
                End If
            Next
            TextBox_Value.BackColor = Drawing.Color.White
            Label_error.Visible = False
            CheckBox1.Visible = False
            uniqueNo = True
            Button_OK.Enabled = True
        End If
    End Sub
    Private Sub frm_editKN_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
    ''' <summary>
    ''' The handler is detached while Text is rewritten, so the assignment does not re-enter this
    ''' method. The caret and selection are saved first and restored afterwards, because replacing
    ''' Text moves them.
    ''' </summary>
    Private Sub TextBox_text_TextChanged(sender As Object, e As EventArgs)
        If Not CheckBox1.Checked Then
            RemoveHandler Txtbox_Text.TextChanged, AddressOf Me.TextBox_text_TextChanged
            Dim selStart As Integer = Txtbox_Text.SelectionStart
            Dim selLength As Integer = Txtbox_Text.SelectionLength
            Txtbox_Text.Text = SharedCode.txtFormater(Txtbox_Text.Text)
            Txtbox_Text.SelectionStart = selStart
            Txtbox_Text.SelectionLength = selLength
            Txtbox_Text.ToolTip = Txtbox_Text.Text
            AddHandler Txtbox_Text.TextChanged, AddressOf Me.TextBox_text_TextChanged
        End If
    End Sub


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The WPF box is configured in code and then set as the host's child. It allows multi-line
        ' entry with wrapping, spell checking and an automatic scrollbar.
        AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        Txtbox_Text.SpellCheck.IsEnabled = True
        Txtbox_Text.AcceptsReturn = True
        Txtbox_Text.TextWrapping = TextWrapping.Wrap
        Txtbox_Text.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto
        Txtbox_Text.VerticalAlignment = VerticalAlignment.Top
        ElementHost_KetTxt.Child = Txtbox_Text
        Txtbox_Text.ToolTip = Txtbox_Text.Text
    End Sub

End Class
