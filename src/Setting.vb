' Keeps per-user settings in one XML file, held in shared fields. Load picks the file and the
' user's element; SetValue, GetValue and Delete walk or change the tree under that element; and
' Save writes the whole document back. Load must run first, because the other three start from the
' user node it sets and Save writes to the path it picks. Sections are backslash-separated paths
' of nested elements, and each key is an element whose Value attribute holds the text.
Imports System.IO
Imports System.Windows
Imports System.Security.Principal

Public Class Setting

    Private Shared m_XMLDoc As New System.Xml.XmlDocument
    Private Shared m_FileName As String
    Private Shared m_UserName As String
    Private Shared m_XmlNodeUSER As System.Xml.XmlNode

    Public Shared Sub Load(Optional ByVal FileName As String = "", Optional ByVal UserName As String = "")
        Dim FSystem As FileInfo
        ' With no file name, the path is LocalApplicationData\<exe name>\<exe name>.cfg. The
        ' extension is dropped from the executable's name, and the folder is created if missing.
        If FileName = "" Then
            Try
                FSystem = New FileInfo(Application.ExecutablePath)
                m_FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim()
                If m_FileName(m_FileName.Length - 1) <> "\" Then
                    m_FileName += "\"
                End If
                m_FileName += String.Format("{0}\", FSystem.Name.Replace(FSystem.Extension, ""))
                If Not Directory.Exists(m_FileName) Then Directory.CreateDirectory(m_FileName)
                m_FileName += String.Format("{0}.cfg", FSystem.Name.Replace(FSystem.Extension, ""))
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(String.Format("{0}: {1}", "Setting.Load", ex.Message))
            End Try
        Else
            m_FileName = FileName
            FSystem = New FileInfo(m_FileName)
            If Not Directory.Exists(FSystem.DirectoryName) Then
                Directory.CreateDirectory(FSystem.DirectoryName)
            End If
        End If
        If UserName = "" Then
            m_UserName = WindowsIdentity.GetCurrent().Name
            m_UserName = m_UserName.Substring(m_UserName.IndexOf("\") + 1)
            m_UserName = m_UserName.Replace("&", "")
        Else
            m_UserName = UserName
        End If
        ' The name becomes an element name, so a space or a leading digit is encoded.
        m_UserName = System.Xml.XmlConvert.EncodeLocalName(m_UserName)
        ' No external DTDs or entities are resolved while loading. Only a missing file starts
        ' an empty document; a file that can't be read goes on to the caller, so that Save does
        ' not overwrite it.
        m_XMLDoc.XmlResolver = Nothing
        Try
            m_XMLDoc.Load(m_FileName)
        Catch When Not File.Exists(m_FileName)
            ' The single quotes are turned into double quotes, giving an empty DOCUMENT root that
            ' the user element is then added to.
            Dim xmlDef As String = "<?xml version='1.0' encoding='ISO-8859-1'?><DOCUMENT ></DOCUMENT>"
            m_XMLDoc.LoadXml(xmlDef.Replace("'", """"))
        End Try
        m_XmlNodeUSER = m_XMLDoc.DocumentElement.SelectSingleNode(m_UserName)
        If m_XmlNodeUSER Is Nothing Then
            m_XmlNodeUSER = m_XMLDoc.DocumentElement.AppendChild(m_XMLDoc.CreateElement(m_UserName))
        End If
    End Sub
    ''' <summary>
    ''' Each backslash-separated part of Section is used both as an XPath for SelectSingleNode and
    ''' as an element name, so it must be a valid XML name. The first matching child is followed,
    ''' and missing levels are created. "Window\Main" with Key "Left" ends as Window, Main, then a
    ''' Left element with a Value attribute. Changes stay in memory until Save.
    ''' </summary>
    Public Shared Sub SetValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim Arr() As String = Section.Split("\"c)
        Dim node As System.Xml.XmlNode = m_XmlNodeUSER
        Dim tnode As System.Xml.XmlNode
        Dim NewNode As System.Xml.XmlElement

        For i As Integer = 0 To Arr.GetUpperBound(0)
            tnode = node.SelectSingleNode(Arr(i))
            If tnode Is Nothing Then
                NewNode = m_XMLDoc.CreateElement(Arr(i))
                node = node.AppendChild(NewNode)
            Else
                node = tnode
            End If
        Next
        tnode = node.SelectSingleNode(Key)
        If tnode Is Nothing Then
            NewNode = m_XMLDoc.CreateElement(Key)
            NewNode = node.AppendChild(NewNode)
            NewNode.SetAttribute("Value", Value)
        Else
            Dim attr As System.Xml.XmlAttribute = tnode.Attributes("Value")
            If attr Is Nothing Then attr = tnode.Attributes.Append(m_XMLDoc.CreateAttribute("Value"))
            attr.Value = Value
        End If
    End Sub
    ''' <summary>
    ''' Returns the stored text as a String, not converted to DefaultValue's type. DefaultValue
    ''' comes back when any section level or the key is missing, or the key holds no value.
    ''' </summary>
    Public Shared Function GetValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Object) As Object
        Dim Arr() As String = Section.Split("\"c)
        Dim node As System.Xml.XmlNode = m_XmlNodeUSER
        Dim tnode As System.Xml.XmlNode

        ' Walks the same path as SetValue but creates nothing.
        For i As Integer = 0 To Arr.GetUpperBound(0)
            tnode = node.SelectSingleNode(Arr(i))
            If tnode Is Nothing Then
                Return DefaultValue
            Else
                node = tnode
            End If
        Next
        tnode = node.SelectSingleNode(Key)
        If tnode Is Nothing Then
            Return DefaultValue
        Else
            Dim attr As System.Xml.XmlAttribute = tnode.Attributes("Value")
            If attr Is Nothing Then Return DefaultValue
            Return attr.Value
        End If
    End Function
    ''' <summary>
    ''' Any write error is swallowed, so a failed save leaves only the in-memory document holding
    ''' the changes.
    ''' </summary>
    Public Shared Sub Save()
        Try
            m_XMLDoc.Save(m_FileName)
        Catch
        End Try
    End Sub
    Public Shared Sub Delete(ByVal Section As String, Optional ByVal Key As String = "")
        Dim Arr() As String = Section.Split("\"c)
        Dim node As System.Xml.XmlNode = m_XmlNodeUSER
        Dim tnode As System.Xml.XmlNode
        For i As Integer = 0 To Arr.GetUpperBound(0)
            tnode = node.SelectSingleNode(Arr(i))
            If tnode Is Nothing Then
                Exit Sub
            Else
                node = tnode
            End If
        Next
        ' An empty Key removes the last section element together with every key and subsection
        ' under it. A missing section or key leaves the document unchanged.
        If Key = "" Then
            node.ParentNode.RemoveChild(node)
        Else
            tnode = node.SelectSingleNode(Key)
            If tnode Is Nothing = False Then
                node.RemoveChild(tnode)
                tnode = Nothing
            End If
        End If
    End Sub
End Class
