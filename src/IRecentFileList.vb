''' <summary>
''' A numbered menu list of recent files whose Click event passes the chosen name.
''' </summary>
Public Interface IRecentFileList
    Event Click(ByVal FileName As String)
    Property MaxCount() As Byte
    ReadOnly Property MnuItem(ByVal Index As Byte) As ToolStripMenuItem
    Sub Add(ByVal FileName As String)
    Sub Save()
End Interface
