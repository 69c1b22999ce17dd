' Keeps a shared in-memory list of page templates read from an XML file and looks entries up by
' page ID or by name. Each lookup locks the shared list, reloads the whole file into it and scans
' for a match. If nothing matches, it falls back to a blank page template. The loader clears the
' list, then walks the document recursively, turning each node that has attributes into one entry.
Imports System
Imports System.Web
Imports System.Xml
Imports System.Xml.XPath
Imports System.Collections

Namespace UI.Template.XML

''' <summary>
''' Shared list of page templates, so all requests read and refill the same one, one request at a
''' time.
''' </summary>
Public Class ContentTemplate
    Public Const TemplateFile As String = "~/GlobalResources/TemplateModules.xml"
    Private Shared m_arrList As New ArrayList

    Public Shared Function GetTemplateByID(ByVal nID As Integer) As TemplateInfo
        Dim objTemplate As New TemplateInfo
        ' The lock is needed because each load clears and refills the shared list; without it, one
        ' request could scan while another rebuilds it.
        SyncLock m_arrList
            If LoadXMLTemplateFile() Then
                For Each objTemplate In m_arrList
                    If objTemplate.PageID = nID Then
                        Return objTemplate
                    End If
                Next
            End If
        End SyncLock
        ' Reached when loading fails or no ID matches; the result gets page ID 0, the name blank
        ' and the blank content module.
        objTemplate.PageID = 0
        objTemplate.PageName = "blank"
        objTemplate.ContentModule = "~/UI/PageModules/Common/blank.ascx"
        Return objTemplate
    End Function

    'do not delete
    Public Shared Function GetTemplateByName(ByVal strName As String) As TemplateInfo
        Dim objTemplate As New TemplateInfo
        SyncLock m_arrList
            If LoadXMLTemplateFile() Then
                For Each objTemplate In m_arrList
                    If objTemplate.PageName = strName Then
                        Return objTemplate
                    End If
                Next
            End If
        End SyncLock
        objTemplate.PageID = 0
        objTemplate.PageName = "blank"
        objTemplate.ContentModule = "~/UI/PageModules/Common/blank.ascx"
        Return objTemplate
    End Function

    Public Shared Function LoadXMLTemplateFile(ByVal strFile As String) As Boolean
        ' The list is cleared first, so a parse that fails partway leaves only the entries read
        ' before the failure.
        m_arrList.Clear()
        Dim doc As New XmlDocument()
        Try
            doc.Load(strFile)
            Dim nav As XPathNavigator = doc.CreateNavigator()
            nav.MoveToRoot()
            ' Both outcomes of this check return True; only an exception, such as a non-numeric id
            ' attribute, gives False.
            If GetXMLDocFragment(nav, 0) <> "" Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Shared Function LoadXMLTemplateFile() As Boolean
        Return LoadXMLTemplateFile(System.Web.HttpContext.Current.Server.MapPath(TemplateFile))
    End Function

    ''' <summary>
    ''' Handles the current node, then its children, then its following siblings, all through one
    ''' shared navigator. A node with attributes yields one entry from its id, name and page
    ''' attributes, and attributes it lacks keep their defaults. For example, id="4" name="news"
    ''' adds an entry with PageID 4 and PageName news.
    ''' </summary>
    Public Shared Function GetXMLDocFragment(ByVal objXPNav As XPathNavigator, ByVal intLevel As Integer) As String
        Dim strMsg As String = ""
        Dim objItem As New TemplateInfo
        If (objXPNav.HasAttributes) Then
            objXPNav.MoveToFirstAttribute()
            Do
                strMsg += "Name = " + objXPNav.Name + " - Value = " + objXPNav.Value & "<br/>"
                Select Case objXPNav.Name
                    Case "id"
                        objItem.PageID = CType(objXPNav.Value, Integer)
                    Case "name"
                        objItem.PageName = objXPNav.Value
                    Case "page"
                        objItem.ContentModule = objXPNav.Value
                End Select
            Loop While objXPNav.MoveToNextAttribute()
            m_arrList.Add(objItem)
            objXPNav.MoveToParent()
        End If
        If objXPNav.HasChildren Then
            objXPNav.MoveToFirstChild()
            Do
                strMsg += GetXMLDocFragment(objXPNav, intLevel + 1)
            Loop While objXPNav.MoveToNext()
            objXPNav.MoveToParent()
        End If
        ' Siblings are walked here, which leaves the navigator on the last one, so the caller's
        ' MoveToNext fails and no node is visited twice.
        Do While objXPNav.MoveToNext()
            strMsg += GetXMLDocFragment(objXPNav, intLevel)
        Loop
        Return strMsg
    End Function


End Class

Public Class TemplateInfo
    Private m_nPageID As Integer
    Private m_strPageName As String
    Private m_strContentModule As String

    Public Property PageID As Integer
        Get
            Return m_nPageID
        End Get
        Set(ByVal value As Integer)
            m_nPageID = value
        End Set
    End Property

    Public Property PageName As String
        Get
            Return m_strPageName
        End Get
        Set(ByVal value As String)
            m_strPageName = value
        End Set
    End Property

    Public Property ContentModule As String
        Get
            Return m_strContentModule
        End Get
        Set(ByVal value As String)
            m_strContentModule = value
        End Set
    End Property
End Class

End Namespace
