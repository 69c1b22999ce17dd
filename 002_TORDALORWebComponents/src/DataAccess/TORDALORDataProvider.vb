' Declares the abstract contract a data provider fills for users, print-job records and system
' settings, so each concrete subclass implements the same queries and updates. Queries return
' DataSets, counts return Long, and writes return Boolean success flags. Most members take the
' caller's session ID as the last parameter; the three _New job queries put a Long top value after
' it, and UpdateLOPSetting puts a flag after it. UserOperator calls methods of the same names and
' reads fixed table and column names from the returned DataSets, so an implementation must keep
' those names stable.
Imports System.Data.SqlClient

Namespace DataAccess

    ''' <summary>
    ''' MustInherit means the class cannot be created directly, and a concrete subclass must
    ''' override every member below.
    ''' </summary>
    Public MustInherit Class TORDALORDataProvider



#Region "UserManagement"
        ''' <summary>
        ''' UserOperator reads the table named Users and its GroupCode column from this result, one
        ''' row per code. A table with another name sends those callers down their error paths.
        ''' </summary>
        Public MustOverride Function GetGroupCodes(ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' UserOperator takes the first row of the Users table and reads SerialNo, UserName,
        ''' Password, the three PagesLimit columns, NoLimitation, PagesCurrent, ApproverSerialNo,
        ''' Role, GroupCode and Email. Of these, only GroupCode and Email are checked for DBNull
        ''' there.
        ''' </summary>
        Public MustOverride Function GetUserInfoBySerialNo(ByVal strSerialNo As String, ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' The parameter is named strUserLogIn here, while UserOperator passes its user-name
        ''' argument; the same Users table and columns are expected.
        ''' </summary>
        Public MustOverride Function GetUserInfoByUserName(ByVal strUserLogIn As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function CreateUnknownUser(ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' The admin listing is filtered by group code and the approver listing below by approver
        ''' serial number. Both take one sort-by character and three direction characters, whereas
        ''' the job queries take one direction character.
        ''' </summary>
        Public MustOverride Function AdminGetUserInfoSort(ByVal strGroupCode As String, ByVal chrSortBy As Char, ByVal chrSortAD1 As Char, ByVal chrSortAD2 As Char, ByVal chrSortAD3 As Char, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function AppGetUserInfoSort(ByVal strApproverSerialNo As String, ByVal chrSortBy As Char, ByVal chrSortAD1 As Char, ByVal chrSortAD2 As Char, ByVal chrSortAD3 As Char, ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' Receives the new absolute total, not an increment; UserOperator adds the increment to
        ''' the stored value before calling.
        ''' </summary>
        Public MustOverride Function UpdatePagesCurrent(ByVal strSerialNo As String, ByVal intNewPagesCurrent As Integer, ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' Also takes an absolute total, which UserOperator builds from PagesLimitPrinted plus the
        ''' pages to add.
        ''' </summary>
        Public MustOverride Function UpdatePagesPrinted(ByVal strUserSerialNo As String, ByVal intNewPagesPrinted As Integer, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function UpdateUserRoleApprover(ByVal strSerialNo As String, ByVal chrRole As Char, ByVal strApproverSerialNo As String, ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' Takes both the old and new passwords, so any comparison with the old one is left to the
        ''' implementation. UserOperator has already cut the new one with a limit of 256.
        ''' </summary>
        Public MustOverride Function UpdateUserPassword(ByVal strSerialNo As String, ByVal strOldPassword As String, ByVal strNewPassword As String, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function ResetUsers(ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' The integers come in the order intPLD, intPLA, intPLP, ahead of the serial number, as
        ''' UserOperator passes them.
        ''' </summary>
        Public MustOverride Function SetLimitationSettingsPerUser(ByVal intPLD As Integer, ByVal intPLA As Integer, ByVal intPLP As Integer, ByVal strUserSerialNo As String, ByVal strCurSessionID As String) As Boolean
#End Region

#Region "JobInfo"
        ''' <summary>
        ''' Job lookups come in families keyed by user serial number, approver serial number or
        ''' group code. Each takes the same date strings, event ID array, one sort-by character, one
        ''' direction character and search words.
        ''' </summary>
        Public MustOverride Function GetJobInfoByJobID(ByVal intJobID As Integer, ByVal strCurSessionID As String) As DataSet


        Public MustOverride Function GetJobInfoByUserSerialNoAndStartTime(ByVal strUserSerialNo As String, ByVal strIPAddress As String, ByVal strStartTime As String, ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' The plain ForCSV variants return a DataSet to the caller. The _New ForCSV variants take
        ''' a file name and a column-heading flag and report only success as a Boolean.
        ''' </summary>
        Public MustOverride Function GetJobInfoBySerialNoForCSV(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetJobInfoBySerialNoForCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function GetJobInfoBySerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' The _New variant adds a Long top value after the session ID, named intTop here though
        ''' typed Long.
        ''' </summary>
        Public MustOverride Function GetJobInfoBySerialNo_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal intTop As Long) As DataSet

        ''' <summary>
        ''' Takes the same filter and sort parameters as GetJobInfoBySerialNo, so a count and the
        ''' matching fetch can be built from one set of arguments.
        ''' </summary>
        Public MustOverride Function CountJobInfoBySerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Long


        Public MustOverride Function GetJobInfoByAppSerialNoForCSV(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetJobInfoByAppSerialNoForCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function GetJobInfoByAppSerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetJobInfoByAppSerialNo_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal lngTop As Long) As DataSet

        Public MustOverride Function CountJobInfoByAppSerialNo(ByVal strFromDate As String, ByVal strToDate As String, ByVal strAppSerialNo As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Long

        Public MustOverride Function GetJobInfoByAdmin(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetJobInfoByAdmin_New(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String, ByVal lngTop As Long) As DataSet

        ''' <summary>
        ''' Unlike the other exports, this takes a ready SQL string instead of filter fields, and
        ''' its session parameter is named strSessionID.
        ''' </summary>
        Public MustOverride Function ExportToCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, ByVal strSQL As String, ByVal strSessionID As String) As Boolean

        Public MustOverride Function CountJobInfoByAdmin(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Long

        Public MustOverride Function GetJobInfoByAdminForCSV(ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetJobInfoByAdminForCSV_New(ByVal exportcolumnheadings As Boolean, ByVal strFileName As String, ByVal strFromDate As String, ByVal strToDate As String, ByVal strGroupCode As String, ByVal intEventIDs() As Integer, ByVal chrSortBy As Char, ByVal chrSortAD As Char, ByVal strSearchWords As String, ByVal strCurSessionID As String) As Boolean


        ''' <summary>
        ''' Records one job in a single call with 34 parameters. They cover job IDs, user, client
        ''' machine and network details, times as strings, document and paper details, and print
        ''' options as Char flags. They also include intEventID, intPagesCurrent, approver and
        ''' version strings, a description and the session ID.
        ''' </summary>
        Public MustOverride Function InsertJobInfo(ByVal intLCJobID As Integer, ByVal intPbPJobID As Integer, ByVal strUserSerialNo As String, ByVal strUserName As String, ByVal strComputerName As String, ByVal strIPAddress As String, ByVal strHostname As String, ByVal strMACAddress As String, ByVal strStartTime As String, ByVal strEventTime As String, ByVal strEndTime As String, ByVal strDocumentName As String, ByVal intPages As Integer, ByVal strPaperName As String, ByVal strPaperSize As String, ByVal chrColor As Char, ByVal chrDuplex As Char, ByVal intCopies As Integer, ByVal strPrinterName As String, ByVal strPortName As String, ByVal strApplication As String, ByVal strOS As String, ByVal chrHeader As Char, ByVal chrFooter As Char, ByVal chrWaterMark As Char, ByVal chrDHI As Char, ByVal intEventID As Integer, ByVal intPagesCurrent As Integer, ByVal strApproverName As String, ByVal strSoftwareVersion As String, ByVal strSettingVersion As String, ByVal chrLocalLog As Char, ByVal strDescription As String, ByVal strCurSessionID As String) As Boolean


        ''' <summary>
        ''' Dates are passed as strings, as everywhere in this contract, so the format must match
        ''' between caller and implementation.
        ''' </summary>
        Public MustOverride Function DeleteJobInfoByDate(ByVal strFromDate As String, ByVal strToDate As String, ByVal strCurSessionID As String) As Boolean

#End Region

#Region "SystemSettings"
        ''' <summary>
        ''' Returns the current settings as a DataSet. The updates below change web timeout and
        ''' contact, the LDAP fields and the LOP schedule in separate calls.
        ''' </summary>
        Public MustOverride Function GetCurrentSetting(ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function UpdateSysSetting(ByVal intWebTimeout As Integer, ByVal strWebContact As String, ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' Takes both the new and the old date-time strings.
        ''' </summary>
        Public MustOverride Function SetResetDateTimeSysSetting(ByVal strNewDateTime As String, ByVal strOldDateTime As String, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function UpdateLDAPSetting(ByVal strLDAPServerHostname As String, ByVal intLDAPServerPortNumber As Integer, ByVal intLDAPServerProtocolVersion As Integer, ByVal strLDAPServerBaseDN As String, ByVal intLDAPServerAuthMethod As Integer, ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' blnChange comes after the session ID, the only non-Top parameter placed there.
        ''' </summary>
        Public MustOverride Function UpdateLOPSetting(ByVal intEnabled As Integer, ByVal intType As Integer, ByVal strTime As String, ByVal strDateTime As String, ByVal intDate1 As Integer, ByVal intInterval As Integer, ByVal strCurSessionID As String, ByVal blnChange As Boolean) As Boolean

        ''' <summary>
        ''' Returns the message for one event ID as a String, while GetEventMessages returns all of
        ''' them as a DataSet.
        ''' </summary>
        Public MustOverride Function GetEventMessageByEventID(ByVal intEventID As Integer, ByVal strCurSessionID As String) As String

        Public MustOverride Function GetEventMessages(ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' Maps search words to an Integer array of event IDs, the same shape the job queries take
        ''' as intEventIDs, so the result can be passed straight to them.
        ''' </summary>
        Public MustOverride Function GetEventIDContainSearchWord(ByVal strSearchWords As String, ByVal strCurSessionID As String) As Integer()

        Public MustOverride Function GetPrinters(ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetPrintersWithOrder(ByVal intSortBy As Integer, ByVal chrAD As Char, ByVal strCurSessionID As String) As DataSet

        Public MustOverride Function GetPrinterSettings(ByVal strPrinterName As String, ByVal strCurSessionID As String) As DataSet

        ''' <summary>
        ''' Reports whether the printers table exists, so callers can check before using the printer
        ''' members.
        ''' </summary>
        Public MustOverride Function CheckPrintersTableExist(ByVal strCurSessionID As String) As Boolean

        ''' <summary>
        ''' Takes both the old and new printer names with the print and limitation flags as
        ''' Booleans, while AddPrinter below takes the same two flags as Chars.
        ''' </summary>
        Public MustOverride Function UpdatePrinter(ByVal strOldPrinter As String, ByVal strNewPrinter As String, ByVal blnPrint As Boolean, ByVal blnLimitation As Boolean, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function AddPrinter(ByVal strPrinterName As String, ByVal chrPrint As Char, ByVal chrLimitation As Char, ByVal strCurSessionID As String) As Boolean

        Public MustOverride Function DeletePrinter(ByVal strPrinterName As String, ByVal strCurSessionID As String) As Boolean
#End Region

    End Class

End Namespace
