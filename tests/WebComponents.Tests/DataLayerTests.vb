Imports System.Linq
Imports TORDALOR.Web.Components.BU.ConfigFileManagement
Imports TORDALOR.Web.Components.BU.JobManagement
Imports TORDALOR.Web.Components.BU.LimitationOfPrintingManagement
Imports TORDALOR.Web.Components.BU.SysSetting
Imports TORDALOR.Web.Components.BU.UserManagement
Imports TORDALOR.Web.Components.DataAccess

' The data layer against the DB2 stand-in (stubs/start-db2.sh, which tests/run starts). Every test
' clears and fills the tables it reads, through the code's own calls where the code has them.
Public Class DataLayerTests
    Implements IDisposable

    ''' <summary>
    ''' Every call passes this session name, and the provider keeps one open connection per name, so
    ''' the setup SQL and the code under test share a connection.
    ''' </summary>
    Private Const S As String = "datalayer-tests"
    Private ReadOnly db As New SPSDB2Provider

    ''' <summary>
    ''' xUnit creates the class for each test, so these assignments run before every test.
    ''' </summary>
    Public Sub New()
        ' The configuration defaults name the stand-in; another test may have read a file over them.
        ReadConfigFile.DBNKeyValue = "ISECDB"
        ReadConfigFile.DBLKeyValue = "localhost"
        ReadConfigFile.DBPortKeyValue = 50000
        ReadConfigFile.DBUIDKeyValue = "isec"
        ReadConfigFile.DBPKeyValue = "password"
        ReadConfigFile.UCKeyValue = True
    End Sub

    ''' <summary>
    ''' Tests change the password and the UserCase switch, so Dispose puts back the values the
    ''' constructor set.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ReadConfigFile.DBPKeyValue = "password"
        ReadConfigFile.UCKeyValue = True
    End Sub

#Region "Setup"
    ' Runs setup SQL through the same OleDb classes as the provider, on the session's connection.
    Private Sub Exec(ByVal strSQL As String, ByVal ParamArray values() As Object)
        Dim conn As Object = db.GetConnection(S)
        ' The connection is held as Object, and the command is made by reflection from the
        ' connection's own assembly. The test project therefore needs no compile-time OleDb
        ' reference, and the calls below bind late.
        Dim cmd As Object = Activator.CreateInstance(conn.GetType().Assembly.GetType("System.Data.OleDb.OleDbCommand"), strSQL, conn)
        For Each objValue As Object In values
            ' OleDb binds ? placeholders by position, so values must come in the order the SQL
            ' names them.
            cmd.Parameters.AddWithValue("?", objValue)
        Next
        cmd.ExecuteNonQuery()
    End Sub

    Private Sub AddUser(ByVal serial As String, ByVal group As Object, ByVal name As String, ByVal approver As String,
                        Optional ByVal current As Integer = 0, Optional ByVal printed As Integer = 0)
        ' Values follow the Users table's column order. The tests read the sixth as PagesCurrent,
        ' the seventh as the default limit of 100 and the ninth as PagesLimitPrinted.
        Exec("INSERT INTO Users VALUES (?,?,?,?,?,?,?,?,?,?,?,?)", serial, group, name, "pw", "a@b", current, 100, 7, printed, approver, "0", "1")
    End Sub

    Private Shared Function NewJob(ByVal serial As String, ByVal user As String, ByVal start As String, ByVal eventID As Integer,
                                   ByVal doc As String, ByVal approver As String, ByVal pages As Integer) As JobInfo
        ' Start, event and end times all take the same value, so date-range filters and sorts act
        ' on the one time given.
        Return New JobInfo With {.UserSerialNo = serial, .UserName = user, .StartTime = start, .EventTime = start, .EndTime = start,
            .EventID = eventID, .DocumentName = doc, .ApproverName = approver, .Pages = pages, .IPAddress = "127.0.0.1",
            .ComputerName = "pc1", .Hostname = "host1", .MACAddress = "00-11", .PaperName = "A4", .PaperSize = "A4",
            .PrinterName = "PRN1", .PortName = "LPT1", .Application = "Word", .OS = "Linux", .SoftwareVersion = "1.0",
            .SettingVersion = "1.0", .Copies = 1}
    End Function

    ' taro (s1) and hanako (s2) have the approver boss (ap); taro and boss are in G1, hanako in G2.
    Private Sub AddUsersAndJobs()
        ' Both tables are emptied first, so every listing and count below depends only on the
        ' three users and five jobs added here.
        Exec("DELETE FROM Users")
        Exec("DELETE FROM JobInfo")
        AddUser("s1", "G1", "taro", "ap")
        AddUser("s2", "G2", "hanako", "ap")
        AddUser("ap", "G1", "boss", "ap")
        For Each objJob As JobInfo In {NewJob("s1", "taro", "2024/01/10 09:00:00", 2, "report.doc", "boss", 3),
                                       NewJob("s1", "taro", "2024/02/10 09:00:00", 1, "memo.txt", "boss", 5),
                                       NewJob("s1", "taro", "2024/03/10 09:00:00", 7, "plan.xls", "boss", 8),
                                       NewJob("s2", "hanako", "2024/02/15 09:00:00", 2, "notes.doc", "boss", 2),
                                       NewJob("ap", "boss", "2024/02/20 09:00:00", 2, "budget.xls", "", 4)}
            ' Jobs go in through JobOperator.InsertJobInfo, so every test that calls this also
            ' checks the insert path.
            Assert.True(JobOperator.InsertJobInfo(objJob, S))
        Next
    End Sub

    Private Shared Function Col(ByVal ds As DataSet, ByVal strColumn As String) As String
        ' Col keeps the row order of the first table, so the comma lists the tests compare also
        ' check the sort.
        Return String.Join(",", ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r(strColumn).ToString()))
    End Function

    Private Function Setting(ByVal strColumn As String) As String
        ' Setting reads a column of the first SysSetting row as text, which is why date values
        ' appear in dash form in the asserts.
        Return db.GetCurrentSetting(S).Tables("SysSetting").Rows(0)(strColumn).ToString()
    End Function
#End Region

#Region "Users"
    <Fact>
    Public Sub CreateUnknownUser_InsertsTheUnknownUserRow()
        Exec("DELETE FROM Users")
        ' The table is empty first, so the row read back can only be the one CreateUnknownUser
        ' inserted, with an empty group code, a default limit of 100 and role 0.
        Assert.True(UserOperator.CreateUnknownUser(S))
        Dim u As UserInfo = UserOperator.GetUserInfoBySerialNo("ISec_unknown", S)
        Assert.Equal({"ISec_unknown", "", "password", "100", "0"}, {u.UserName, u.GroupCode, u.Password, CStr(u.PagesLimitDefault), CStr(u.Role)})
    End Sub

    <Fact>
    Public Sub GetUserInfo_CopiesRowWithNullsAsEmpty_AndSerialNoSkipsNegativePages()
        Exec("DELETE FROM Users")
        AddUser("s9", DBNull.Value, "Jiro", "ap", current:=-5, printed:=40)
        Exec("UPDATE Users SET Email = NULL")
        ' The NULL group and e-mail come back as empty strings. PagesCurrent is 0 in this lookup
        ' by serial number, while the lookup by name returns the stored -5.
        Dim u As UserInfo = UserOperator.GetUserInfoBySerialNo("s9", S)
        Assert.Equal({"s9", "Jiro", "", "", "0", "40", "ap"}, {u.SerialNo, u.UserName, u.GroupCode, u.Email, CStr(u.PagesCurrent), CStr(u.PagesLimitPrinted), u.ApproverSerialNo})
        Assert.Equal(-5, UserOperator.GetUserInfoByUserName("Jiro", S).PagesCurrent)
    End Sub

    <Theory>
    <InlineData(True, "Jiro", "s9")>
    <InlineData(True, "jiro", "")>
    <InlineData(False, "JIRO", "s9")>
    Public Sub GetUserInfoByUserName_FollowsUserCase(ByVal blnUserCase As Boolean, ByVal strName As String, ByVal strSerial As String)
        Exec("DELETE FROM Users")
        AddUser("s9", "G1", "Jiro", "ap")
        ReadConfigFile.UCKeyValue = blnUserCase
        ' With UserCase True the name must match in case, so jiro finds no one: the result's
        ' SerialNo is empty rather than the result being Nothing. With False, JIRO still finds the
        ' row.
        Assert.Equal(strSerial, UserOperator.GetUserInfoByUserName(strName, S).SerialNo)
    End Sub

    <Fact>
    Public Sub GetGroupCodes_ListsDistinctCodes_MarkupSkipsBlank()
        Exec("DELETE FROM Users")
        AddUser("s1", "G2", "a", "ap")
        AddUser("s2", "G1", "b", "ap")
        AddUser("s3", "G2", "c", "ap")
        AddUser("s4", "", "d", "ap")
        AddUser("s5", DBNull.Value, "e", "ap")
        AddUser("s6", "ISec_unknown", "f", "ap")
        ' The markup lists each group once, in order, and leaves out the empty, NULL and
        ' ISec_unknown codes. GetAllGroupCodes keeps the empty code but not NULL or ISec_unknown.
        Assert.Equal("<SELECT  multiple size='4' name='lbGroupCode'><OPTION selected value='ALL'>すべて</OPTION>" &
                     "<OPTION value='G1'>G1</OPTION><OPTION value='G2'>G2</OPTION></SELECT>", UserOperator.GetGroupCodes(S))
        Assert.Equal({"", "G1", "G2"}, UserOperator.GetAllGroupCodes(S))
    End Sub

    <Fact>
    Public Sub UpdateUserPagesCurrentAndPrinted_AddToStoredCounts()
        Exec("DELETE FROM Users")
        AddUser("s1", "G1", "a", "ap", current:=120, printed:=40)
        AddUser("s2", "G1", "b", "ap", current:=1, printed:=1)
        ' The amounts are added to what is stored: 120 + 30 = 150 current pages and 40 + 5 = 45
        ' printed pages, while the other user keeps 1.
        Assert.True(UserOperator.UpdateUserPagesCurrent("s1", 30, S))
        Assert.True(UserOperator.UpdateUserPagesPrinted("s1", 5, S))
        Dim u As UserInfo = UserOperator.GetUserInfoBySerialNo("s1", S)
        Assert.Equal({150, 45}, {u.PagesCurrent, u.PagesLimitPrinted})
        Assert.Equal(1, UserOperator.GetUserInfoBySerialNo("s2", S).PagesCurrent)
    End Sub

    <Fact>
    Public Sub UpdateUserPassword_StoresQuotesAsTyped_AndNeedsTheOldPassword()
        Exec("DELETE FROM Users")
        AddUser("s1", "G1", "a", "ap")
        ' The quote and backslash come back unchanged, and a wrong old password returns False. The
        ' later change succeeds only because it gives the stored value, quote included.
        Assert.True(UserOperator.UpdateUserPassword("s1", "pw", "it's\x", S))
        Assert.Equal("it's\x", UserOperator.GetUserInfoBySerialNo("s1", S).Password)
        Assert.False(UserOperator.UpdateUserPassword("s1", "wrong", "other", S))
        UserOperator.UpdateUserPassword("s1", "it's\x", "new", S)
        Assert.Equal("new", UserOperator.GetUserInfoBySerialNo("s1", S).Password)
    End Sub

    ' LimitationResetUsers resets through UserOperator.ResetUsers.
    <Fact>
    Public Sub SetLimitationSettingsPerUser_ThenLimitationResetUsersClearsAddedAndPrinted()
        Exec("DELETE FROM Users")
        AddUser("s1", "G1", "a", "ap")
        AddUser("s2", "G1", "b", "ap", printed:=9)
        ' The three numbers land in the default, added and printed limits of s1 only; s2 keeps its
        ' default of 100.
        Assert.True(UserOperator.SetLimitationSettingsPerUser(10, 20, 30, "s1", S))
        Dim u As UserInfo = UserOperator.GetUserInfoBySerialNo("s1", S)
        Assert.Equal({10, 20, 30}, {u.PagesLimitDefault, u.PagesLimitAdded, u.PagesLimitPrinted})
        Assert.Equal(100, UserOperator.GetUserInfoBySerialNo("s2", S).PagesLimitDefault)
        Assert.True(LimitationOfPrintingOperator.LimitationResetUsers(S))
        For Each strSerial As String In {"s1", "s2"}
            u = UserOperator.GetUserInfoBySerialNo(strSerial, S)
            ' After the reset both users have zero added and printed pages, s2's 9 included, while
            ' each default limit is left as it was.
            Assert.Equal({If(strSerial = "s1", 10, 100), 0, 0}, {u.PagesLimitDefault, u.PagesLimitAdded, u.PagesLimitPrinted})
        Next
    End Sub

    ' Users whose approver is missing and the unknown user are left out of both lists.
    <Theory>
    <InlineData("ALL", "2"c, "A"c, "A"c, "A"c, "boss,hanako,taro")>
    <InlineData("G2,G1", "1"c, "D"c, "A"c, "A"c, "hanako,boss,taro")>
    <InlineData("G1", "2"c, "a"c, "x"c, "A"c, "taro,boss")>
    <InlineData("", "3"c, "A"c, "D"c, "A"c, "taro,boss,hanako")>
    Public Sub AdminGetUserInfoSort_FiltersGroupsAndSorts(ByVal strGroups As String, ByVal chrBy As Char, ByVal chrAD1 As Char, ByVal chrAD2 As Char, ByVal chrAD3 As Char, ByVal strNames As String)
        AddUsersAndJobs()
        AddUser("s3", "G1", "orphan", "nobody")
        AddUser("ISec_unknown", "G1", "ISec_unknown", "ap")
        ' ALL and an empty group string both list every group, while a comma list such as G2,G1
        ' narrows the result to those groups. The AppLogin of each row names the approver.
        Dim ds As DataSet = db.AdminGetUserInfoSort(strGroups, chrBy, chrAD1, chrAD2, chrAD3, S)
        Assert.Equal(strNames, Col(ds, "UserName"))
        Assert.All(ds.Tables(0).Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal("boss", r("AppLogin")))
    End Sub

    <Fact>
    Public Sub AppGetUserInfoSort_ListsTheApproversUsers_AndUpdateUserRoleApproverMovesOne()
        AddUsersAndJobs()
        AddUser("ISec_unknown", "G1", "ISec_unknown", "ap")
        ' The approver ap sees all three users, itself included. After s2 gets role 2 and approver
        ' s1, the list for s1 holds only s2's row, whose ApproverName is now s1's user name.
        Assert.Equal("taro,hanako,boss", Col(db.AppGetUserInfoSort("ap", "2"c, "A"c, "D"c, "A"c, S), "UserName"))
        Assert.True(db.UpdateUserRoleApprover("s2", "2"c, "s1", S))
        Dim u As UserInfo = UserOperator.GetUserInfoBySerialNo("s2", S)
        Assert.Equal({"2", "s1"}, {CStr(u.Role), u.ApproverSerialNo})
        Dim ds As DataSet = db.AppGetUserInfoSort("s1", "1"c, "A"c, "A"c, "A"c, S)
        Assert.Equal("hanako/taro", Col(ds, "UserName") & "/" & Col(ds, "ApproverName"))
    End Sub
#End Region

#Region "Jobs"
    <Fact>
    Public Sub InsertJobInfo_ThenReadBackTheNewestByUserAndStartTime_AndByID()
        Exec("DELETE FROM JobInfo")
        Dim objJob As JobInfo = NewJob("s1", "taro", "2024/05/01 10:00:00", 2, "first.doc", "boss", 3)
        ' Two jobs share the user, address and start time, and the lookup returns the second one,
        ' so it takes the newest. The first job's ID is one lower.
        JobOperator.InsertJobInfo(objJob, S)
        With objJob
            .DocumentName = "second.doc" : .Color = "2"c : .Duplex = "3"c : .Header = "1"c : .DHI = "1"c : .LocalLog = "1"c
            .LCJobID = 11 : .PbPJobID = 12 : .PagesCurrent = 13 : .Description = "a\b 'c'"
        End With
        JobOperator.InsertJobInfo(objJob, S)
        Dim j As JobInfo = JobOperator.GetJobInfoByUserSerialNoAndStartTime("s1", "127.0.0.1", "2024/05/01 10:00:00", S)
        ' Footer was never set and reads back as 0, and StartTime comes back in dash form.
        Assert.Equal("second.doc|2024-05-01 10:00:00|2|3|1|0|1|1|11|12|13|a\b 'c'|127.0.0.1|LPT1",
                     String.Join("|", j.DocumentName, j.StartTime, j.Color, j.Duplex, j.Header, j.Footer, j.DHI, j.LocalLog,
                                 j.LCJobID, j.PbPJobID, j.PagesCurrent, j.Description, j.IPAddress, j.PortName))
        Dim k As JobInfo = JobOperator.GetJobInfoByID(j.JobID, S)
        Assert.Equal({j.JobID.ToString(), "second.doc", "taro"}, {k.JobID.ToString(), k.DocumentName, k.UserName})
        Assert.Equal("first.doc", JobOperator.GetJobInfoByID(j.JobID - 1, S).DocumentName)
        ' A missing job gives Nothing, and its error stays on the thread that asked for it.
        Dim objOperator As New JobOperator With {.GetError = ""}
        Dim objMissing As New JobInfo
        ' The lookup runs on its own thread and is joined before the asserts, so both the Nothing
        ' result and the untouched GetError on this instance are final.
        Dim objThread As New Threading.Thread(Sub() objMissing = JobOperator.GetJobInfoByID(j.JobID + 1, S))
        objThread.Start() : objThread.Join()
        Assert.Null(objMissing)
        Assert.Equal("", objOperator.GetError)
    End Sub

    <Fact>
    Public Sub DeleteJobByDate_RemovesJobsStartedInTheRange()
        AddUsersAndJobs()
        ' The range covers the start times of memo, notes and budget, so only report and plan
        ' remain in the unfiltered admin listing.
        Assert.True(JobOperator.DeleteJobByDate("2024/02/01 00:00:00", "2024/02/29 23:59:59", S))
        Assert.Equal("report.doc,plan.xls", Col(db.GetJobInfoByAdmin("", "", "ALL", {0, 0, 0}, "1"c, "A"c, "", S), "DocumentName"))
    End Sub

    <Fact>
    Public Sub EventMessages_ByIDAndBySearchWord()
        ' A missing event gives Nothing from the per-ID query but an empty string from the _New
        ' form, which searches the DataSet loaded once by GetEventMessages.
        Assert.Equal("Page limit reached", JobOperator.GetEventMessageByEventID(7, S))
        Assert.Null(JobOperator.GetEventMessageByEventID(99, S))
        Dim ds As DataSet = db.GetEventMessages(S)
        Assert.Equal("Held on the server", JobOperator.GetEventMessageByEventID_New(1, ds))
        Assert.Equal("", JobOperator.GetEventMessageByEventID_New(99, ds))
        ' A search phrase returns the IDs of every message that contains it, or Nothing when none
        ' does.
        Assert.Equal({4, 6}, db.GetEventIDContainSearchWord("by the", S))
        Assert.Null(db.GetEventIDContainSearchWord("no such words", S))
    End Sub

    ' Each listing and its DataSet export give the same jobs, the _New listing keeps the first
    ' lngTop rows, and the count agrees. "user:" lists by user serial number, "app:" by approver
    ' and "admin:" by group codes. Search words match any column or event messages ("limit",
    ' "Held", "Print").
    <Theory>
    <InlineData("user:s1", "", "", 0, 0, 0, "", "3"c, "D"c, "plan.xls,memo.txt,report.doc")>
    <InlineData("user:s1", "2024/02/01 00:00:00", "2024/03/31 23:59:59", 0, 0, 0, "", "3"c, "D"c, "plan.xls,memo.txt")>
    <InlineData("user:s1", "", "", 1, 0, 7, "", "1"c, "A"c, "memo.txt,plan.xls")>
    <InlineData("user:s1", "", "", 0, 0, 0, "limit", "3"c, "D"c, "plan.xls")>
    <InlineData("user:s1", "", "", 0, 0, 0, "2024-02", "3"c, "D"c, "memo.txt")>
    <InlineData("user:s1", "", "", 0, 0, 0, "", "6"c, "A"c, "report.doc,memo.txt,plan.xls")>
    <InlineData("app:ap", "", "", 0, 0, 0, "", "3"c, "D"c, "plan.xls,budget.xls,notes.doc,memo.txt,report.doc")>
    <InlineData("app:ap", "2024/02/12 00:00:00", "2024/02/28 00:00:00", 0, 2, 0, "", "5"c, "A"c, "budget.xls,notes.doc")>
    <InlineData("app:ap", "", "", 0, 0, 0, "Held", "3"c, "D"c, "memo.txt")>
    <InlineData("admin:ALL", "", "", 0, 0, 0, "", "5"c, "A"c, "budget.xls,memo.txt,notes.doc,plan.xls,report.doc")>
    <InlineData("admin:G2", "", "", 0, 0, 0, "", "3"c, "D"c, "notes.doc")>
    <InlineData("admin:G1", "", "", 2, 0, 0, "", "1"c, "D"c, "budget.xls,report.doc")>
    <InlineData("admin:G1,G2", "", "", 0, 0, 0, "Print", "7"c, "D"c, "budget.xls,report.doc,notes.doc")>
    Public Sub JobListings_FilterSortCap_AndCountAgree(ByVal strWho As String, ByVal strFrom As String, ByVal strTo As String,
            ByVal e1 As Integer, ByVal e2 As Integer, ByVal e3 As Integer, ByVal strWords As String, ByVal chrBy As Char, ByVal chrAD As Char, ByVal strDocs As String)
        ' Search words reach event messages too: limit finds only plan.xls, through event 7, whose
        ' message is Page limit reached.
        AddUsersAndJobs()
        ' Copying Pages into PagesCurrent means a sort or search on either page column sees the
        ' same numbers.
        Exec("UPDATE JobInfo SET PagesCurrent = Pages")
        ' Zero entries in the event list are ignored: 1,0,7 keeps the jobs with event 1 or 7, and
        ' all zeros apply no event filter.
        Dim ev() As Integer = {e1, e2, e3}
        ' strWho is split at the colon into the listing kind and its key, such as s1, ap or a list
        ' of groups.
        Dim strKey As String = strWho.Substring(strWho.IndexOf(":"c) + 1)
        Dim lst As New List(Of DataSet)
        Dim lngCount As Long
        Select Case strWho.Substring(0, strWho.IndexOf(":"c))
            Case "user"
                lst.Add(db.GetJobInfoBySerialNo_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 100))
                ' A cap of 1 keeps only the first row, so this DataSet is expected to hold just
                ' the first document of the full list.
                lst.Add(db.GetJobInfoBySerialNo_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 1))
                lst.Add(db.GetJobInfoBySerialNo(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lst.Add(db.GetJobInfoBySerialNoForCSV(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lngCount = db.CountJobInfoBySerialNo(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S)
            Case "app"
                lst.Add(db.GetJobInfoByAppSerialNo_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 100))
                lst.Add(db.GetJobInfoByAppSerialNo_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 1))
                lst.Add(db.GetJobInfoByAppSerialNo(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lst.Add(db.GetJobInfoByAppSerialNoForCSV(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lngCount = db.CountJobInfoByAppSerialNo(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S)
            Case Else
                lst.Add(db.GetJobInfoByAdmin_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 100))
                lst.Add(db.GetJobInfoByAdmin_New(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S, 1))
                lst.Add(db.GetJobInfoByAdmin(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lst.Add(db.GetJobInfoByAdminForCSV(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S))
                lngCount = db.CountJobInfoByAdmin(strFrom, strTo, strKey, ev, chrBy, chrAD, strWords, S)
        End Select
        ' Splitting an empty list gives one empty element, so strFirst is empty when no job is
        ' expected.
        Dim strFirst As String = strDocs.Split(","c)(0)
        Assert.Equal({strDocs, strFirst, strDocs, strDocs}, lst.Select(Function(ds) Col(ds, "DocumentName")).ToArray())
        ' The count must equal the rows of the full listing, and 0 when nothing matches.
        Assert.Equal(If(strDocs = "", 0, strDocs.Split(","c).Length), lngCount)
    End Sub

    ' DB2's LIKE takes "\" as a plain character.
    <Fact>
    Public Sub JobListings_SearchWordWithABackslash_FindsItsJob()
        AddUsersAndJobs()
        ' The document name holds backslashes, and the search C:\docs must match it both in the
        ' listing and in the count.
        Assert.True(JobOperator.InsertJobInfo(NewJob("s2", "hanako", "2024/02/16 09:00:00", 2, "C:\docs\a.txt", "boss", 1), S))
        Dim ev() As Integer = {0, 0, 0}
        Assert.Equal("C:\docs\a.txt", Col(db.GetJobInfoByAdmin_New("", "", "ALL", ev, "3"c, "D"c, "C:\docs", S, 100), "DocumentName"))
        Assert.Equal(1L, db.CountJobInfoByAdmin("", "", "ALL", ev, "3"c, "D"c, "C:\docs", S))
    End Sub

    ' A job ID of five digits is found by its number.
    <Fact>
    Public Sub JobListings_SearchWordAFiveDigitJobID_FindsItsJob()
        AddUsersAndJobs()
        ' The ID is set directly by SQL, and no other test value contains 12345, so the search
        ' word can match only through the JobID column.
        Exec("UPDATE JobInfo SET JobID = 12345 WHERE DocumentName = ?", "memo.txt")
        Dim ev() As Integer = {0, 0, 0}
        Assert.Equal("memo.txt", Col(db.GetJobInfoBySerialNo("", "", "s1", ev, "3"c, "D"c, "12345", S), "DocumentName"))
        Assert.Equal(1L, db.CountJobInfoByAdmin("", "", "ALL", ev, "3"c, "D"c, "12345", S))
    End Sub
#End Region

#Region "Settings and printers"
    <Fact>
    Public Sub UpdateSysSettingLDAPAndLOP_ReadBackByGetCurrentSetting()
        ' The contact text holds a backslash, a comma and a quote, and the base DN holds a quote;
        ' all come back as given.
        Assert.True(db.UpdateSysSetting(45, "call x\1, it's me", S))
        Assert.True(db.UpdateLDAPSetting("ldap.example", 636, 2, "dc=it's,dc=ex", 3, S))
        Assert.Equal("45|call x\1, it's me|ldap.example|636|2|dc=it's,dc=ex|3", String.Join("|",
            {"WebTimeout", "WebContact", "LDAPServerHostname", "LDAPServerPortNumber", "LDAPServerProtocolVersion", "LDAPServerBaseDN", "LDAPServerAuthMethod"}.Select(Function(c) Setting(c))))
        ' This update also stamps LimitationResetLastDate with the current time, which is checked
        ' to within a minute.
        Assert.True(db.UpdateLOPSetting(1, 2, "08:30", "2030/01/02 08:30:00", 5, 3, S, True))
        Dim strLOP() As String = {"LimitationEnabled", "LimitationResetType", "LimitationResetTime", "LimitationResetDateTime", "LimitationResetDate1", "LimitationResetInterval"}
        Assert.Equal("1|2|08:30|2030-01-02 08:30:00|5|3", String.Join("|", strLOP.Select(Function(c) Setting(c))))
        Assert.InRange((Now - CDate(Setting("LimitationResetLastDate"))).TotalSeconds, -2, 60)
        ' With LimitationEnabled 0 only that column changes; the reset type, time, date and
        ' interval passed here are not stored.
        Assert.True(db.UpdateLOPSetting(0, 4, "09:00", "2031/01/01 00:00:00", 6, 7, S, True))
        Assert.Equal("0|2|08:30|2030-01-02 08:30:00|5|3", String.Join("|", strLOP.Select(Function(c) Setting(c))))
    End Sub

    <Fact>
    Public Sub PrinterCalls_AddListSortUpdateDelete()
        Exec("DELETE FROM Printers")
        Assert.True(db.AddPrinter("P-b", "1"c, "0"c, S))
        db.AddPrinter("P-a", "0"c, "1"c, S)
        db.AddPrinter("P-c", "1"c, "1"c, S)
        ' A second P-c is refused, so printer names stay unique.
        Assert.False(db.AddPrinter("P-c", "0"c, "0"c, S))
        Assert.True(db.CheckPrintersTableExist(S))
        Assert.Equal("P-a,P-b,P-c", Col(db.GetPrinters(S), "PrinterName"))
        ' GetPrintersWithOrder takes a column number and a direction character: 1 with a gives the
        ' names in reverse, and 2 with A orders by Printable.
        Assert.Equal("P-c,P-b,P-a", Col(db.GetPrintersWithOrder(1, "a"c, S), "PrinterName"))
        Assert.Equal("0,1,1", Col(db.GetPrintersWithOrder(2, "A"c, S), "Printable"))
        Assert.True(db.UpdatePrinter("P-b", "P-z", False, True, S))
        ' The rename and the flags are applied together: the settings row joins to the new name
        ' followed by 0 and 1, and the old name has no row.
        Assert.Equal("P-z01", String.Join("", db.GetPrinterSettings("P-z", S).Tables(0).Rows(0).ItemArray))
        Assert.Equal(0, db.GetPrinterSettings("P-b", S).Tables(0).Rows.Count)
        Assert.True(db.DeletePrinter("P-a", S))
        Assert.Equal("P-c,P-z", Col(db.GetPrinters(S), "PrinterName"))
    End Sub

    <Fact>
    Public Sub GetConnection_KeepsOneConnectionPerSession_AndBadPasswordGivesNothing()
        Dim objFirst As Object = db.GetConnection("dl-session")
        Assert.Equal(ConnectionState.Open, objFirst.State)
        ' A second provider instance returns the very same connection, so the per-session cache is
        ' shared across instances.
        Assert.Same(objFirst, New SPSDB2Provider().GetConnection("dl-session"))
        db.ClearConnection("dl-session")
        ' ClearConnection closes the cached connection and drops it, so the next request opens a
        ' new one.
        Assert.Equal(ConnectionState.Closed, objFirst.State)
        Assert.NotSame(objFirst, db.GetConnection("dl-session"))
        db.ClearConnection("dl-session")
        ReadConfigFile.DBPKeyValue = "wrong"
        ' A wrong password gives Nothing from GetConnection instead of an exception, and a
        ' provider call that needs the connection gives Nothing too.
        Assert.Null(db.GetConnection("dl-bad"))
        Assert.Null(db.GetUserInfoBySerialNo("s1", "dl-bad"))
        ' Without a connection every read gives Nothing and every write False.
        Dim ev() As Integer = {0, 0, 0}
        Assert.Null(UserOperator.GetUserInfoBySerialNo("s1", "dl-bad"))
        Assert.All({db.GetPrinters("dl-bad"), db.GetEventMessages("dl-bad"), db.GetJobInfoByJobID(1, "dl-bad"),
                    db.GetJobInfoBySerialNoForCSV("", "", "s1", ev, "1"c, "A"c, "", "dl-bad"),
                    db.GetJobInfoByAppSerialNo_New("", "", "ap", ev, "1"c, "A"c, "", "dl-bad", 10),
                    db.GetJobInfoByAdminForCSV("", "", "ALL", ev, "1"c, "A"c, "", "dl-bad")}, Sub(ds) Assert.Null(ds))
        Assert.All({UserOperator.UpdateUserPagesCurrent("s1", 1, "dl-bad"), db.UpdateSysSetting(45, "x", "dl-bad"),
                    db.ResetUsers("dl-bad"), db.DeletePrinter("P-a", "dl-bad"),
                    JobOperator.DeleteJobByDate("2024/01/01 00:00:00", "2024/12/31 23:59:59", "dl-bad")}, Sub(b) Assert.False(b))
        db.ClearConnection("dl-bad")
    End Sub
#End Region

#Region "Limitation of printing"
    Private Sub SetReset(ByVal intType As Integer, ByVal strNext As String, Optional ByVal intDate1 As Integer = 1, Optional ByVal intInterval As Integer = 1)
        ' Every case enables limitation with a 00:00 reset time and passes False as the last
        ' argument, unlike the settings test.
        Assert.True(db.UpdateLOPSetting(1, intType, "00:00", strNext, intDate1, intInterval, S, False))
    End Sub

    <Theory>
    <InlineData("2000/01/01 00:00:00", True)>
    <InlineData("2099/01/01 00:00:00", False)>
    <InlineData("", False)>
    Public Sub CheckResetTime_TrueOnceTheResetTimeHasPassed(ByVal strNext As String, ByVal blnDue As Boolean)
        ' A time long past is due, a time far ahead is not, and an empty next time never counts as
        ' due.
        SetReset(1, strNext)
        Assert.Equal(blnDue, LimitationOfPrintingOperator.CheckResetTime(S))
    End Sub

    ' From a reset time in the future, one step of each type gives a fixed next time.
    <Theory>
    <InlineData(1, 1, 3, "2099/01/31 00:00:00", "2099-02-03 00:00:00")>
    <InlineData(2, 1, 1, "2099/01/31 06:00:00", "2099-02-07 06:00:00")>
    <InlineData(3, 31, 1, "2099/01/31 00:00:00", "2099-02-28 00:00:00")>
    <InlineData(4, 1, 2, "2099/01/15 00:00:00", "2099-03-31 00:00:00")>
    <InlineData(5, 1015, 1, "2099/03/10 00:00:00", "2100-03-15 00:00:00")>
    Public Sub LimitationResetSysSetting_StepsToTheNextResetAndKeepsTheOld(ByVal intType As Integer, ByVal intDate1 As Integer, ByVal intInterval As Integer, ByVal strOld As String, ByVal strNew As String)
        ' Each type steps once from the old time. Type 1 with interval 3 adds three days, and type
        ' 2 adds a week while keeping the hour. Type 3, asked for day 31, stops at February's last
        ' day.
        SetReset(intType, strOld, intDate1, intInterval)
        Assert.True(LimitationOfPrintingOperator.LimitationResetSysSetting(S))
        ' The old next time moves into LimitationResetLastDate.
        Assert.Equal(strNew & "|" & strOld.Replace("/", "-"), Setting("LimitationResetDateTime") & "|" & Setting("LimitationResetLastDate"))
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(1000)>
    <InlineData(-1000)>
    Public Sub GetResetTimeInterval_MillisecondsToTheResetCapped(ByVal intHours As Integer)
        SetReset(1, Now.AddHours(intHours).ToString("yyyy-MM-dd HH:mm:ss"))
        ' The expected milliseconds are hours × 3,600,000, clamped to the Integer range. 1 hour
        ' gives 3,600,000, while 1000 hours is 3.6 billion and clamps to Integer.MaxValue, and
        ' -1000 hours clamps to Integer.MinValue.
        Dim dblExpected As Double = Math.Max(Math.Min(intHours * 3600000.0, Integer.MaxValue), Integer.MinValue)
        ' The window allows five seconds for the time between writing the setting and reading the
        ' interval.
        Assert.InRange(LimitationOfPrintingOperator.GetResetTimeInterval(S), dblExpected - 5000, dblExpected)
    End Sub

    <Theory>
    <InlineData("2024/05/01 09:05:00", "2024年4月1日 00:00-2024年5月1日 09:05")>
    <InlineData("", "")>
    Public Sub GetLimitationPeriod_FormatsLastAndNextReset(ByVal strNext As String, ByVal strPeriod As String)
        ' The call sets both the next and the last reset times. The period runs from the last to
        ' the next in year-month-day form without zero padding in month and day, and an empty next
        ' time gives an empty period.
        Assert.True(SysSettingOperator.SetResetDateTimeSysSetting(strNext, "2024/04/01 00:00:00", S))
        Assert.Equal(strPeriod, LimitationOfPrintingOperator.GetLimitationPeriod(S))
    End Sub
#End Region

End Class
