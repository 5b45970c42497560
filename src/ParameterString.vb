' Formats a string only when its placeholders fit the arguments exactly; otherwise the string
' comes back unchanged.
Imports System.Text.RegularExpressions

Public Class ParameterString
    Private Shared reg As New Regex("\{\d(\d)?(,-?\d*)?(:[^\}]*)?\}")
    Private Shared regNumeric As New Regex("\d(\d)?")

    Public Shared Function Format(ByVal formatString As String, ByVal ParamArray arg() As Object) As String

        Dim m As MatchCollection = reg.Matches(formatString)
        Dim maxIndex As Integer, nbParameters As Integer

        maxIndex = -1
        ' Each call keeps its own list, so concurrent calls do not share it.
        Dim UniquePatternList As New Generic.List(Of String)

        For i As Integer = 0 To m.Count - 1
            If Not UniquePatternList.Contains(m.Item(i).Value) Then
                UniquePatternList.Add(m.Item(i).Value)

                Dim match As MatchCollection = regNumeric.Matches(m.Item(i).Value)

                ' The first digit run in a placeholder is its index, since the alignment and
                ' format parts come after it.
                If CInt(match(0).Value) > maxIndex Then
                    maxIndex = CInt(match(0).Value)
                End If
            End If
        Next

        nbParameters = UniquePatternList.Count

        ' Distinct placeholder texts must equal the argument count and the top index must be the
        ' last one: "{0} {1} {0}" with two arguments formats, while "{0} {0:N2}" with one does
        ' not, being two distinct texts.
        If nbParameters = arg.GetLength(0) And maxIndex = arg.GetLength(0) - 1 Then
            Return String.Format(formatString, arg)
        Else
            Return formatString
        End If

    End Function
End Class
