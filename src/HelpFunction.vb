''' <summary>
''' Shared helpers for enum parsing, straight-line interpolation and moving a form into or out of a
''' container control.
''' </summary>
Public Class HelpFunction

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Parse enum string
    ''' </summary>
    Public Shared Function ParseEnum(Of T)(ByVal value As String) As T
        ' Matching ignores case; an unknown name makes Enum.Parse throw.
        Return CType([Enum].Parse(GetType(T), value, True), T)
    End Function
    Public Shared Function Interpolation(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, _
                                         ByVal Y2 As Double, ByVal X As Double) As Double
        ' Y = f(x)
        Dim Result As Double = 0
        ' Equal X values give no line, so 0 is returned; otherwise (0,10),(10,20) at X=5 gives
        ' 10*5/10+10 = 15.
        If X2 - X1 <> 0 Then
            Result = ((Y2 - Y1) * (X - X1) / (X2 - X1)) + Y1
        Else
            Result = 0
        End If

        Return Result
    End Function
    Public Shared Sub DockWinInControl(ByVal wForm As Form, ByVal Cont As Control)
        wForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' A form must stop being top level before it can be added to another control's Controls.
        wForm.TopLevel = False
        wForm.Dock = Windows.Forms.DockStyle.Fill
        Cont.Controls.Add(wForm)
    End Sub
    Public Shared Sub DockWinOutControl(ByVal wForm As Form, ByVal Cont As Control)
        Cont.Controls.Remove(wForm)
        wForm.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        wForm.TopLevel = True
    End Sub

End Class
