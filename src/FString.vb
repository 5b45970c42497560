Imports System.Text.RegularExpressions

''' <summary>
''' Draws one line of marked-up text: &lt;/BOLD/text/&gt;, &lt;/UNL/text/&gt;, &lt;/ITA/text/&gt; and
''' &lt;/STO/text/&gt; add that style to the font, as in RTFText.fOutText; an unknown tag writes its
''' text plain.
''' </summary>
Public Class FString
    Private Shared _Markup As New Regex("</([^/]*)/(.*?)/>")

    Private _HorizontalAlignment As HorizontalAlignment = HorizontalAlignment.Left
    Private _VerticalAlignment As StringAlignment = StringAlignment.Near
    Private _TextWidth As Single

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Left, Center or Right: x of Draw is the left edge, the centre or the right edge of the line.
    ''' </summary>
    Public Property HorizontalAlignment() As HorizontalAlignment
        Get
            Return _HorizontalAlignment
        End Get
        Set(ByVal value As HorizontalAlignment)
            _HorizontalAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Near, Center or Far: y of Draw is the top, the middle or the bottom of the line.
    ''' </summary>
    Public Property VerticalAlignment() As StringAlignment
        Get
            Return _VerticalAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _VerticalAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Width of the line that Draw drew last, in the units of its Graphics.
    ''' </summary>
    Public ReadOnly Property TextWidth() As Single
        Get
            Return _TextWidth
        End Get
    End Property

    Public Sub Draw(ByVal Text As String, ByVal g As Graphics, ByVal Font As Font, ByVal Brush As Brush, ByVal x As Single, ByVal y As Single)
        Dim Pieces As New List(Of String)
        Dim Styles As New List(Of FontStyle)
        Dim Widths As New List(Of Single)
        Dim pos As Integer = 0

        For Each m As Match In _Markup.Matches(Text)
            Pieces.Add(Text.Substring(pos, m.Index - pos))
            Styles.Add(FontStyle.Regular)
            Pieces.Add(m.Groups(2).Value)
            Select Case m.Groups(1).Value.ToUpper
                Case "BOLD" : Styles.Add(FontStyle.Bold)
                Case "UNL" : Styles.Add(FontStyle.Underline)
                Case "ITA" : Styles.Add(FontStyle.Italic)
                Case "STO" : Styles.Add(FontStyle.Strikeout)
                Case Else : Styles.Add(FontStyle.Regular)
            End Select
            pos = m.Index + m.Length
        Next
        Pieces.Add(Text.Substring(pos))
        Styles.Add(FontStyle.Regular)

        ' Typographic measuring without padding, so the pieces join without gaps.
        Dim fmt As New StringFormat(StringFormat.GenericTypographic)
        fmt.FormatFlags = fmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
        Dim Fonts As New List(Of Font)
        _TextWidth = 0
        For i As Integer = 0 To Pieces.Count - 1
            Fonts.Add(New Font(Font, Font.Style Or Styles(i)))
            Widths.Add(g.MeasureString(Pieces(i), Fonts(i), PointF.Empty, fmt).Width)
            _TextWidth += Widths(i)
        Next

        Select Case _HorizontalAlignment
            Case HorizontalAlignment.Center : x -= _TextWidth / 2
            Case HorizontalAlignment.Right : x -= _TextWidth
        End Select
        Select Case _VerticalAlignment
            Case StringAlignment.Center : y -= Font.GetHeight(g) / 2
            Case StringAlignment.Far : y -= Font.GetHeight(g)
        End Select

        For i As Integer = 0 To Pieces.Count - 1
            g.DrawString(Pieces(i), Fonts(i), Brush, x, y, fmt)
            x += Widths(i)
            Fonts(i).Dispose()
        Next
    End Sub

End Class
