Option Strict On
Imports System.IO
Imports System.Windows.Forms

Public Class LoadSave

  ''' <summary>
  ''' WithEvents binds _RecentFileList_Click to whichever list the constructor stored. With
  ''' Nothing, no click ever arrives and every recent-file update below is skipped.
  ''' </summary>
  Private WithEvents _RecentFileList As IRecentFileList = Nothing
  Private _FileName As String = String.Empty
  Private _LoadSaveObj As ILoadSave

  Public Property FileName() As String
    Get
      Return _FileName
    End Get
    Set(ByVal value As String)
      _FileName = value
    End Set
  End Property

  Private _Filter As String = String.Format("{0} (*.*)|*.*", My.Resources.AllFiles)
  ''' <summary>
  ''' Filter Property that may be used for a File Open/Save dialog.<br/>
  ''' Default Filter = All Files (*.*)|*.*
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property Filter() As String
    Get
      Return _Filter
    End Get
    Set(ByVal value As String)
      _Filter = value
    End Set
  End Property

  Private _MessageText As String = My.Resources.SaveChanges
  Private _CaptionText As String = My.Resources.Save
  ''' <summary>
  ''' Text of the question if the File shall be saved if it the data are changed and a save operation will be done.<br/>
  ''' Default="Save changes ?"
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property MessageText() As String
    Get
      Return _MessageText
    End Get
    Set(ByVal value As String)
      _MessageText = value
    End Set
  End Property

  ''' <summary>
  ''' Caption of the question if the File shall be saved if it the data are changed and a save operation will be done.<br/>
  ''' Default="Save"
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property CaptionText() As String
    Get
      Return _CaptionText
    End Get
    Set(ByVal value As String)
      _CaptionText = value
    End Set
  End Property


  Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal recentFileList As IRecentFileList)
    _LoadSaveObj = LoadSaveObj
    _RecentFileList = recentFileList
  End Sub

  Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal RFLMnuItem As ToolStripMenuItem, ByVal RFLInsertmnuItem As ToolStripMenuItem)
    ' Without an explicit maximum, the recent list keeps 10 files.
    Me.New(LoadSaveObj, RFLMnuItem, RFLInsertmnuItem, 10)
  End Sub


  Public Sub New(ByVal LoadSaveObj As ILoadSave, ByVal RFLMnuItem As ToolStripMenuItem, ByVal RFLInsertmnuItem As ToolStripMenuItem, ByVal RFLMaxFiles As Byte)
    _LoadSaveObj = LoadSaveObj
    ' A recent list is built only when both menu items are given; otherwise this instance works
    ' without one.
    If Not RFLMnuItem Is Nothing And Not RFLInsertmnuItem Is Nothing Then
      _RecentFileList = New RecentFile_List(RFLMnuItem, RFLInsertmnuItem, RFLMaxFiles, "Recent_File_List")
    Else
      _RecentFileList = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Question if there exists a New/Load/Quit on existing data and if the actually data shall be saved.
  ''' </summary>
  ''' <returns>
  ''' True: Function can be executed e.g. LoadFile, NewFile<br/>
  ''' False: Function must be canceled.
  ''' </returns>
  ''' <remarks></remarks>
  Public Function SecurityQuestion() As Boolean
    If _LoadSaveObj.DataChanged() Then
      Select Case MessageBox.Show(_MessageText, _CaptionText, _
                                  MessageBoxButtons.YesNoCancel, _
                                  MessageBoxIcon.Question, _
                                  MessageBoxDefaultButton.Button1)
        ' Yes returns the result of Save, so cancelling the SaveAs dialog also cancels the
        ' pending New, Load or Quit.
        Case DialogResult.Yes : Return Save()
        Case DialogResult.No : Return True
        Case DialogResult.Cancel : Return False
      End Select
    Else
      Return True
    End If
  End Function

  Public Function Load(ByVal FileName As String) As Boolean
    If SecurityQuestion() Then
      Dim OldFileName As String = _FileName
      Try
        ' The name is stored before LoadFile runs, which reads it, and is put back if loading
        ' fails, so a later Save does not write over that file. Only FileNotFoundException is
        ' handled here; other exceptions reach the caller.
        _FileName = FileName
        _LoadSaveObj.LoadFile()
        If Not _RecentFileList Is Nothing Then
          _RecentFileList.Add(_FileName)
        End If
        Return True
      Catch ex As FileNotFoundException
        _FileName = OldFileName
        MessageBox.Show(ex.Message, Application.ProductName, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      Catch
        _FileName = OldFileName
        Throw
      End Try
    Else
      Return False
    End If
  End Function

  Public Function Load() As Boolean
    If SecurityQuestion() Then
      Dim dlg As New OpenFileDialog
      dlg.Filter = _Filter
      If dlg.ShowDialog() = DialogResult.OK Then

        Dim OldFileName As String = _FileName
        Try
          _FileName = dlg.FileName
          _LoadSaveObj.LoadFile()
          If Not _RecentFileList Is Nothing Then
            _RecentFileList.Add(_FileName)
          End If
          Return True
        Catch ex As FileNotFoundException
          _FileName = OldFileName
          MessageBox.Show(ex.Message, Application.ProductName, _
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
          Return False
        Catch
          _FileName = OldFileName
          Throw
        End Try
      Else
        Return False
      End If
    Else
      Return False
    End If
  End Function

  Public Function Save() As Boolean
    ' An empty name means the data were never saved under a name, so the user is asked for one
    ' first.
    If _FileName = "" Then
      Return SaveAs()
    Else
      _LoadSaveObj.SaveFile()
      If Not _RecentFileList Is Nothing Then
        _RecentFileList.Add(_FileName)
      End If
      Return True
    End If
  End Function

  Public Function SaveAs() As Boolean
    Dim dlg As New SaveFileDialog
    dlg.Filter = _Filter
    If dlg.ShowDialog() = DialogResult.OK Then
      ' The chosen name is stored before SaveFile runs.
      _FileName = dlg.FileName
      _LoadSaveObj.SaveFile()
      If Not _RecentFileList Is Nothing Then
        _RecentFileList.Add(_FileName)
      End If
      Return True
    End If
    ' Cancelling the dialog leaves FileName unchanged and SaveFile is not called.
    Return False
  End Function

  ''' <summary>
  ''' Persists the recent list; does nothing when no list was built.
  ''' </summary>
  Public Sub SaveSettings()
    If Not _RecentFileList Is Nothing Then
      _RecentFileList.Save()
    End If
  End Sub

  ''' <summary>
  ''' Eventhandler for Recent File List
  ''' </summary>
  ''' <param name="FileName"></param>
  ''' <remarks></remarks>
  Private Sub _RecentFileList_Click(ByVal FileName As String) Handles _RecentFileList.Click
    Try
      ' The FileInfo is built only to check the path. It throws ArgumentException for illegal
      ' path characters before Load asks about unsaved data.
      Dim fi As New FileInfo(FileName)
      Load(FileName)
    Catch ex As ArgumentException
      MessageBox.Show("The selected filename contains illegal characters." & vbCrLf & _
                      "This file can not be loaded.", _
                      Application.ProductName, _
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
    Catch ex As Exception
      ' Catches anything else Load lets through, such as errors from LoadFile other than a
      ' missing file.
      MessageBox.Show(ex.Message, _
                      Application.ProductName, _
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

End Class
