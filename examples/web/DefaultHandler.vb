Imports System.Web.SessionState
Imports TORDALOR.Web.Components
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.EventLogManagement
Imports TORDALOR.Web.Components.BU.UserManagement
Imports TORDALOR.Web.Components.DataAccess
Imports TORDALOR.Web.Components.UI.Template.XML
Imports TORDALOR.Web.Components.UI.WebControls.UserMenuControl

''' <summary>
''' default.aspx (mapped in web.config): the menu, the template for ?pid= and the group list;
''' ?export=serialno sends that user's jobs as CSV; a posted XML body is read back.
''' </summary>
Public Class DefaultHandler
    Implements IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Shared by all requests, so the configuration, trace log and event log are set up once per
    ''' application domain.
    ''' </summary>
    Private Shared blnConfigRead As Boolean = False
    Private Shared objLock As New Object

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' Reusable because the handler keeps no per-request fields, only the shared flag and
            ' lock.
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' The flag is tested inside the lock so that two concurrent first requests cannot both run
        ' the set-up.
        SyncLock objLock
            If Not blnConfigRead Then
                ' ConfigFileName ("\IBMISSVR.CFG") is appended to the folder as it stands.
                Dim strAppPath As String = context.Request.PhysicalApplicationPath.TrimEnd("/"c, "\"c)
                ReadConfigFile.ReadKeyValues(strAppPath)
                TraceLog.Initial(strAppPath)
                EventLogOperator.Initial()
                ' Set only after every set-up call returns, so if one throws, the next request
                ' tries again.
                blnConfigRead = True
            End If
        End SyncLock
        Dim strSessionID As String = context.Session.SessionID

        Dim strSerialNo As String = context.Request.QueryString("export")
        ' A missing "export" gives Nothing, which VB compares equal to "", so both cases fall
        ' through to the page.
        If strSerialNo <> "" Then
            Dim ds As DataSet = New SPSDB2Provider().GetJobInfoBySerialNoForCSV("", "", strSerialNo, New Integer() {0, 0, 0}, "1"c, "A"c, "", strSessionID)
            ' ExportToCSV closes the response when it has written rows; with none it writes nothing.
            If Not New ExportCSV().ExportToCSV(ds, True, strSerialNo & ".csv", strSessionID) Then
                context.Response.Write("No jobs for " & HttpUtility.HtmlEncode(strSerialNo) & vbCrLf)
            End If
            ' Returning here keeps the page HTML out of the CSV response.
            Return
        End If

        Dim objMenu As New TORDALORUserTabCtrl
        objMenu.MainMenuCss = "menu"
        objMenu.SubMenuCss = "submenu"
        Dim objJobs As New TORDALORUserTabItem("Jobs", 1, Nothing)
        objJobs.AddSubItem("Export", 2)
        objMenu.Items.Add(objJobs)
        objMenu.Items.Add(New TORDALORUserTabItem("Groups", 3, Nothing))

        ' Val reads leading digits and gives 0 otherwise, so "?pid=12abc" asks for template 12,
        ' and a missing or "abc" pid asks for 0.
        Dim objTemplate As TemplateInfo = ContentTemplate.GetTemplateByID(CInt(Val(context.Request.QueryString("pid"))))
        Dim writer As New System.Web.UI.HtmlTextWriter(context.Response.Output)
        writer.WriteLine("<html><body>")
        objMenu.RenderControl(writer)
        writer.WriteLine()
        writer.WriteLine("<p>Template " & objTemplate.PageID & ": " & objTemplate.PageName & " (" & objTemplate.ContentModule & ")</p>")
        writer.WriteLine("<p>Groups: " & UserOperator.GetGroupCodes(strSessionID) & "</p>")
        ' BodyWorkerRequest in Host.vb makes a request a POST only when a body file is given.
        If context.Request.HttpMethod = "POST" Then
            Dim objXML As Xml.XmlReader = ConnectivityMethods.ReceiveXMLFromClient(context.Request)
            If objXML Is Nothing Then
                writer.WriteLine("<p>Posted: no XML</p>")
            Else
                ' Skips the XML declaration and whitespace so that ReadOuterXml returns the root
                ' element.
                objXML.MoveToContent()
                writer.WriteLine("<p>Posted: " & HttpUtility.HtmlEncode(objXML.ReadOuterXml()) & "</p>")
            End If
        End If
        writer.WriteLine("</body></html>")
        ' Pushes the writer's buffered text into the response before the handler returns.
        writer.Flush()
    End Sub
End Class
