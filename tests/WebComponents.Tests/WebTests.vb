Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports TORDALOR.Web.Components.BU.Common
Imports TORDALOR.Web.Components.BU.JobManagement
Imports TORDALOR.Web.Components.BU.UserManagement
Imports TORDALOR.Web.Components.DataAccess
Imports TORDALOR.Web.Components.UI.Template.XML
Imports TORDALOR.Web.Components.UI.WebControls.UserMenuControl
Imports TORDALOR.Web.Example

''' <summary>
''' The calls that need a live HttpContext, made in an ASP.NET application domain over a folder of
''' the tests' own (ApplicationHost, as examples/web does), each with a request of its own. Event
''' messages and jobs come from the DB2 stand-in.
''' </summary>
Public Class WebTests

    ''' <summary>
    ''' The same session ID goes to every call the host makes, so the user that is created and the
    ''' jobs that are inserted and read share it.
    ''' </summary>
    Private Const SessionID As String = "WebTests"
    ''' <summary>
    ''' The first constructor creates the host, and every test then shares it, since xUnit builds a
    ''' new WebTests for each test.
    ''' </summary>
    Private Shared objHost As AppHost

    ''' <summary>
    ''' Inheriting MarshalByRefObject lets the test domain call this class through a proxy while
    ''' each method runs inside the ASP.NET domain; ByRef results come back across the same
    ''' boundary.
    ''' </summary>
    Public Class AppHost
        Inherits MarshalByRefObject

        ''' <summary>
        ''' Makes a request for default.aspx that carries the given body and sets it as the current
        ''' HttpContext, replacing any earlier one, so the component code sees this request.
        ''' </summary>
        Private Shared Function NewRequest(ByVal body() As Byte) As BodyWorkerRequest
            Dim objRequest As New BodyWorkerRequest("default.aspx", "", body)
            HttpContext.Current = New HttpContext(objRequest)
            Return objRequest
        End Function

        Private Shared Function Sent(ByVal objRequest As BodyWorkerRequest) As String
            ' The response bytes are decoded as Shift-JIS, so the Japanese headings and labels
            ' compare as text.
            Return Encoding.GetEncoding("Shift-JIS").GetString(objRequest.Output.ToArray())
        End Function

        Public Function ExportToCSV(ByVal ds As DataSet, ByRef blnResult As Boolean) As String
            Dim objRequest As BodyWorkerRequest = NewRequest(Nothing)
            blnResult = New ExportCSV().ExportToCSV(ds, True, "jobs.csv", SessionID)
            Return Sent(objRequest)
        End Function

        Public Function ExportBySerialNoForCSV_New(ByVal strSerialNo As String, ByRef blnResult As Boolean) As String
            ' The unknown user is created under the same session ID before the job is inserted and
            ' read back.
            UserOperator.CreateUnknownUser(SessionID)
            ' The test's expected line shows Color 1, Duplex 2 and LocalLog 0 as モノクロ, 短辺とじ両面印刷
            ' and 一時保留しないで印刷, shows Header, Footer and WaterMark as はい, いいえ, はい, and quotes the
            ' document name because it holds a comma.
            Dim objJob As New JobInfo With {.UserSerialNo = strSerialNo, .UserName = "web", .ComputerName = "PC01",
                .IPAddress = "127.0.0.1", .Hostname = "pc01", .MACAddress = "00-00-00-00-00-01",
                .StartTime = "2024-04-01 09:00:00", .EventTime = "2024-04-01 09:05:07", .EndTime = "2024-04-01 09:06:00",
                .DocumentName = "Report, draft", .Pages = 12, .PaperName = "A4", .PaperSize = "A4", .Color = "1"c,
                .Duplex = "2"c, .Copies = 3, .PrinterName = "P1", .PortName = "LPT1", .Application = "Word", .OS = "Win",
                .Header = "1"c, .Footer = "0"c, .WaterMark = "1"c, .DHI = "0"c, .EventID = 1, .PagesCurrent = 12,
                .ApproverName = "boss", .SoftwareVersion = "1.0", .SettingVersion = "2.0", .LocalLog = "0"c, .Description = "d"}
            ' The serial number is new for each run, so the query below finds just this job.
            JobOperator.InsertJobInfo(objJob, SessionID)
            Dim objRequest As BodyWorkerRequest = NewRequest(Nothing)
            blnResult = New SPSDB2Provider().GetJobInfoBySerialNoForCSV_New(True, "jobs.csv", "", "", strSerialNo, New Integer() {0, 0, 0}, "1"c, "A"c, "", SessionID)
            Return Sent(objRequest)
        End Function

        Public Function GetTemplateByID(ByVal strXML As String, ByVal intID As Integer) As String
            NewRequest(Nothing)
            ' Overwrites the template file in the app folder with the test's XML before
            ' GetTemplateByID reads it.
            File.WriteAllText(HttpContext.Current.Server.MapPath(ContentTemplate.TemplateFile), strXML)
            Dim objTemplate As TemplateInfo = ContentTemplate.GetTemplateByID(intID)
            Return objTemplate.PageID & " " & objTemplate.PageName & " " & objTemplate.ContentModule
        End Function

        Public Function ReceiveXMLFromClient(ByVal body() As Byte) As String
            NewRequest(body)
            ' An empty body gives Nothing here, as the second case of the test expects.
            Dim objReader As Xml.XmlReader = ConnectivityMethods.ReceiveXMLFromClient(HttpContext.Current.Request)
            If objReader Is Nothing Then Return Nothing
            ' Moves to the root element so that ReadOuterXml returns that element with its
            ' content.
            objReader.MoveToContent()
            Return objReader.ReadOuterXml()
        End Function
    End Class

    Public Sub New()
        If objHost Is Nothing Then
            ' The app folder gets GlobalResources and bin folders, and every file of the test
            ' output is copied into bin so the ASP.NET domain can load AppHost and the components
            ' from there.
            Dim strApp As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "webapp")
            Directory.CreateDirectory(Path.Combine(strApp, "GlobalResources"))
            Directory.CreateDirectory(Path.Combine(strApp, "bin"))
            For Each strFile As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                File.Copy(strFile, Path.Combine(strApp, "bin", Path.GetFileName(strFile)), True)
            Next
            ' Maps the virtual root "/" to that folder and returns a proxy to an AppHost created
            ' in the new domain.
            objHost = CType(ApplicationHost.CreateApplicationHost(GetType(AppHost), "/", strApp), AppHost)
        End If
    End Sub

    ''' <summary>
    ''' 31 columns v0 to v30, then the given ones set: pairs of column index and value.
    ''' </summary>
    Private Shared Function JobRow(ByVal dt As DataTable, ByVal ParamArray pairs() As Object) As String()
        ' Every column starts as v plus its index, so cells that no rule touches are easy to spot
        ' in the output; for example, the pair 5, "PC, 01" sets column 5.
        Dim values(30) As String
        For i As Integer = 0 To 30
            values(i) = "v" & i
        Next
        For i As Integer = 0 To pairs.Length - 1 Step 2
            values(CInt(pairs(i))) = CStr(pairs(i + 1))
        Next
        ' The row keeps its own copy of the values, so the caller can edit the returned array into
        ' the expected line without changing the row.
        dt.Rows.Add(values)
        Return values
    End Function

    ''' <summary>
    ''' One table named Table with 31 columns, c0 to c30, and no rows, matching the 31 CSV headings.
    ''' </summary>
    Private Shared Function JobTable() As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("Table")
        For i As Integer = 0 To 30
            ds.Tables(0).Columns.Add("c" & i)
        Next
        Return ds
    End Function

    <Fact>
    Public Sub ExportToCSV_WritesHeadingsAndMapsColumns()
        Dim ds As DataSet = JobTable()
        ' Row a is event 1, with a comma inside column 5 and the zero date in column 9; row b is
        ' event 2, with a comma at the start of column 5.
        Dim a() As String = JobRow(ds.Tables(0), 1, "1", 2, "2024-04-01 09:05:07", 3, "2024-04-01 09:05:07", 5, "PC, 01",
                                   9, "0000/00/00 00:00:00", 15, "2", 16, "3", 30, "1")
        Dim b() As String = JobRow(ds.Tables(0), 1, "2", 2, "2024-12-31 23:59:58", 3, "2024-12-31 23:59:58", 5, ",PC02", 15, "1", 16, "1")
        Dim blnResult As Boolean
        Dim strCSV As String = objHost.ExportToCSV(ds, blnResult)

        Assert.True(blnResult)
        ' The headings are CSV1 to CSV31 from the Resources set in the component assembly, joined
        ' by commas.
        Dim objResources As New System.Resources.ResourceManager("Resources", GetType(ExportCSV).Assembly)
        Dim strHeadings As String = objResources.GetString("CSV1")
        For i As Integer = 2 To 31
            strHeadings &= "," & objResources.GetString("CSV" & i)
        Next
        Assert.StartsWith("操作,日付,時刻,", strHeadings)
        ' Event 1 becomes its label, columns 2 and 3 become 2024/04/01 and 09:05:07, the value
        ' with a comma is quoted, the zero date becomes a blank, and columns 22 to 24 become
        ' blanks because v22 to v24 are not yes/no codes.
        a(1) = "Held on the server" : a(2) = "2024/04/01" : a(3) = "09:05:07" : a(5) = """PC, 01""" : a(9) = " "
        a(15) = "カラー" : a(16) = "長辺とじ両面印刷" : a(30) = "一時保留後に印刷"
        a(22) = " " : a(23) = " " : a(24) = " "
        ' For b, event 2 becomes Printed, colour 1 becomes モノクロ and duplex 1 becomes 片面印刷; column
        ' 30 is blank, and outside event 1 so are columns 12, 17 and 22 to 24.
        b(1) = "Printed" : b(2) = "2024/12/31" : b(3) = "23:59:58" : b(5) = """,PC02""" : b(15) = "モノクロ" : b(16) = "片面印刷" : b(30) = " "
        b(12) = " " : b(17) = " " : b(22) = " " : b(23) = " " : b(24) = " "
        Assert.Equal(strHeadings & vbCrLf & String.Join(",", a) & vbCrLf & String.Join(",", b) & vbCrLf, strCSV)
    End Sub

    ''' <summary>
    ''' Columns 12 and 17 keep their value and 22 to 24 become yes/no labels only for event 1.
    ''' </summary>
    <Theory>
    <InlineData("1", "v12,v13,v14, , ,v17,v18,v19,v20,v21,はい,いいえ, ,v25")>
    <InlineData("3", " ,v13,v14, , , ,v18,v19,v20,v21, , , ,v25")>
    Public Sub ExportToCSV_EventIDOneRule(ByVal strEventID As String, ByVal strExpected As String)
        Dim ds As DataSet = JobTable()
        ' Columns 22, 23 and 24 hold 1, 0 and 2: event 1 gives はい, いいえ and a blank, while other
        ' events give blanks there and in columns 12 and 17.
        JobRow(ds.Tables(0), 1, strEventID, 2, "2024-04-01 09:05:07", 3, "2024-04-01 09:05:07", 22, "1", 23, "0", 24, "2")
        Dim strCSV As String = objHost.ExportToCSV(ds, False)

        ' The surrounding commas tie the match to the field boundaries from column 12 to column
        ' 25.
        Assert.Contains("," & strExpected & ",", strCSV)
    End Sub

    <Fact>
    Public Sub ExportToCSV_NoRows_ReturnsFalseAndSendsNothing()
        Dim blnResult As Boolean = True
        ' blnResult starts as True, so the assertion shows that the export set it to False.
        Assert.Equal("", objHost.ExportToCSV(JobTable(), blnResult))
        Assert.False(blnResult)
    End Sub

    <Fact>
    Public Sub GetJobInfoBySerialNoForCSV_New_SendsTheUsersJobs()
        Dim blnResult As Boolean
        ' Splitting on CRLF gives the heading, the one job, and an empty string after the last
        ' CRLF.
        Dim lines() As String = objHost.ExportBySerialNoForCSV_New("WEB-" & Guid.NewGuid().ToString("N"), blnResult).Split(New String() {vbCrLf}, StringSplitOptions.None)

        Assert.True(blnResult)
        Assert.Equal(3, lines.Length)
        Assert.StartsWith("操作,日付,時刻,", lines(0))
        ' The comparison starts at the first comma, which leaves column 0 out.
        Assert.Equal(",Held on the server,2024/04/01,09:05:07,web,PC01,127.0.0.1,pc01,00-00-00-00-00-01,2024-04-01 09:00:00,2024-04-01 09:06:00," &
                     """Report, draft"",12,A4,A4,モノクロ,短辺とじ両面印刷,3,P1,LPT1,Word,Win,はい,いいえ,はい,12,boss,d,1.0,2.0,一時保留しないで印刷",
                     lines(1).Substring(lines(1).IndexOf(",")))
        Assert.Equal("", lines(2))
    End Sub

    <Theory>
    <InlineData(1, "1 first ~/a.ascx")>
    <InlineData(9, "0 blank ~/UI/PageModules/Common/blank.ascx")>
    Public Sub GetTemplateByID_FirstMatchWinsElseBlank(ByVal intID As Integer, ByVal strExpected As String)
        ' Two entries share id 1, and id 1 gives the first of them; id 9 matches none and gives
        ' the blank template with ID 0.
        Dim strXML As String = "<Templates><T id='2' name='other' page='~/o.ascx'/><T id='1' name='first' page='~/a.ascx'/>" &
                               "<T id='1' name='second' page='~/b.ascx'/></Templates>"
        Assert.Equal(strExpected, objHost.GetTemplateByID(strXML, intID))
    End Sub

    <Fact>
    Public Sub GetTemplateByID_MalformedFile_GivesBlank()
        ' An unclosed element gives the same blank template rather than an error.
        Assert.Equal("0 blank ~/UI/PageModules/Common/blank.ascx", objHost.GetTemplateByID("<Templates><T id='1' name='first' page='~/a.ascx'>", 1))
    End Sub

    ''' <summary>
    ''' The first body opens with a UTF-8 byte order mark and gives the element that follows it; an
    ''' empty body gives Nothing.
    ''' </summary>
    <Theory>
    <InlineData(New Byte() {&HEF, &HBB, &HBF, 60, 74, 32, 105, 100, 61, 34, 55, 34, 47, 62}, "<J id=""7"" />")>
    <InlineData(New Byte() {}, Nothing)>
    Public Sub ReceiveXMLFromClient_ReadsBodyAfterByteOrderMark(ByVal body() As Byte, ByVal strExpected As String)
        Assert.Equal(strExpected, objHost.ReceiveXMLFromClient(body))
    End Sub

    <Fact>
    Public Sub TORDALORUserTabCtrl_RendersTwoLevels()
        ' CssClass does not appear in the output, because the two menu levels use MainMenuCss and
        ' SubMenuCss.
        Dim objMenu As New TORDALORUserTabCtrl With {.MainMenuCss = "m", .SubMenuCss = "s", .CssClass = "unused"}
        Dim objJobs As New TORDALORUserTabItem("Jobs", 1, Nothing)
        objJobs.AddSubItem("Export", 2)
        ' This third level is not rendered: only top items and their direct sub items appear.
        objJobs.Items(0).AddSubItem("Deeper", 4)
        objMenu.Items.Add(objJobs)
        objMenu.Items.Add(New TORDALORUserTabItem("Groups", 3, Nothing))
        Dim sw As New StringWriter
        objMenu.RenderControl(New System.Web.UI.HtmlTextWriter(sw))

        ' Each item's sub items sit in their own div right after its link, and every link points
        ' to default.aspx with that item's pid.
        Assert.Equal("<div class=m><a href='default.aspx?pid=1'>Jobs</a><div class=s><a href='default.aspx?pid=2'>Export</a></div>" &
                     "<a href='default.aspx?pid=3'>Groups</a></div>", sw.ToString())
    End Sub

End Class
