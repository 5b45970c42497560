''' <summary>
''' The document that LoadSave works on. LoadFile and SaveFile read the name from LoadSave.FileName.
''' </summary>
Public Interface ILoadSave
    Function DataChanged() As Boolean
    Sub LoadFile()
    Sub SaveFile()
End Interface
