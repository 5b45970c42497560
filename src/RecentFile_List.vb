''' <summary>
''' Keeps a most-recent-first list of up to nine file paths as menu items and persists it through
''' Setting. The constructor inserts a separator and nine items into a menu and fills them from the
''' stored section. Add moves a path to the top and shifts the others down, and clicking an item
''' raises Click with its path. Save only updates the settings document, which reaches disk when
''' Setting.Save runs. Setting.Load must run before construction for stored entries to appear.
''' </summary>
Public Class RecentFile_List
    Implements IRecentFileList

    Public Event Click(ByVal FileName As String) Implements IRecentFileList.Click

    Private m_MaxCount As Byte
    Public Property MaxCount As Byte Implements IRecentFileList.MaxCount
        Get
            Return m_MaxCount
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Slot 0 is unused in m_FileList and holds the separator in m_mnuItemFileList. Slots 1 to 9
    ''' pair a path with its menu item.
    ''' </summary>
    Private m_FileList() As String = New String(9) {}
    Private m_mnuItemFileList() As ToolStripItem = New ToolStripItem(9) {}
    ''' <summary>
    ''' Number of file entries in use, never more than m_MaxCount.
    ''' </summary>
    Private m_Count As Integer

    Public Overloads ReadOnly Property MnuItem(ByVal Index As Byte) As ToolStripMenuItem Implements IRecentFileList.MnuItem
        Get
            Return m_mnuItemFileList(Index)
        End Get
    End Property

    Dim m_Recent_File_List As String

    Public Sub New(ByRef MnuItem As ToolStripMenuItem, ByRef InsertmnuItem As ToolStripMenuItem,
                   Optional MaxFiles As Byte = 9,
                   Optional ByVal Recent_File_List As String = "Recent_File_List")
        ' If InsertmnuItem is not in the menu, IndexOf gives −1, so the list is inserted at the
        ' top.
        Me.New(MnuItem,
               MnuItem.DropDownItems.IndexOf(InsertmnuItem) + 1,
               MaxFiles,
               Recent_File_List)
    End Sub

    Public Sub New(ByRef MnuItem As ToolStripMenuItem, ByVal InsertItemIndex As Integer,
                   Optional MaxFiles As Byte = 9,
                   Optional ByVal Recent_File_List As String = "Recent_File_List")
        m_Recent_File_List = Recent_File_List
        m_MaxCount = MaxFiles

        ' Nine is the most the fixed arrays can hold.
        If m_MaxCount > 9 Then m_MaxCount = 9

        m_mnuItemFileList(0) = New ToolStripSeparator
        MnuItem.DropDownItems.Insert(InsertItemIndex, m_mnuItemFileList(0))


        ' All nine items are created whatever MaxFiles is. Load hides them all, and Add shows only
        ' the ones in use.
        For i As Integer = 1 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i) = New ToolStripMenuItem(i.ToString & " File", Nothing, AddressOf m_mnuItemFileList_Click)
            MnuItem.DropDownItems.Insert(InsertItemIndex + i, m_mnuItemFileList(i))
        Next i

        Me.Load()
    End Sub

    Private Sub m_mnuItemFileList_Click(sender As Object, e As EventArgs)
        Try
            For i As Integer = 1 To m_mnuItemFileList.GetUpperBound(0)
                ' Items are matched by reference, so the click maps to the path in the same slot.
                If m_mnuItemFileList(i) Is sender Then
                    RaiseEvent Click(m_FileList(i))
                    Exit For
                End If

            Next i
        Catch ex As Exception
            MessageBox.Show("Could not load the requested file", "",
                         MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Load()
        Dim sLine As String

        m_Count = 0
        For i As Integer = 0 To m_mnuItemFileList.GetUpperBound(0)
            m_mnuItemFileList(i).Visible = False
        Next i

        ' Entries are read from the oldest key down to File_1, and each Add puts its path on top.
        ' For example, with File_1=a and File_2=b, the calls go Add(b) then Add(a), giving a, b.
        For i As Integer = Me.m_MaxCount To 1 Step -1
            sLine = Setting.GetValue(m_Recent_File_List, "File_" & i, "")
            If sLine <> "" Then
                Me.Add(sLine)
            End If
        Next i
    End Sub

    Public Sub Add(ByVal FileName As String) Implements IRecentFileList.Add
        Dim idx, k As Integer

        If FileName <> "" Then
            'Check if the new file is in the list
            idx = 0
            For k = 1 To Me.m_MaxCount
                If m_FileList(k) <> "" Then
                    ' The comparison ignores case, so C:\A.txt and c:\a.txt count as one file.
                    If FileName.ToUpper = m_FileList(k).ToUpper Then idx = k
                End If
            Next k

            If idx = 0 Then
                'The file name is not in the list
                'A new entry will be added.
                'Do we have already two entrys ?
                If m_Count = 0 And m_MaxCount > 0 Then
                    m_mnuItemFileList(0).Visible = True
                    m_mnuItemFileList(1).Visible = True
                End If
                ' When the list is full, the count stays the same and the last path is pushed out.
                ' Example with MaxCount 3 and a, b, c: Add(d) copies b into 3 and a into 2, then d
                ' goes into 1, giving d, a, b.
                If m_Count < m_MaxCount Then m_Count += 1
                'Increment the recent files
                For k = m_Count To 2 Step -1
                    m_FileList(k) = m_FileList(k - 1)
                    m_mnuItemFileList(k).Text = "&" & k & " " & MaxDirLen(m_FileList(k), 50)
                    m_mnuItemFileList(k).Visible = True
                Next k
            Else
                'The file name is in the list
                'The file name will become the first entry
                'Increment the recent files only for those above the First entry
                For k = idx To 2 Step -1
                    ' Only the entries above the found one move. Example with a, b, c: Add(c)
                    ' gives idx 3, shifts b into 3 and a into 2, then c goes into 1, giving c, a,
                    ' b.
                    m_FileList(k) = m_FileList(k - 1)
                    m_mnuItemFileList(k).Text = "&" & k & " " & MaxDirLen(m_FileList(k), 50)
                Next k
            End If
            'the new file is the first entry.
            If Me.m_MaxCount > 0 Then
                ' With MaxCount 0 nothing is stored and no item becomes visible.
                m_FileList(1) = FileName
                m_mnuItemFileList(1).Text = "&" & 1 & " " & MaxDirLen(m_FileList(1), 50)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps the first path part and the file name, then puts directories back from the end while
    ''' they fit. Example with MaxSize 20: C:\Users\name\Documents\report.txt becomes
    ''' "C:\...\report.txt" (17 characters), because adding Documents would make 27.
    ''' </summary>
    Private Function MaxDirLen(ByVal Pfad As String, ByVal MaxSize As Byte) As String
        ' ****************************************************************************
        ' ** Verkuerzt z.B. eine zu lange Pfadan angabe fuer das Menue durch
        ' ** gezieltes Streichen von Pfadbestandteilen.
        ' ** Werden dabei die Zeilen Begrenzung MaxSize nicht erreicht, so
        ' ** wird der Mittlere Teil durch DrittePunkte ersetzt
        ' **
        ' ** Liefert in @param <code>String</code>:
        ' **  $        Der gekuerzte Pfad
        ' ***************************************************************************
        Dim sResult As String = Pfad
        If Pfad.Length > MaxSize Then
            Dim n, posDots As Integer
            Dim sParts() As String = Pfad.Split(New Char() {"\"c})
            sResult = sParts(0) & "\...\"
            posDots = sResult.Length
            sResult &= sParts(sParts.GetUpperBound(0))
            For n = sParts.GetUpperBound(0) - 1 To 1 Step -1
                If (sResult.Length + sParts(n).Length + 1) > MaxSize Then
                    Exit For
                End If
                sResult = sResult.Insert(posDots, sParts(n) & "\")
            Next n
            If sResult.Length > MaxSize Then
                ' If the kept parts alone are still too long, the result is cut to exactly MaxSize
                ' characters, ending in three dots.
                sResult = sResult.Substring(0, MaxSize - 3) & "..."
            End If
        End If

        Return sResult

    End Function

    Public Sub Save() Implements IRecentFileList.Save
        ' Each key File_1 to File_MaxCount is written, in list order, so the next Load restores
        ' the same order.
        For i As Byte = 1 To Me.m_MaxCount
            Setting.SetValue(m_Recent_File_List, "File_" & i, m_FileList(i))
        Next i
    End Sub


End Class
