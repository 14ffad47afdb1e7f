Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' Settings are XML elements under a Settings root. The element name is the section, the Key
''' attribute is the key and the Value attribute is the value. One section name may repeat, once per
''' key.
''' </summary>
Public Class IniReader

    Private m_sIniFile As String
    Private m_bLoaded As String
    Private m_xIniDoc As XmlDocument

    ' Initialise object to read a particular ini file
    Public Sub New(ByVal sFile As String)
        ' Save the filename and create an empty XML document
        m_sIniFile = sFile

        ' A missing file is first written with an empty Settings root, so Load always has a file
        ' to read. If that write fails, the document is left unloaded.
        If IO.File.Exists(m_sIniFile) = False Then
            If Create_IniFile() = False Then
                m_bLoaded = False
                Exit Sub
            End If
        End If

        m_xIniDoc = New XmlDocument
        ' Without a resolver, Load does not fetch external DTDs or entities that the file refers
        ' to.
        m_xIniDoc.XmlResolver = Nothing

        ' Attempt to load the document for reading
        m_xIniDoc.Load(m_sIniFile)
        m_bLoaded = True ' report success

    End Sub

    ' Called by the test procedure to determine whether the XmlDocument loaded
    Public Function isLoaded() As Boolean

        Return CBool(m_bLoaded)
    End Function

    ' Returns Location of IniFile
    Public Function GetLocation() As String

        Return m_sIniFile
    End Function

    ' Returns Directory part of IniFile
    Public Function GetDirectory()

        Return System.IO.Path.GetDirectoryName(m_sIniFile)
    End Function

    ' Called to close down the object
    Public Sub Close(ByVal bSave As Boolean)
        If bSave = True Then
            Update() 'Save on Close
        End If

        m_sIniFile = ""

    End Sub

    ' Gets the requested Value, allows default if not found
    Public Function GetKeyValue(ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        Dim xTestNode As XmlNode
        Dim sRetVal As String

        ' Select the node if it exists
        xTestNode = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=" & Chr(34) & sKey & Chr(34) & "]")

        ' Section and key are put into the XPath text as given. The section must therefore be a
        ' valid element name, and the key must not contain a double quote.
        If xTestNode Is Nothing = True Then
            ' Failed so use the default
            sRetVal = sDefault
        Else
            ' Exists so set the value
            sRetVal = xTestNode.Attributes("Value").Value
        End If
        Return sRetVal

    End Function

    ' Sets or adds a key/value within the specified section
    Public Sub SetKeyValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, Optional ByVal bSaveNow As Boolean = False)
        Dim xTestNode As XmlNode
        Dim xNode As XmlNode
        Dim xAttrib As XmlAttribute

        xTestNode = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=" & Chr(34) & sKey & Chr(34) & "]")

        If xTestNode Is Nothing = True Then
            ' does not exist, so create it
            xNode = m_xIniDoc.CreateElement(sSection)
            m_xIniDoc.DocumentElement.AppendChild(xNode)
            xAttrib = m_xIniDoc.CreateAttribute("Key")
            xAttrib.Value = sKey
            xNode.Attributes.Append(xAttrib)

        Else
            ' Exists so set pointer to it
            xNode = xTestNode
        End If

        ' Create the attribute and assign it the value given
        xAttrib = m_xIniDoc.CreateAttribute("Value")
        ' Appending a Value attribute to an element that already has one replaces the old
        ' attribute. Setting a key again therefore overwrites it instead of duplicating it.
        xAttrib.Value = sValue

        'Add it to the node
        xNode.Attributes.Append(xAttrib)

        ' Changes stay in memory until Update runs, either here or through Close.
        If bSaveNow Then
            Update()
        End If

    End Sub

    ' Gets the names of all sections in the document, even those that contains no keys
    Public Function GetSections(Optional ByVal sFile As String = "") As String()
        Dim sSection As String()
        Dim i As Integer
        Dim sSections As String
        Dim xNod As XmlNode

        ReDim sSection(0)

        sSections = ""

        For Each xNod In m_xIniDoc.DocumentElement.ChildNodes

            ' Names are kept between pipe marks in sSections, so each section appears once, in
            ' document order.
            If sSections.IndexOf("|" & xNod.Name & "|") = -1 Then
                sSections &= "|" & xNod.Name & "|"
                ' Add it to the array
                sSection(sSection.GetUpperBound(0)) = xNod.Name
                ' The array always keeps one spare slot at the end. It is trimmed before
                ' returning, and Nothing comes back when no section exists.
                ReDim Preserve sSection(sSection.GetUpperBound(0) + 1)
            End If
        Next

        If sSection.GetUpperBound(0) = 0 Then
            ' No Sections at all
            Return Nothing
        End If

        ' Set the bounds to one less than we currently have
        ReDim Preserve sSection(sSection.GetUpperBound(0) - 1)
        Return sSection

    End Function

    ' Gets all KeyNames witin the specified section
    Public Function GetKeys(ByVal sSection As String) As String()
        Dim sKeys() As String
        Dim xNodeLoop As XmlNode
        Dim xNodeList As XmlNodeList

        ReDim sKeys(0)
        xNodeList = m_xIniDoc.SelectNodes("/Settings/" & sSection)
        If xNodeList Is Nothing = True Then
            Return Nothing
        End If
        For Each xNodeLoop In xNodeList
            ' Every element of the section must carry a Key attribute, or this line throws.
            sKeys(sKeys.GetUpperBound(0)) = xNodeLoop.Attributes("Key").Value
            ReDim Preserve sKeys(sKeys.GetUpperBound(0) + 1)
        Next

        ReDim Preserve sKeys(sKeys.GetUpperBound(0) - 1)
        Return sKeys
    End Function

    ' Deletes the specified section and all contained keys
    Public Sub DeleteSection(ByVal sSection As String, Optional ByVal bSaveNow As Boolean = False)
        Dim xNodeLoop As XmlNode
        Dim xNodeList As XmlNodeList

        xNodeList = m_xIniDoc.SelectNodes("/Settings/" & sSection)

        If xNodeList Is Nothing = False Then

            ' A copy of the selection: removing a node ends the enumeration of a live one.
            For Each xNodeLoop In xNodeList.Cast(Of XmlNode).ToArray()
                m_xIniDoc.DocumentElement.RemoveChild(xNodeLoop)
            Next
        End If
        If bSaveNow Then
            Update()
        End If
    End Sub

    ' Deletes the specified key
    Public Sub DeleteKey(ByVal sSection As String, ByVal sKey As String, Optional ByVal bSaveNow As Boolean = False)
        Dim xTestNode As XmlNode

        ' Select the userNode if it exists
        xTestNode = m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=" & Chr(34) & sKey & Chr(34) & "]")
        If xTestNode Is Nothing = False Then
            ' Delete it
            m_xIniDoc.DocumentElement.RemoveChild(xTestNode)
        End If
        If bSaveNow Then
            Update()
        End If
    End Sub

    ' Determines whether the specified key exists
    Public Function KeyExists(ByVal sSection As String, ByVal sKey As String) As Boolean
        ' Try and get the node
        Return (IsNothing(m_xIniDoc.SelectSingleNode("/Settings/" & sSection & "[@Key=" & Chr(34) & sKey & Chr(34) & "]")) = False)
    End Function

    ' Determines whether the specified section exists
    Public Function SectionExists(ByVal sSection As String) As Boolean

        ' Try and get the section
        Return (IsNothing(m_xIniDoc.SelectSingleNode("/Settings/" & sSection)) = False)
    End Function

    ' Creates a new ini file with the root nodes
    Private Function Create_IniFile() As Boolean
        ' Create a new XML document with a root node
        m_xIniDoc = New XmlDocument
        Dim xNode As XmlNode
        Dim xHeader As XmlProcessingInstruction

        ' Create the header and root Elements
        xHeader = m_xIniDoc.CreateProcessingInstruction("xml", "version='1.0'")
        m_xIniDoc.AppendChild(xHeader)
        xNode = m_xIniDoc.CreateElement("Settings")
        m_xIniDoc.AppendChild(xNode)

        ' Writes the new document to disk
        Return Update()

    End Function

    ' Pushes changes made back to the disk
    Public Function Update() As Boolean

        ' Save errors are caught here, and callers see them only as a False result.
        Try
            m_xIniDoc.Save(m_sIniFile)
            Return True
        Catch ex As Exception

            Return False
        End Try

    End Function

End Class
