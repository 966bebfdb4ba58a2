' Wraps an XML repository document describing a repository, its games, their update notes, their
' patches and per-file versions. It is loaded from a path or URL and falls back to a built-in
' default when the file is absent. Every lookup goes through GetElementsByTagName, so an element
' is addressed by its position among all same-named elements in document order. getIndex turns an
' attribute match into that position, and getNode, getAttributeValue and setAttributeValue reuse
' it against the same list. The setters edit the in-memory document; changes reach disk only
' through save, and failures surface as SDException codes.
Imports System.Xml

Public Class Repository
	''' <summary>
	''' Error codes carried by SDException; 101 and 102 are also keys in SDMessage's table, for a
	''' missing and a broken local repository.
	''' </summary>
	Public Const CODE_NO_REPOSITORY As Integer = 101
	Public Const CODE_INVALID_REPOSITORY As Integer = 102

	''' <summary>
	''' Used when the repository file does not exist: a single game element with no file, patch or
	''' updateInfo children, so getFileVersion returns 0 for every path until setFileVersion adds
	''' file elements.
	''' </summary>
	Private Const DEFAULT_RIPOSITORY_XML As String = "<?xml version=""1.0"" encoding=""UTF-8""?><repository version=""1.0"" lastUpdate=""2010/08/15 00:00"" type=""local""><game identifier=""stardustMemories"" name=""Holy KnightsII-星屑の記憶-"" version=""0.9.00"" lastUpdate=""2009/12/12 00:00""/></repository>"

	Private Const ROOT_TAG_NAME As String = "repository"
	Private Const ROOT_ATTR_VERSION As String = "version"
	Private Const ROOT_ATTR_LAST_UPDATE As String = "lastUpdate"

	Private Const GAME_TAG_NAME As String = "game"
	Private Const GAME_ATTR_IDENTIFIER As String = "identifier"
	Private Const GAME_ATTR_NAME As String = "name"
	Private Const GAME_ATTR_VERSION As String = "version"
	Private Const GAME_ATTR_LAST_UPDATE As String = "lastUpdate"

	Private Const UPDATE_INFO_TAG_NAME As String = "updateInfo"
	Private Const UPDATE_INFO_ATTR_VERSION As String = "version"
	Private Const FILE_TAG_NAME As String = "file"
	Private Const FILE_ATTR_ACTION As String = "action"
	Private Const FILE_ATTR_VERSION As String = "version"
	Private Const FILE_ATTR_PATH As String = "path"
	Private Const HEADER_TAG_NAME As String = "header"
	Private Const CONTENT_TAG_NAME As String = "content"
	Private Const CONTENT_ATTR_TYPE As String = "type"
	''' <summary>
	''' Content type values are matched exactly and case-sensitively; a content element with any
	''' other type contributes nothing.
	''' </summary>
	Private Const TYPE_DEBBUG As String = "debugg"
	Private Const TYPE_CHANGE_ORDER As String = "change order"
	Private Const PATCH_TAG_NAME As String = "patch"
	Private Const PATCH_ATTR_VERSION As String = "version"
	Private Const PATCH_ATTR_URL As String = "url"
	Private Const PATCH_ATTR_NAME As String = "name"

	Private Const ACTION_CREATED As String = "created"
	Private Const ACTION_MODIFIED As String = "modified"
	Private Const ACTION_DELETED As String = "deleted"


    Private dataPath As String
    ''' <summary>
    ''' The one document all methods read and modify; edits stay here until save writes them out.
    ''' </summary>
    Private document As XmlDocument = New XmlDocument

    Public Sub New(ByVal dataPath As String)
        Me.dataPath = dataPath
        Try
            ' XmlDocument.Load accepts a file path or a URL, which is how a WebException can arise
            ' and be mapped to the server error code below.
            document.Load(dataPath)
        Catch e As IO.FileNotFoundException
			' Only a missing file falls back to the default content, and that fallback is not
			' written to disk here.
			Try
                document.LoadXml(DEFAULT_RIPOSITORY_XML)
			Catch ex As Exception
				Throw New SDException(CODE_INVALID_REPOSITORY)
			End Try
        Catch e As IO.PathTooLongException
            Throw New SDException(CODE_NO_REPOSITORY)
        Catch e As IO.DirectoryNotFoundException
            Throw New SDException(CODE_NO_REPOSITORY)
        Catch e As IO.IOException
            ' FileNotFoundException, PathTooLongException and DirectoryNotFoundException derive
            ' from IOException, so their clauses must stay above this one or it would take them.
            Throw New SDException(CODE_NO_REPOSITORY)
        Catch e As UnauthorizedAccessException
            Throw New SDException(CODE_NO_REPOSITORY)
        Catch e As NotSupportedException
            Throw New SDException(CODE_NO_REPOSITORY)
        Catch ex As Net.WebException
				Throw New SDException(Form1.CODE_SERVER_ERROR_RECEIVED, ex)
        Catch ex As Exception
            ' Anything else, such as malformed XML raising XmlException, is reported as a broken
            ' repository (102).
            Throw New SDException(CODE_INVALID_REPOSITORY)
        End Try
    End Sub

    Public Function getRepositoryVersion() As String
        ' Index 0 is the first repository element in document order, which is the root in the
        ' default layout.
        Return CType(getAttributeValue(ROOT_TAG_NAME, 0, ROOT_ATTR_VERSION), String)
    End Function

    Public Function getRepositoryLastUpdate() As String
        Return CType(getAttributeValue(ROOT_TAG_NAME, 0, ROOT_ATTR_LAST_UPDATE), String)
    End Function

    Public Function getGameVersion(ByVal gameIdentifier As String) As String
        ' getIndex throws code 102 for an unknown identifier, so these per-game getters either
        ' return the attribute or throw.
        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, gameIdentifier)
        Return CType(getAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_VERSION), String)
    End Function

    Public Function getGameIdentifier(ByVal index As Integer) As String
        ' index counts game elements from 0 in document order; valid values run from 0 to
        ' getGameInfoCount() - 1.
        Return CType(getAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_IDENTIFIER), String)
    End Function

    Public Function getGameTitle(ByVal gameIdentifier As String) As String
        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, gameIdentifier)
        Return CType(getAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_NAME), String)
    End Function

    Public Function getGameLastUpdate(ByVal gameIdentifier As String) As String
        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, gameIdentifier)
        Return CType(getAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_LAST_UPDATE), String)
    End Function

    Public Function getGameUpdateInfo(ByVal gameIdentifier As String) As String

        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, gameIdentifier)

        Dim gameNode As XmlNode = getNode(GAME_TAG_NAME, index)

        Dim updateInfoList As ArrayList = New ArrayList
        ' Only direct updateInfo children of the game are read; patch, file and other children are
        ' skipped by name.
        For Each updateInfoNode As XmlNode In gameNode.ChildNodes
            If updateInfoNode.Name = UPDATE_INFO_TAG_NAME Then
                Dim updateInfoAttributes As XmlAttributeCollection = updateInfoNode.Attributes
                Dim updateInfoVersion As String = Nothing
                For Each updateInfoAttribute As XmlAttribute In updateInfoAttributes
                    ' If version appears more than once the last occurrence wins; if absent it
                    ' stays Nothing and the check below rejects the entry.
                    If updateInfoAttribute.Name = UPDATE_INFO_ATTR_VERSION Then updateInfoVersion = updateInfoAttribute.Value
                Next

                Dim info As UpdateInfo = New UpdateInfo(updateInfoVersion)

                For Each contentNode As XmlNode In updateInfoNode.ChildNodes
                    If contentNode.Name = HEADER_TAG_NAME Then
                        ' Header and content text come from the first child node, so these
                        ' elements are expected to hold their text directly.
                        info.setHeader(contentNode.FirstChild.Value)
                    ElseIf contentNode.Name = CONTENT_TAG_NAME Then
                        Dim contentAttributes As XmlAttributeCollection = contentNode.Attributes
                        Dim contentType As String = Nothing
                        For Each contentAttribute As XmlAttribute In contentAttributes
                            ' The type attribute decides whether the text is filed as a bug fix or
                            ' a change request.
                            If contentAttribute.Name = CONTENT_ATTR_TYPE And contentAttribute.Value = TYPE_DEBBUG Then
                                info.addDebbugContentsList(contentNode.FirstChild.Value)
                            ElseIf contentAttribute.Name = CONTENT_ATTR_TYPE And contentAttribute.Value = TYPE_CHANGE_ORDER Then
                                info.addChangeRequestContentsList(contentNode.FirstChild.Value)
                            End If
                        Next
                    End If
                Next

                ' And binds tighter than Or, so an entry is rejected when it lacks a version or
                ' header, or when both item lists are empty; one nonempty list is enough.
                If info.getVersion() Is Nothing Or info.getHeader() Is Nothing Or info.getDebuggContents.Count = 0 And info.getChangeRequestContents.Count = 0 Then Throw New SDException(Form1.CODE_INVALID_SERVER_REPOSITORY)
                updateInfoList.Add(info)
            End If

        Next

        ' Versions are compared part by part as numbers.
        updateInfoList.Sort(New UpdateInfoComparer)

        ' Blocks are concatenated newest first; versions 0.9.1 and 0.10.0 put the 0.10.0 block
        ' first. Each block is the header, a bug-fix title, its items, a blank line, a
        ' specification-change title, its items and a blank line; a section with no items still
        ' prints its title.
        Dim gameUpdateInfo As String = ""
        For Each info As UpdateInfo In updateInfoList
            gameUpdateInfo += (info.getHeader + vbNewLine)
            gameUpdateInfo += "■バグ修正" + vbNewLine
            For Each content As Object In info.getDebuggContents
                gameUpdateInfo += (content + vbNewLine)
            Next
            gameUpdateInfo += vbNewLine

            gameUpdateInfo += "■仕様変更" + vbNewLine
            For Each content As Object In info.getChangeRequestContents
                gameUpdateInfo += (content + vbNewLine)
            Next
            gameUpdateInfo += vbNewLine
        Next

        Return gameUpdateInfo
    End Function

    Public Function getGameInfoCount() As Integer
        ' Counts game elements anywhere in the document, not only children of the root.
        Return getElementCount(GAME_TAG_NAME)
    End Function

    Public Function getPatchList(ByVal gameIdentifier As String) As ArrayList
        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, gameIdentifier)
        Dim gameNode As XmlNode = getNode(GAME_TAG_NAME, index)
        Dim patchList As ArrayList = New ArrayList
        ' Patches come back in document order; name is optional, but one patch without version or
        ' url aborts the whole list with the invalid server repository code.
        For Each patchInfoNode As XmlNode In gameNode.ChildNodes
            If patchInfoNode.Name = PATCH_TAG_NAME Then
                Dim attributes As XmlAttributeCollection = patchInfoNode.Attributes
                Dim patch As PatchInfo = New PatchInfo
                For Each attribute As XmlAttribute In attributes
                    If attribute.Name = PATCH_ATTR_VERSION Then
                        patch.setVersion(attribute.Value)
                    ElseIf attribute.Name = PATCH_ATTR_URL Then
                        patch.setUrl(attribute.Value)
                    ElseIf attribute.Name = PATCH_ATTR_NAME Then
                        patch.setName(attribute.Value)
                    End If
                Next

                If patch.getVersion() Is Nothing Or patch.getUrl() Is Nothing Then Throw New SDException(Form1.CODE_INVALID_SERVER_REPOSITORY)
                patchList.Add(patch)
            End If
        Next

        Return patchList
    End Function

    Public Function getFileVersion(ByVal path As String) As Double
        ' Passing False makes a path with no file element yield -1 instead of throwing.
        Dim index As Integer = getIndex(FILE_TAG_NAME, FILE_ATTR_PATH, path, False)

        Dim version As Double = 0
        If Not index = -1 Then
            ' The stored text is converted with CType, so a file element with a path but no
            ' version attribute throws code 102.
            version = CType(getAttributeValue(FILE_TAG_NAME, index, FILE_ATTR_VERSION), Double)
        End If

        Return version
    End Function

    Public Sub setFileVersion(ByVal path As String, ByVal version As Double)
        Dim index As Integer = getIndex(FILE_TAG_NAME, FILE_ATTR_PATH, path, False)

        If Not index = -1 Then
            setAttributeValue(FILE_TAG_NAME, index, FILE_ATTR_VERSION, CStr(version))
        Else
            ' A new path gets its file element appended under the first game element.
            Dim fileNode As XmlElement = document.CreateElement(FILE_TAG_NAME)
            fileNode.SetAttribute(FILE_ATTR_PATH, path)
            fileNode.SetAttribute(FILE_ATTR_VERSION, CStr(version))
            getNode(GAME_TAG_NAME, 0).AppendChild(fileNode)
        End If
    End Sub

    Public Sub setGameInfo(ByVal identifier As String, ByVal version As String, ByVal lastUpdate As String)
        ' Passing True makes an unknown identifier throw code 102; this method updates an existing
        ' game and never adds one.
        Dim index As Integer = getIndex(GAME_TAG_NAME, GAME_ATTR_IDENTIFIER, identifier, True)
        ' setAttributeValue overwrites only attributes already present, so a game lacking
        ' lastUpdate throws after its version has already been changed.
        setAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_VERSION, version)
        setAttributeValue(GAME_TAG_NAME, index, GAME_ATTR_LAST_UPDATE, lastUpdate)
    End Sub


    Private Function getElementCount(ByVal tagName As String) As Integer
        Return document.GetElementsByTagName(tagName).Count
    End Function

    Private Function getNode(ByVal tagName As String, ByVal index As Integer) As XmlNode
        Dim rootNodes As XmlNodeList = document.GetElementsByTagName(tagName)
        ' An index at or past the element count throws code 102, e.g. index 1 when only one game
        ' exists.
        If rootNodes Is Nothing Or rootNodes.Count <= index Then
            Throw New SDException(CODE_INVALID_REPOSITORY)
        End If
        Return rootNodes(index)
    End Function

    Private Function getIndex(ByVal tagName As String, ByVal attrName As String, ByVal attrValue As String) As Integer
        Return getIndex(tagName, attrName, attrValue, True)
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the first tagName element whose attrName attribute equals
    ''' attrValue exactly, in the same document-order list the node and attribute helpers query
    ''' again.
    ''' </summary>
    Private Function getIndex(ByVal tagName As String, ByVal attrName As String, ByVal attrValue As String, ByVal checkExist As Boolean) As Integer
        Dim rootNodes As XmlNodeList = document.GetElementsByTagName(tagName)
        If checkExist And rootNodes Is Nothing Then
            Throw New SDException(CODE_INVALID_REPOSITORY)
        End If
        Dim index As Integer = 0
        For Each rootNode As XmlNode In rootNodes
            Dim attributes As XmlAttributeCollection = rootNode.Attributes
            For Each attribute As XmlAttribute In attributes
                If attribute.Name = attrName And attribute.Value = attrValue Then
                    Return index
                End If
            Next
            ' The counter advances once per element, not per attribute, so it tracks the list
            ' position.
            index += 1
        Next

        ' When nothing matches: throw if the caller requires the element, otherwise return -1.
        If checkExist Then Throw New SDException(CODE_INVALID_REPOSITORY)
        Return -1
    End Function

    Private Function getElementValue(ByVal tagName As String, ByVal index As Integer)
        Dim node As XmlNode = getNode(tagName, index)
        ' Returns the text of the element's first child node.
        Return node.FirstChild.Value
    End Function

    Private Function getAttributeValue(ByVal tagName As String, ByVal index As Integer, ByVal attrName As String)
        Dim rootNodes As XmlNodeList = document.GetElementsByTagName(tagName)
        If rootNodes Is Nothing Then
            Throw New SDException(CODE_INVALID_REPOSITORY)
        End If
        Dim rootNode As XmlNode = rootNodes.Item(index)
        Dim attributes As XmlAttributeCollection = rootNode.Attributes
        ' Names are compared exactly and the first match is returned; a missing attribute throws
        ' code 102 rather than returning Nothing.
        For Each attribute As XmlAttribute In attributes
            If attribute.Name = attrName Then
                Return attribute.Value
            End If
        Next
        Throw New SDException(CODE_INVALID_REPOSITORY)
    End Function

    Private Sub setAttributeValue(ByVal tagName As String, ByVal index As Integer, ByVal attrName As String, ByVal attrValue As String)
        Dim rootNodes As XmlNodeList = document.GetElementsByTagName(tagName)
        If rootNodes Is Nothing Then
            Throw New SDException(CODE_INVALID_REPOSITORY)
        End If
        Dim rootNode As XmlNode = rootNodes.Item(index)
        Dim attributes As XmlAttributeCollection = rootNode.Attributes
        For Each attribute As XmlAttribute In attributes
            If attribute.Name = attrName Then
                attribute.Value = attrValue
                Return
            End If
        Next
        Throw New SDException(CODE_INVALID_REPOSITORY)
    End Sub

    Public Sub save(ByVal path As String)
        ' Writes the whole in-memory document, including edits from setFileVersion and
        ' setGameInfo, to the given path, which need not be the one it was loaded from.
        document.Save(path)
    End Sub
End Class
