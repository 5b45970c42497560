''' <summary>
''' A small text editor that uses SellaVia as a caller would.
''' </summary>
Module Program
    Sub Main()
        Setting.Load()
        Application.EnableVisualStyles()
        Application.Run(New MainForm)
    End Sub
End Module
