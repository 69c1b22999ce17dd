' Renders a two-level navigation menu as plain HTML links to default.aspx, with the page ID in the
' query string. The control holds a collection of top-level items, and each item can hold its own
' sub-items and a reference back to its parent. Render writes the top items with their direct
' sub-items nested in an inner block. CSS class names and spacing settings live in view state,
' while the item collection is held in an ordinary field.
Imports System.Collections.Generic
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections

Namespace UI.WebControls.UserMenuControl
Public Class TORDALORUserTabCtrl
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Kept in a field rather than in view state, so the items are not restored after a postback
    ''' and must be added again on every request that renders the menu.
    ''' </summary>
    Protected m_arrItems As New TORDALORUserTabItemCollection
    '	Construction
    Public Sub New()
    End Sub

    Public Property Items() As TORDALORUserTabItemCollection
        Get
            Return m_arrItems
        End Get
        Set(ByVal value As TORDALORUserTabItemCollection)
            m_arrItems = value
        End Set
    End Property

    Public Property MainMenuCss As String
        Get
            Return CStr(ViewState("MainMenuCss"))
        End Get
        Set(value As String)
            ViewState("MainMenuCss") = value
        End Set
    End Property

    Public Property SubMenuCss As String
        Get
            Return CStr(ViewState("SubMenuCss"))
        End Get
        Set(value As String)
            ViewState("SubMenuCss") = value
        End Set
    End Property

    Public Property Padding As Unit
        Get
            Dim _padding = ViewState("Padding")
            If _padding Is Nothing Then
                ' Returning Nothing for the Unit structure yields its default, an empty Unit, when
                ' no value was stored.
                Return Nothing
            End If
            Return CType(_padding, Unit)
        End Get
        Set(value As Unit)
            ViewState("Padding") = value
        End Set
    End Property
    Public Property Spacing As Unit
        Get
            Dim _spacing = ViewState("Spacing")
            If _spacing Is Nothing Then
                Return Nothing
            End If
            Return CType(_spacing, Unit)
        End Get
        Set(value As Unit)
            ViewState("Spacing") = value
        End Set
    End Property

    '	Render - Name says it all
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        ' Writes all the markup itself without calling the base, so no outer WebControl tag or
        ' attributes such as CssClass are emitted. Only the direct sub-items of each top item are
        ' output. For example, Home (pid 3) with sub-item News (pid 7) gives a main div holding a
        ' link to default.aspx?pid=3, then a sub div with a link to pid 7.
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("<div class=" & MainMenuCss & ">")
        Dim objItem1 As TORDALORUserTabItem
        Dim objItem2 As TORDALORUserTabItem

        For Each objItem1 In m_arrItems
            sb.Append("<a href='default.aspx?pid=" & objItem1.PageID & "'>" & objItem1.Title & "</a>")
            ' The inner block is written only when the item has sub-items, so an item without them
            ' produces just its link.
            If objItem1.Items.Count > 0 Then
                sb.Append("<div class=" & SubMenuCss & ">")

                For Each objItem2 In objItem1.Items
                    sb.Append("<a href='default.aspx?pid=" & objItem2.PageID & "'>" & objItem2.Title & "</a>")
                Next
                sb.Append("</div>")
            End If
        Next

        sb.Append("</div>")
        writer.Write(sb)
    End Sub

End Class

''' <summary>
''' A menu entry holding a title, a page ID, a parent and its own sub-items; AddSubItem links each
''' new child back to this item as its parent.
''' </summary>
Public Class TORDALORUserTabItem
    Private m_strTitle As String
    Private m_nPageID As Integer
    Private m_objParent As TORDALORUserTabItem
    Private m_arrItems As New TORDALORUserTabItemCollection

    Public Sub New(ByVal strTitle As String, ByVal nPageID As Integer, ByVal parent As TORDALORUserTabItem)
        m_strTitle = strTitle
        m_nPageID = nPageID
        m_objParent = parent
    End Sub

    Public Property Title() As String
        Get
            Title = m_strTitle
        End Get
        Set(ByVal Value As String)
            m_strTitle = Value
        End Set
    End Property

    Public Property PageID() As Integer
        Get
            PageID = m_nPageID
        End Get
        Set(ByVal Value As Integer)
            m_nPageID = Value
        End Set
    End Property

    Public Property ParentItem() As TORDALORUserTabItem
        Get
            ParentItem = m_objParent
        End Get
        Set(ByVal Value As TORDALORUserTabItem)
            m_objParent = Value
        End Set
    End Property

    Public Property Items() As TORDALORUserTabItemCollection
        Get
            Return m_arrItems
        End Get
        Set(ByVal value As TORDALORUserTabItemCollection)
            m_arrItems = value
        End Set
    End Property


    Public Sub AddSubItem(ByVal strTitle As String, ByVal nPageID As Integer)
        Dim objItem As TORDALORUserTabItem
        objItem = New TORDALORUserTabItem(strTitle, nPageID, Me)
        m_arrItems.Add(objItem)
    End Sub

End Class

''' <summary>
''' Typed wrapper over CollectionBase. Its validation rejects Nothing with ArgumentNullException,
''' and removing an item that is not in the list throws ArgumentException.
''' </summary>
Public Class TORDALORUserTabItemCollection
    Inherits CollectionBase
    Public Sub New()
    End Sub

    Default Public Property Item(ByVal index As Integer) As TORDALORUserTabItem
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' underlying list.
            Return CType(List(index), TORDALORUserTabItem)
        End Get
        Set(ByVal value As TORDALORUserTabItem)
            List(index) = value
        End Set
    End Property


    Public Function Add(ByVal value As TORDALORUserTabItem) As Integer
        ' Returns the zero-based position where the item was placed.
        Return (List.Add(value))
    End Function

    Public Function IndexOf(ByVal value As TORDALORUserTabItem) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As TORDALORUserTabItem)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As TORDALORUserTabItem)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As TORDALORUserTabItem) As Boolean
        Return (List.Contains(value))
    End Function

End Class
End Namespace
