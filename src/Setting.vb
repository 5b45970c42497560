' Stores string settings per Windows user in one XML file, through shared members only. Load must
' run first: it picks the file, reads it or starts an empty DOCUMENT root, and finds or adds the
' user's element. Every other member starts from that element; while it is unset, reads return
' their default and writes do nothing. Backslash-separated section paths map to nested elements. A
' key holds either one Value attribute or, for the valueKey overloads, a group of same-named
' elements with Key and Value attributes. Changes stay in memory until Save writes the file.
Imports System.IO
Imports System.Security.Principal
Imports System.Xml

Public Class Setting
    Private Shared m_FileName As String
    Private Shared m_UserName As String

    ''' <summary>
    ''' The one document and user element are shared by all callers, so a second Load replaces what
    ''' every caller sees.
    ''' </summary>
    Private Shared m_XMLDoc As New XmlDocument
    Private Shared m_XmlNodeUSER As XmlNode = Nothing

    Public Shared Sub Load(Optional ByVal FileName As String = "",
                           Optional ByVal UserName As String = "")
        If FileName = "" Then
            Try
                Dim fi As New FileInfo(Application.ExecutablePath)

                m_FileName = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim

                If Not m_FileName(m_FileName.Length - 1) = "\"c Then
                    m_FileName &= "\"
                End If

                ' For an executable Tool.exe the path becomes
                ' <LocalApplicationData>\Tool\Tool.cfg, and the folder is created if missing.
                m_FileName &= String.Format("{0}\", fi.Name.Replace(fi.Extension, ""))
                If Not Directory.Exists(m_FileName) Then
                    Directory.CreateDirectory(m_FileName)
                End If

                m_FileName &= String.Format("{0}.cfg", fi.Name.Replace(fi.Extension, ""))
            Catch ex As Exception
                MessageBox.Show("Can't write configuration file", "Dalnono", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            m_FileName = FileName
            Dim fi As New FileInfo(m_FileName)
            If Not Directory.Exists(fi.DirectoryName) Then Directory.CreateDirectory(fi.DirectoryName)
        End If

        If UserName = "" Then
            m_UserName = WindowsIdentity.GetCurrent.Name
            m_UserName = m_UserName.Substring(m_UserName.IndexOf("\") + 1)
            m_UserName = m_UserName.Replace("&", "")
        Else
            m_UserName = UserName
        End If
        ' The user element's name must be a valid XML name, so a space or a leading digit is
        ' escaped (John Smith becomes John_x0020_Smith); valid names stay as they are.
        m_UserName = XmlConvert.EncodeLocalName(m_UserName)

        ' With no resolver, loading does not fetch external DTDs or entities.
        m_XMLDoc.XmlResolver = Nothing
        Try
            m_XMLDoc.Load(m_FileName)
        Catch
            ' A missing or unreadable file starts an empty document instead. The single quotes are
            ' swapped for double quotes before parsing.
            Dim sXml As String = "<?xml version='1.0' encoding='ISO-8859-1'?><DOCUMENT ></DOCUMENT>"
            m_XMLDoc.LoadXml(sXml.Replace("'", """"))
        End Try

        m_XmlNodeUSER = m_XMLDoc.DocumentElement.SelectSingleNode(m_UserName)
        If m_XmlNodeUSER Is Nothing Then
            m_XmlNodeUSER = m_XMLDoc.DocumentElement.AppendChild(m_XMLDoc.CreateElement(m_UserName))
        End If

    End Sub

    Public Shared Sub SetValue(ByVal Section As String, ByVal [Key] As String, ByVal Value As String)
        If m_XmlNodeUSER Is Nothing Then Exit Sub

        ' Each part of "A\B" becomes one nested element. The parts and the key are used both as
        ' element names and as XPath steps, so they must be plain XML names; CreateElement throws
        ' on invalid ones.
        Dim Sections() As String = Section.Split(New Char() {"\"c})
        Dim XmlNodeSECTION, XmlNodeKey As XmlNode
        Dim attr As XmlAttribute
        Dim x As XmlElement
        Dim xn As XmlNode = m_XmlNodeUSER

        For k As Integer = 0 To Sections.GetUpperBound(0)
            ' Missing sections are created on the way down, so a write always has a parent.
            XmlNodeSECTION = xn.SelectSingleNode(Sections(k))
            If XmlNodeSECTION Is Nothing Then
                x = m_XMLDoc.CreateElement(Sections(k))
                xn = xn.AppendChild(x)
            Else
                xn = XmlNodeSECTION
            End If
        Next

        XmlNodeKey = xn.SelectSingleNode([Key])
        If XmlNodeKey Is Nothing Then
            x = m_XMLDoc.CreateElement([Key])
            ' A new key element gets a Value attribute, which is the form the single-value
            ' GetValue reads.
            x = xn.AppendChild(x)
            ' Create a new attribute.
            x.SetAttribute("Value", Value)
        Else
            attr = XmlNodeKey.Attributes("Value")
            ' A key element made as a section has no Value yet.
            If attr Is Nothing Then attr = XmlNodeKey.Attributes.Append(m_XMLDoc.CreateAttribute("Value"))
            ' Set the value.
            attr.Value = Value
        End If

    End Sub

    Public Shared Sub SetValue(ByVal Section As String, ByVal [Key] As String, ByVal valueKey As String, ByVal value As String)
        Dim Values As Dictionary(Of String, String) = Setting.GetValues(Section, [Key])
        If Values Is Nothing Then Values = New Dictionary(Of String, String)

        ' Example: with the group {a:1, b:2}, setting b to 3 gives {a:1, b:3}. The whole group is
        ' then rewritten as two elements.
        If Values.ContainsKey(valueKey) Then Values.Item(valueKey) = value Else Values.Add(valueKey, value)
        Setting.SetValues(Section, [Key], Values)
    End Sub
    Private Shared Sub SetValues(ByVal Section As String, ByVal [Key] As String,
                                 ByVal [Values] As Dictionary(Of String, String))
        If m_XmlNodeUSER Is Nothing Then Exit Sub

        Dim Sections() As String = Section.Split(New Char() {"\"c})
        Dim xn As XmlNode
        Dim xnK As XmlNodeList
        Dim XmlNodeSECTION As XmlNode
        Dim x As XmlElement
        xn = m_XmlNodeUSER

        For k As Integer = 0 To Sections.GetUpperBound(0)
            XmlNodeSECTION = xn.SelectSingleNode(Sections(k))
            If XmlNodeSECTION Is Nothing Then
                x = m_XMLDoc.CreateElement(Sections(k))
                xn = xn.AppendChild(x)
            Else
                xn = XmlNodeSECTION
            End If
        Next

        xnK = xn.SelectNodes([Key])

        For i As Integer = 0 To xnK.Count - 1
            ' Every child with this name is removed, including a single-value element of the same
            ' name, so the last form written replaces the other.
            xn.RemoveChild(xnK(i))
        Next i

        For Each Item As KeyValuePair(Of String, String) In [Values]
            x = m_XMLDoc.CreateElement([Key])
            x = xn.AppendChild(x)
            x.SetAttribute("Key", Item.Key)
            x.SetAttribute("Value", Item.Value)
        Next
    End Sub

    Public Shared Function GetValue(ByVal Section As String, ByVal [Key] As String, ByVal DefaultValue As Object) As Object
        If m_XmlNodeUSER Is Nothing Then Return DefaultValue

        Dim Sections() As String = Section.Split(New Char() {"\"c})
        Dim xn, XmlNodeSECTION, xnO As XmlNode
        Dim attr As XmlAttribute

        xn = m_XmlNodeUSER

        For k As Integer = 0 To Sections.GetUpperBound(0)
            XmlNodeSECTION = xn.SelectSingleNode(Sections(k))
            If XmlNodeSECTION Is Nothing Then
                Return DefaultValue
            Else
                xn = XmlNodeSECTION
            End If
        Next

        xnO = xn.SelectSingleNode([Key])

        ' A group element carries both Key and Value attributes, so it fails this one-attribute
        ' test and the default is returned. With several same-named elements, only the first is
        ' checked.
        If xnO Is Nothing OrElse xnO.Attributes.Count <> 1 Then
            Return DefaultValue
        End If

        attr = xnO.Attributes("Value")
        Return attr.Value

    End Function

    Public Shared Function GetValue(Of T)(ByVal Section As String, ByVal [Key] As String, ByVal DefaultValue As Object) As T

        ' The stored value is a string and is converted with VB rules. For example, GetValue(Of
        ' Integer)("Window", "Left", 0) turns a stored "120" into 120.
        Return CType(GetValue(Section, [Key], DefaultValue), T)
    End Function

    Private Shared Function GetValues(ByVal Section As String, ByVal [Key] As String) As Dictionary(Of String, String)
        If m_XmlNodeUSER Is Nothing Then Return Nothing

        Dim Sections() As String = Section.Split(New Char() {"\"c})
        Dim xn, xnS As XmlNode
        Dim xnL As XmlNodeList

        xn = m_XmlNodeUSER

        For k As Integer = 0 To Sections.GetUpperBound(0)
            xnS = xn.SelectSingleNode(Sections(k))
            If xnS Is Nothing Then
                Return Nothing
            Else
                xn = xnS
            End If
        Next

        xnL = xn.SelectNodes([Key])
        GetValues = New Dictionary(Of String, String)

        For i As Integer = 0 To xnL.Count - 1
            ' A single-value element has no Key attribute, so it appears under the key "None".
            GetValues.Add(If(xnL(i).Attributes("Key") Is Nothing, "None", xnL(i).Attributes("Key").Value), xnL(i).Attributes("Value").Value)
        Next
    End Function

    Public Shared Function GetValue(ByVal Section As String, ByVal [Key] As String, ByVal valueKey As String, ByVal DefaultValue As Object) As Object
        Dim Values As Dictionary(Of String, String) = Setting.GetValues(Section, [Key])

        If Not (Values Is Nothing) AndAlso Values.ContainsKey(valueKey) Then Return Values.Item(valueKey)
        Return DefaultValue
    End Function

    Public Shared Function GetValue(Of T)(ByVal Section As String, ByVal [Key] As String, ByVal valueKey As String, ByVal DefaultValue As Object) As T
        Return CType(GetValue(Section, [Key], valueKey, DefaultValue), T)
    End Function

    Public Shared Sub Save()
        Try
            ' Any exception from writing is caught and dropped. The in-memory document stays as it
            ' was.
            m_XMLDoc.Save(m_FileName)
        Catch
        End Try
    End Sub

    Public Shared Sub Delete(ByVal Section As String, Optional ByVal [Key] As String = "")
        If m_XmlNodeUSER Is Nothing Then Exit Sub


        Dim Sections() As String = Section.Split(New Char() {"\"c})
        Dim xn, xnS, xnK As XmlNode

        xn = m_XmlNodeUSER

        For k As Integer = 0 To Sections.GetUpperBound(0)
            xnS = xn.SelectSingleNode(Sections(k))
            If xnS Is Nothing Then
                Exit Sub
            Else
                xn = xnS
            End If
        Next

        ' An empty Key removes the deepest section element itself, together with all its keys and
        ' subsections.
        If [Key] = "" Then
            xn.ParentNode.RemoveChild(xn)
        Else
            xnK = xn.SelectSingleNode([Key])
            If Not xnK Is Nothing Then
                xn.RemoveChild(xnK)
                xnK = Nothing
            End If
        End If

    End Sub

End Class
