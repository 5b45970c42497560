''' <summary>
''' Writes plain and lightly formatted text into an attached RichTextBox at its caret. OutText
''' inserts text as is. fOutText first expands \t[n] tab counts and \t escapes, then renders
''' &lt;/TAG/text/&gt; runs in bold, underline, italic or strikeout before writing the rest. Both
''' insert through SelectedText, so each piece replaces the current selection and leaves the caret
''' behind it. Both also need RTFBox set first, unlike Clear.
''' </summary>
Public Class RTFText
    Private _RTFBox As System.Windows.Forms.RichTextBox = Nothing
    ''' <summary>
    ''' Shared by every instance, so changing it changes the line break that all writers append.
    ''' </summary>
    Public Shared cCrLf As String = vbCrLf
    Public Sub New()

    End Sub
    Public Property RTFBox As System.Windows.Forms.RichTextBox
        Get
            Return _RTFBox
        End Get
        Set(value As System.Windows.Forms.RichTextBox)
            _RTFBox = value
        End Set
    End Property
    Public Sub Clear()
        If _RTFBox IsNot Nothing Then
            _RTFBox.Clear()
        End If
    End Sub

    ''' <summary>
    ''' An empty Text writes only the line break. Passing CrLf False lets several calls build one
    ''' line.
    ''' </summary>
    Public Sub OutText(Optional ByVal Text As String = "",
                       Optional ByVal CrLf As Boolean = True)
        With _RTFBox
            If Text.Length > 0 Then
                .SelectedText = Text
            End If

            If CrLf Then
                .SelectedText = cCrLf
            End If
        End With
    End Sub

    Public Sub fOutText(Optional ByVal FText As String = "",
                       Optional ByVal CrLf As Boolean = True)
        ' ***************************************************************************************************************
        ' \t steuert Einrueckungen
        '  <BOLD/>  fett
        '  <UNL/>   unterstrichen
        '  <ITA/>   kursiv
        '  <STO/>   durchgekritzelt
        ' ***************************************************************************************************************
        Dim tmpText As String = FText
        Dim Tabs As String
        Dim nIdx, nIdx1, nIdx2, n, nTabs As Integer
        Dim cSteuer, cText As String

        'Tabs aufloesen
        Do
            ' Example: "a\t[3]b". nIdx is 1 and nIdx1 is 4, pointing at the digit. The "]" is
            ' found at 4, so the count is "3". The text becomes "a\t\t\tb", and a count like 12 is
            ' read the same way.
            nIdx = tmpText.IndexOf("\t[")
            If nIdx >= 0 Then
                nIdx1 = nIdx + 3
                nIdx2 = tmpText.Substring(nIdx1 + 1).IndexOf("]"c) + nIdx1
                If nIdx2 < nIdx1 Then nIdx2 = nIdx1
                ' A non-numeric count makes Convert.ToInt32 throw, and nothing has been written to
                ' the box at that point.
                nTabs = Convert.ToInt32(tmpText.Substring(nIdx1, nIdx2 - nIdx1 + 1))
                Tabs = ""
                For n = 1 To nTabs
                    Tabs += "\t"
                Next n
                tmpText = tmpText.Substring(0, nIdx1 - 3) & Tabs & tmpText.Substring(nIdx2 + 2)
            End If
        Loop While tmpText.IndexOf("\t[") <> -1

        ' This runs after the expansion, so the \t of a \t[n] is not turned into a tab before its
        ' count is read.
        tmpText = tmpText.Replace("\t", vbTab)


        While True
            ' Example: "x </bold/y/> z" writes "x ", then writes "y" bold, and leaves " z" for the
            ' next pass or the final write.
            nIdx = tmpText.IndexOf("</")
            If nIdx = -1 Then Exit While

            If nIdx > 0 Then
                _RTFBox.SelectedText = tmpText.Substring(0, nIdx)
            End If

            tmpText = tmpText.Substring(nIdx + 2)
            nIdx1 = tmpText.IndexOf("/"c)

            nIdx2 = tmpText.IndexOf("/>", nIdx1 + 1)
            ' A tag without its "/" or its closing "/>" is written as plain text.
            If nIdx1 = -1 Or nIdx2 = -1 Then
                tmpText = "</" & tmpText
                Exit While
            End If
            ' Tag names are compared in upper case, so </bold/…/> and </BOLD/…/> behave the same.
            cSteuer = tmpText.Substring(0, nIdx1).ToUpper
            cText = tmpText.Substring(nIdx1 + 1, nIdx2 - nIdx1 - 1)

            tmpText = tmpText.Substring(nIdx2 + 2)
            Select Case cSteuer
                Case "BOLD" 'fett
                    ' The new font is the box's base font plus one style, so a run gets exactly
                    ' that style added to the base, never a style carried over from an earlier
                    ' run.
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Bold)
                    _RTFBox.SelectedText = cText
                    ' Resetting to the base font keeps later text from inheriting the run's style.
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "UNL" 'unterstrichen
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Underline)
                    _RTFBox.SelectedText = cText
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "ITA" 'kursiv
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Italic)
                    _RTFBox.SelectedText = cText
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case "STO" 'durchgekritzelt
                    _RTFBox.SelectionFont = New Font(_RTFBox.Font.Name, _RTFBox.Font.Size, _RTFBox.Font.Style Or FontStyle.Strikeout)
                    _RTFBox.SelectedText = cText
                    _RTFBox.SelectionFont = _RTFBox.Font
                Case Else
                    _RTFBox.SelectedText = cText
            End Select
        End While
        ' Text after the last tag, or all of it when there is no tag, is written here.
        If tmpText <> "" Then
            _RTFBox.SelectedText = tmpText
        End If
        If CrLf Then
            _RTFBox.SelectedText = cCrLf
        End If

    End Sub

End Class
