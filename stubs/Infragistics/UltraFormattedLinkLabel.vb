' Stand-in for the Infragistics WinForms controls (UltraFormattedLinkLabel), written for this
' program, built on plain WinForms. Understands the markup the program emits:
' <span style="color:...">, <br />, <hr/> and the entities &amp; &lt; &gt; &nbsp;.

Namespace Infragistics.Win.FormattedLinkLabel

    Public Enum TreatValueAs
        FormattedText
        Text
    End Enum

    Public Class UltraFormattedLinkLabel
        Inherits Control

        ' One laid-out line: its fragments (x offset, text, colour), or a horizontal rule.
        Private Class Line
            Public ReadOnly Items As New List(Of Tuple(Of Single, String, Color))
            Public Width As Single
            Public IsRule As Boolean
        End Class

        Private _value As Object

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or
                     ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Appearance As AppearanceBase = New Global.Infragistics.Win.Appearance()
        Public Property BorderStyle As UIElementBorderStyle
        Public Property TreatValueAs As TreatValueAs

        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                _value = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim app = TryCast(Appearance, Global.Infragistics.Win.Appearance)
            Dim fore As Color = ForeColor
            Dim fontName As String = Font.Name
            Dim fontSize As Single = Font.SizeInPoints
            Dim hAlign As String = "", vAlign As String = ""
            If app IsNot Nothing Then
                If Not app.ForeColor.IsEmpty Then fore = app.ForeColor
                If Not String.IsNullOrEmpty(app.FontData.Name) Then fontName = app.FontData.Name
                If app.FontData.SizeInPoints > 0 Then fontSize = app.FontData.SizeInPoints
                hAlign = LCase(app.TextHAlignAsString)
                vAlign = LCase(app.TextVAlignAsString)
            End If

            Dim g = e.Graphics
            Dim w = ClientSize.Width, h = ClientSize.Height
            Using fnt As New Font(fontName, fontSize, FontStyle.Regular, GraphicsUnit.Point),
                  fmt = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
                fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
                Dim lines = BuildLines(g, fnt, fmt, fore, w - 4)
                Dim lineHeight = fnt.GetHeight(g)
                Dim total As Single = 0
                For Each ln In lines
                    total += If(ln.IsRule, lineHeight / 2, lineHeight)
                Next

                Dim y As Single = 2
                If vAlign = "middle" Then y = (h - total) / 2
                If vAlign = "bottom" Then y = h - 2 - total
                For Each ln In lines
                    If ln.IsRule Then
                        Using pen As New Pen(fore)
                            g.DrawLine(pen, 4, y + lineHeight / 4, w - 5, y + lineHeight / 4)
                        End Using
                        y += lineHeight / 2
                        Continue For
                    End If
                    Dim x As Single = 2
                    If hAlign = "center" Then x = (w - ln.Width) / 2
                    If hAlign = "right" Then x = w - 2 - ln.Width
                    For Each item In ln.Items
                        Using brush As New SolidBrush(item.Item3)
                            g.DrawString(item.Item2, fnt, brush, x + item.Item1, y, fmt)
                        End Using
                    Next
                    y += lineHeight
                Next
            End Using

            ' Only Solid draws a border here, as a one-pixel rectangle. None and Default draw
            ' nothing.
            If BorderStyle = UIElementBorderStyle.Solid Then g.DrawRectangle(SystemPens.ControlDark, 0, 0, w - 1, h - 1)
        End Sub

        ' Parses the value and wraps it to the width. The fragments of one word (split by tags)
        ' stay together on a line.
        Private Function BuildLines(g As Graphics, fnt As Font, fmt As StringFormat, fore As Color, width As Single) As List(Of Line)
            Dim markup = If(_value, "").ToString()
            If TreatValueAs = TreatValueAs.Text Then
                markup = markup.Replace("&", "&amp;").Replace("<", "&lt;").Replace(vbLf, "<br>")
            End If
            Dim lines As New List(Of Line), cur As New Line
            Dim word As New List(Of Tuple(Of Single, String, Color))
            Dim wordWidth As Single = 0, spaceBefore = False
            Dim colors As New Stack(Of Color)
            colors.Push(fore)
            Dim spaceWidth = g.MeasureString("a a", fnt, PointF.Empty, fmt).Width - g.MeasureString("aa", fnt, PointF.Empty, fmt).Width

            Dim flushWord =
                Sub()
                    If word.Count = 0 Then Return
                    Dim gap = If(spaceBefore AndAlso cur.Items.Count > 0, spaceWidth, 0)
                    If cur.Items.Count > 0 AndAlso cur.Width + gap + wordWidth > width Then
                        lines.Add(cur)
                        cur = New Line
                        gap = 0
                    End If
                    For Each frag In word
                        cur.Items.Add(Tuple.Create(cur.Width + gap + frag.Item1, frag.Item2, frag.Item3))
                    Next
                    cur.Width += gap + wordWidth
                    word.Clear()
                    wordWidth = 0
                    spaceBefore = False
                End Sub

            ' Only span, br and hr are acted on. Any other tag, such as a link or bold, is dropped
            ' while its text is still drawn in the regular face, and nothing is clickable. The
            ' Infragistics label renders that formatting and raises link clicks.
            For Each m As Match In Regex.Matches(markup, "<[^<>]*>|<|[^<]+")
                Dim tok = m.Value
                If tok.Length > 1 AndAlso tok(0) = "<"c Then
                    Dim name = LCase(Regex.Match(tok, "^</?\s*([a-zA-Z]*)").Groups(1).Value)
                    If tok.StartsWith("</") Then
                        If name = "span" AndAlso colors.Count > 1 Then colors.Pop()
                    ElseIf name = "span" Then
                        colors.Push(ParseColor(tok, colors.Peek()))
                    ElseIf name = "br" OrElse name = "hr" Then
                        flushWord()
                        spaceBefore = False
                        If name = "br" OrElse cur.Items.Count > 0 Then lines.Add(cur)
                        If name = "hr" Then lines.Add(New Line With {.IsRule = True})
                        cur = New Line
                    End If
                    Continue For
                End If

                Dim text = tok.Replace("&lt;", "<").Replace("&gt;", ">").Replace("&nbsp;", ChrW(160)).Replace("&amp;", "&")
                For Each part As Match In Regex.Matches(text, "(?<word>[^ \t\r\n]+)|[ \t\r\n]+")
                    If part.Groups("word").Success Then
                        word.Add(Tuple.Create(wordWidth, part.Value, colors.Peek()))
                        wordWidth += g.MeasureString(part.Value, fnt, PointF.Empty, fmt).Width
                    Else
                        flushWord()
                        spaceBefore = True
                    End If
                Next
            Next
            flushWord()
            If cur.Items.Count > 0 OrElse lines.Count = 0 Then lines.Add(cur)
            Return lines
        End Function

        Private Shared Function ParseColor(tag As String, fallback As Color) As Color
            Dim m = Regex.Match(tag, "color\s*:\s*([^;""']+)", RegexOptions.IgnoreCase)
            If Not m.Success Then Return fallback
            Try
                Dim c = ColorTranslator.FromHtml(m.Groups(1).Value.Trim())
                Return If(c.IsEmpty OrElse (c.A = 0 AndAlso Not c.IsKnownColor), fallback, c)
            Catch
                Return fallback
            End Try
        End Function
    End Class

End Namespace
