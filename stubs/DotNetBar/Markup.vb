' Stand-in for the DotNetBar text markup, written for this project: the text keeps its tags
' (<font color=...>, <b>, <i>, <u>, <strike>, <br/>) and is drawn without them by AdvTree,
' LabelX, ProgressBarX and the SuperTooltip popup.
Imports System.Text.RegularExpressions

Namespace DevComponents.DotNetBar

    ''' Lays out and draws markup text with plain WinForms text drawing.
    Friend Module MarkupText

        Private ReadOnly TagRx As New Regex("<(/?)(font|b|i|u|s|strike|br|a|span|div)\b([^>]*)>", RegexOptions.IgnoreCase)
        Private ReadOnly ColorRx As New Regex("color\s*=\s*['""]?([#\w]+)", RegexOptions.IgnoreCase)
        Private ReadOnly TokenRx As New Regex("\r?\n|[^\S\n]+|\S+")
        Private Const Flags As TextFormatFlags = TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine

        Private Class Piece
            Public Text As String
            Public Font As Font
            Public Color As Color
            Public Width As Integer
            Public IsSpace As Boolean
            Public Lines As FontStyle
        End Class

        ''' The text without its markup tags (a <br/> becomes a line break).
        Friend Function Strip(text As String) As String
            If text Is Nothing Then Return ""
            Return TagRx.Replace(text, Function(m) If(m.Groups(2).Value.ToLower() = "br", vbLf, ""))
        End Function

        ''' Measures the text as drawn on one line per line break (no wrapping).
        Friend Function Measure(text As String, font As Font) As Size
            Return Render(Nothing, text, font, Color.Black, New Rectangle(0, 0, Integer.MaxValue, Integer.MaxValue), False, StringAlignment.Near, StringAlignment.Near)
        End Function

        ''' Draws the text inside bounds (Nothing for g only measures) and returns the size it takes.
        Friend Function Render(g As Graphics, text As String, font As Font, color As Color, bounds As Rectangle,
                               wrap As Boolean, hAlign As StringAlignment, vAlign As StringAlignment) As Size
            Dim fonts As New Dictionary(Of FontStyle, Font) From {{font.Style, font}}
            Dim rows As New List(Of List(Of Piece))
            Dim line As New List(Of Piece)
            Dim lineW = 0
            rows.Add(line)
            Dim colors As New Stack(Of Color)
            colors.Push(color)
            Dim style As FontStyle = font.Style
            Dim counts As New Dictionary(Of FontStyle, Integer) From {{FontStyle.Bold, 0}, {FontStyle.Italic, 0}, {FontStyle.Underline, 0}, {FontStyle.Strikeout, 0}}
            Dim pos = 0
            Dim src = If(text, "")
            Dim matches = TagRx.Matches(src)
            For k = 0 To matches.Count
                Dim chunkEnd = If(k < matches.Count, matches(k).Index, src.Length)
                If chunkEnd > pos Then
                    Dim lines As FontStyle = style And (FontStyle.Underline Or FontStyle.Strikeout)
                    Dim plain As FontStyle = style And Not lines
                    Dim f As Font = Nothing
                    If Not fonts.TryGetValue(plain, f) Then
                        f = New Font(font, plain)
                        fonts(plain) = f
                    End If
                    For Each tok As Match In TokenRx.Matches(src.Substring(pos, chunkEnd - pos))
                        If tok.Value.EndsWith(vbLf) Then
                            line = New List(Of Piece) : rows.Add(line) : lineW = 0
                            Continue For
                        End If
                        Dim p As New Piece With {.Text = tok.Value, .Font = f, .Color = colors.Peek(), .IsSpace = tok.Value.Trim() = "", .Lines = lines}
                        p.Width = TextWidth(p.Text, f)
                        If wrap AndAlso Not p.IsSpace AndAlso line.Count > 0 AndAlso lineW + p.Width > bounds.Width Then
                            While line.Count > 0 AndAlso line(line.Count - 1).IsSpace
                                lineW -= line(line.Count - 1).Width
                                line.RemoveAt(line.Count - 1)
                            End While
                            line = New List(Of Piece) : rows.Add(line) : lineW = 0
                        End If
                        If p.IsSpace AndAlso wrap AndAlso line.Count = 0 AndAlso rows.Count > 1 Then Continue For
                        line.Add(p)
                        lineW += p.Width
                    Next
                End If
                If k = matches.Count Then Exit For
                Dim m = matches(k)
                pos = m.Index + m.Length
                Dim closing = m.Groups(1).Value = "/"
                Dim flag As FontStyle = FontStyle.Regular
                Select Case m.Groups(2).Value.ToLower()
                    Case "b" : flag = FontStyle.Bold
                    Case "i" : flag = FontStyle.Italic
                    ' An <a> link is only underlined in this stub, and clicking it does nothing.
                    ' In DotNetBar markup, clicking a link raises MarkupLinkClick.
                    Case "u", "a" : flag = FontStyle.Underline
                    Case "s", "strike" : flag = FontStyle.Strikeout
                    Case "br"
                        line = New List(Of Piece) : rows.Add(line) : lineW = 0
                    Case "font"
                        If closing Then
                            If colors.Count > 1 Then colors.Pop()
                        Else
                            ' Only the color attribute is read, so a size given on a font tag
                            ' leaves the text size unchanged. DotNetBar markup resizes the text
                            ' when a size is given.
                            colors.Push(ParseColor(m.Groups(3).Value, colors.Peek()))
                        End If
                End Select
                If flag <> FontStyle.Regular Then
                    counts(flag) += If(closing, -1, 1)
                    style = font.Style
                    For Each kv In counts
                        If kv.Value > 0 Then style = style Or kv.Key
                    Next
                End If
            Next

            Dim lineH = font.Height
            Dim maxW = 0
            For Each l In rows
                maxW = Math.Max(maxW, l.Sum(Function(p) p.Width))
            Next
            Dim total As New Size(maxW, rows.Count * lineH)
            If g IsNot Nothing Then
                Dim y = bounds.Top + Offset(bounds.Height - total.Height, vAlign)
                For Each l In rows
                    Dim x = bounds.Left + Offset(bounds.Width - l.Sum(Function(p) p.Width), hAlign)
                    For Each p In l
                        Dim ty = y + (lineH - p.Font.Height) \ 2
                        If Not p.IsSpace Then TextRenderer.DrawText(g, p.Text, p.Font, New Point(x, ty), p.Color, Flags)
                        If p.Lines <> FontStyle.Regular Then
                            Using pen As New Pen(p.Color)
                                If (p.Lines And FontStyle.Underline) <> 0 Then g.DrawLine(pen, x, ty + p.Font.Height - 2, x + p.Width, ty + p.Font.Height - 2)
                                If (p.Lines And FontStyle.Strikeout) <> 0 Then g.DrawLine(pen, x, ty + p.Font.Height \ 2 + 1, x + p.Width, ty + p.Font.Height \ 2 + 1)
                            End Using
                        End If
                        x += p.Width
                    Next
                    y += lineH
                Next
            End If
            For Each f In fonts.Values
                If f IsNot font Then f.Dispose()
            Next
            Return total
        End Function

        Private Function Offset(free As Integer, align As StringAlignment) As Integer
            If free <= 0 OrElse align = StringAlignment.Near Then Return 0
            Return If(align = StringAlignment.Center, free \ 2, free)
        End Function

        Private Function TextWidth(s As String, f As Font) As Integer
            If s.Trim() = "" Then
                Dim one = TextRenderer.MeasureText("a a", f, Size.Empty, Flags).Width - TextRenderer.MeasureText("aa", f, Size.Empty, Flags).Width
                Return Math.Max(1, one) * s.Replace(vbTab, "    ").Length
            End If
            Return TextRenderer.MeasureText(s, f, Size.Empty, Flags).Width
        End Function

        Private Function ParseColor(attrs As String, fallback As Color) As Color
            Dim m = ColorRx.Match(attrs)
            If Not m.Success Then Return fallback
            Try
                Dim v = m.Groups(1).Value
                If v.StartsWith("#") Then Return ColorTranslator.FromHtml(v)
                Dim c = Color.FromName(v)
                Return If(c.IsKnownColor, c, fallback)
            Catch ex As Exception
                Return fallback
            End Try
        End Function

    End Module

End Namespace
