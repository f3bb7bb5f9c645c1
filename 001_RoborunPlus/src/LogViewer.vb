''' <summary>
''' A custom-painted log view that keeps lines in a capped linked list and draws the newest at the
''' bottom. Append splits incoming text into lines, optionally escaping control characters. When the
''' previous chunk did not end in a line break, tracked by appendLast, Append joins the first piece
''' onto the last stored line. Clear resets both the list and that flag.
''' </summary>
Public Class LogViewer

#Region "Members"

    ''' <summary>
    ''' The cap is checked before adding, so the list can hold up to MaxLines + 1 entries.
    ''' </summary>
    Private Const MaxLines As Integer = 10000

    Private _lines As New Generic.LinkedList(Of String)
    Private _displayControlCharacters As Boolean = False

#End Region

#Region "Properties"

    Private Property Lines() As Generic.LinkedList(Of String)
        Get
            Return _lines
        End Get
        Set(ByVal value As Generic.LinkedList(Of String))
            _lines = value
        End Set
    End Property

    Public Property DisplayControlCharacters() As Boolean
        Get
            Return _displayControlCharacters
        End Get
        Set(ByVal value As Boolean)
            _displayControlCharacters = value
        End Set
    End Property

#End Region

#Region "Construction"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Double-buffered user painting avoids flicker. ResizeRedraw repaints on resize because
        ' lines are anchored to the bottom edge.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.DoubleBuffer Or _
            ControlStyles.ResizeRedraw Or _
            ControlStyles.UserPaint, True)
        UpdateStyles()

        BackColor = SystemColors.Window
        Size = New Size(100, 100)
    End Sub

#End Region

#Region "Methods"

    Public Sub Clear()
        Lines.Clear()
        appendLast = False
        Invalidate()
    End Sub

    Private Function ConvertText(ByVal m As System.Text.RegularExpressions.Match) As String
        Return String.Format("\x{0:X2}", CByte(AscW(m.Value.Chars(0))))
    End Function

    ''' <summary>
    ''' True when the last Append ended mid-line, so the next chunk's first piece continues the last
    ''' stored line.
    ''' </summary>
    Private appendLast As Boolean = False

    Public Sub Append(ByVal text As String)

        Dim sb As New System.Text.StringBuilder(text)

        ' Added after each escaped break, so the split below still breaks lines once real CR and
        ' LF characters have become escape text.
        Dim crlfDeliminator As String = "^|^"

        If DisplayControlCharacters Then
            ' Backslashes are doubled first so the escapes added later stay distinct. CRLF is
            ' replaced before lone CR or LF so it yields one break, not two.
            sb = sb.Replace("\", "\\")
            sb = sb.Replace(vbCrLf, "\r\n" & crlfDeliminator)
            sb = sb.Replace(vbCr, "\r" & crlfDeliminator)
            sb = sb.Replace(vbLf, "\n" & crlfDeliminator)

            ' Each remaining control character becomes \x plus two hex digits, so a tab shows as
            ' \x09.
            text = System.Text.RegularExpressions.Regex.Replace(sb.ToString, "\p{Cc}", New System.Text.RegularExpressions.MatchEvaluator(AddressOf ConvertText))
        End If

        Dim l As String() = text.Split(New String() {vbCrLf, vbCr, vbLf, crlfDeliminator}, StringSplitOptions.None)
        If l.Length = 0 Then Exit Sub

        Dim i As Integer

        For i = 0 To l.Length - 1

            ' Lines.Last is Nothing on an empty list, so the first piece is then treated as a new
            ' line.
            If i = 0 AndAlso appendLast AndAlso Not Lines.Last Is Nothing Then

                If Lines.Count > MaxLines Then
                    Lines.RemoveFirst()
                End If

                Dim line As String = Lines.Last.Value & l(i)
                Lines.RemoveLast()
                Lines.AddLast(line)

            Else

                ' Empty pieces from consecutive or trailing breaks are dropped, so blank lines are
                ' never stored.
                If l(i).Length Then

                    If Lines.Count > MaxLines Then
                        Lines.RemoveFirst()
                    End If

                    Lines.AddLast(l(i))
                End If

            End If
        Next

        appendLast = False
        ' Text ending in a break leaves an empty last piece, so appendLast stays False.
        If l(l.Length - 1).Length > 0 Then
            appendLast = True
        End If

        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics

        Dim lineheight As Single = g.MeasureString("H", Font).Height
        ' Starts one line height plus a margin above the bottom and walks backward from the newest
        ' line, moving up each step.
        Dim y As Single = Height - lineheight - 5

        Dim br As New SolidBrush(ForeColor)

        Dim line As Generic.LinkedListNode(Of String) = Lines.Last
        While (Not (line) Is Nothing)
            g.DrawString(line.Value, Font, br, 5, y)
            y -= lineheight
            line = line.Previous
            ' Stops once a line would fall fully above the top, so only visible lines are drawn.
            If (y < (-1 * lineheight)) Then
                Exit While
            End If
        End While
        br.Dispose()

        ControlPaint.DrawBorder(g, New Rectangle(0, 0, Width, Height), SystemColors.ControlDarkDark, ButtonBorderStyle.Solid)

    End Sub

    Public Function GetText() As String
        Dim sb As New System.Text.StringBuilder

        ' AppendLine adds a break after every line, including the last.
        For Each l As String In Lines
            sb.AppendLine(l)
        Next

        Return sb.ToString
    End Function

#End Region

End Class
