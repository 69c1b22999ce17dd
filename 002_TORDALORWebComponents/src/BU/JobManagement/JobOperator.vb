' Bridges print-job records between SPSDB2Provider and JobInfo objects. The two lookups copy the
' first row of the provider's "JobInfo" table, field by field, into a new JobInfo. InsertJobInfo
' sends a JobInfo's fields back as positional arguments, and DeleteJobByDate forwards a date
' range. The two event-message lookups resolve an event ID either through the provider or by
' scanning a DataSet the caller already holds. Each method builds its own provider, so only the
' thread's error text carries over between calls, and it is written on some paths only.
Imports System.Data
Imports System.Data.SqlClient
Imports TORDALOR.Web.Components.DataAccess

Namespace BU.JobManagement

    ''' <summary>
    ''' Every method is Shared and reports failures through the m_strErr field, kept per thread, so
    ''' callers read GetError from any instance to see the last message written on their thread.
    ''' </summary>
    Public Class JobOperator

        ''' <summary>
        ''' Reads and writes the per-thread field, so setting it on one instance changes what every
        ''' instance returns on that thread.
        ''' </summary>
        Public Property GetError As String
            Get
                Return m_strErr
            End Get
            Set(ByVal Value As String)
                m_strErr = Value
            End Set
        End Property

        ''' <summary>
        ''' Being ThreadStatic, each thread starts with Nothing and sees only its own value; no
        ''' method here clears it before a call, so an old message stays until a later call on the
        ''' same thread overwrites it.
        ''' </summary>
        <ThreadStatic()> Private Shared m_strErr As String

        ''' <summary>
        ''' If the lookup or any column copy throws, this returns Nothing, and the provider's
        ''' message and the exception's go into m_strErr.
        ''' </summary>
        Public Shared Function GetJobInfoByID(ByVal intJobID As Integer, ByVal strCurSessionID As String) As JobInfo
            Dim objJobInfo As New JobInfo
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                ' Rows(0) throws when no job matches the ID, so an unknown ID ends in the Catch
                ' and returns Nothing rather than an empty JobInfo; the same happens if the
                ' DataSet has no table named "JobInfo".
                Dim row As DataRow = objSPSDB2Provider.GetJobInfoByJobID(intJobID, strCurSessionID).Tables("JobInfo").Rows(0)
                ' Each cell is an Object converted at run time to the property's type; one cell
                ' that cannot convert, such as DBNull going into a String or numeric property,
                ' throws and discards every field already copied.
                objJobInfo.JobID = row("JobID")
                objJobInfo.UserSerialNo = row("UserSerialNo")
                objJobInfo.LCJobID = row("LCJobID")
                objJobInfo.PbPJobID = row("PbPJobID")
                objJobInfo.UserName = row("UserName")
                objJobInfo.ComputerName = row("ComputerName")
                objJobInfo.IPAddress = row("IPAddress")
                objJobInfo.Hostname = row("Hostname")
                objJobInfo.MACAddress = row("MACAddress")
                objJobInfo.StartTime = row("StartTime")
                objJobInfo.EventTime = row("EventTime")
                objJobInfo.EndTime = row("EndTime")
                objJobInfo.DocumentName = row("DocumentName")
                objJobInfo.Pages = row("Pages")
                objJobInfo.PaperName = row("PaperName")
                objJobInfo.PaperSize = row("PaperSize")
                objJobInfo.Color = row("Color")
                objJobInfo.Duplex = row("Duplex")
                objJobInfo.Copies = row("Copies")
                objJobInfo.PrinterName = row("PrinterName")
                objJobInfo.PortName = row("PortName")
                objJobInfo.Application = row("Application")
                objJobInfo.OS = row("OS")
                objJobInfo.Header = row("Header")
                objJobInfo.Footer = row("Footer")
                objJobInfo.WaterMark = row("WaterMark")
                objJobInfo.DHI = row("DHI")
                objJobInfo.EventID = row("EventID")
                objJobInfo.PagesCurrent = row("PagesCurrent")
                objJobInfo.ApproverName = row("ApproverName")
                objJobInfo.SoftwareVersion = row("SoftwareVersion")
                objJobInfo.SettingVersion = row("SettingVersion")
                objJobInfo.LocalLog = row("LocalLog")
                objJobInfo.Description = row("Description")
            Catch ex As Exception
                ' The provider's message and the exception's are joined with no separator, so the
                ' two read as one run of text.
                m_strErr = "Error!!!! from Operator... " & objSPSDB2Provider.GetErrMsg & ex.Message
                Return Nothing
            End Try
            Return objJobInfo
        End Function

        ''' <summary>
        ''' Unlike GetJobInfoByID, a search with no matching row is not an error: it returns the
        ''' freshly built, unfilled JobInfo and leaves m_strErr as it was, while a match also sets
        ''' m_strErr to "Successful!".
        ''' </summary>
        Public Shared Function GetJobInfoByUserSerialNoAndStartTime(ByVal strSerialNo As String, ByVal strIPAddress As String, ByVal strStartTime As String, ByVal strCurSessionID As String) As JobInfo
            Dim objJobInfo As New JobInfo
            Dim objSPSDB2Provider As New SPSDB2Provider
            Dim objDataSet As DataSet
            Try
                objDataSet = objSPSDB2Provider.GetJobInfoByUserSerialNoAndStartTime(strSerialNo, strIPAddress, strStartTime, strCurSessionID)
                ' Checking the row count first keeps an empty result out of the Catch; if several
                ' rows match, only the first is used.
                If objDataSet.Tables("JobInfo").Rows.Count > 0 Then
                    Dim row As DataRow = objDataSet.Tables("JobInfo").Rows(0)
                    objJobInfo.JobID = row("JobID")
                    objJobInfo.UserSerialNo = row("UserSerialNo")
                    objJobInfo.LCJobID = row("LCJobID")
                    objJobInfo.PbPJobID = row("PbPJobID")
                    objJobInfo.UserName = row("UserName")
                    objJobInfo.ComputerName = row("ComputerName")
                    objJobInfo.IPAddress = row("IPAddress")
                    objJobInfo.Hostname = row("Hostname")
                    objJobInfo.MACAddress = row("MACAddress")
                    objJobInfo.StartTime = row("StartTime")
                    objJobInfo.EventTime = row("EventTime")
                    objJobInfo.EndTime = row("EndTime")
                    objJobInfo.DocumentName = row("DocumentName")
                    objJobInfo.Pages = row("Pages")
                    objJobInfo.PaperName = row("PaperName")
                    objJobInfo.PaperSize = row("PaperSize")
                    objJobInfo.Color = row("Color")
                    objJobInfo.Duplex = row("Duplex")
                    objJobInfo.Copies = row("Copies")
                    objJobInfo.PrinterName = row("PrinterName")
                    objJobInfo.PortName = row("PortName")
                    objJobInfo.Application = row("Application")
                    objJobInfo.OS = row("OS")
                    objJobInfo.Header = row("Header")
                    objJobInfo.Footer = row("Footer")
                    objJobInfo.WaterMark = row("WaterMark")
                    objJobInfo.DHI = row("DHI")
                    objJobInfo.EventID = row("EventID")
                    objJobInfo.PagesCurrent = row("PagesCurrent")
                    objJobInfo.ApproverName = row("ApproverName")
                    objJobInfo.SoftwareVersion = row("SoftwareVersion")
                    objJobInfo.SettingVersion = row("SettingVersion")
                    objJobInfo.LocalLog = row("LocalLog")
                    objJobInfo.Description = row("Description")
                    m_strErr = "Successful!"
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & objSPSDB2Provider.GetErrMsg & ex.Message
                Return Nothing
            End Try
            Return objJobInfo
        End Function

        ''' <summary>
        ''' Sends 33 JobInfo fields plus the session ID to the provider by position, so their order
        ''' must match the provider's parameter list; JobID, which both lookups read, is not among
        ''' them. A False from the provider returns False with m_strErr untouched, and a thrown
        ''' exception, including one from a Nothing objJobInfo, records only the provider's message,
        ''' not the exception's.
        ''' </summary>
        Public Shared Function InsertJobInfo(ByVal objJobInfo As JobInfo, ByVal strCurSessionID As String) As Boolean
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                If objSPSDB2Provider.InsertJobInfo( _
                    objJobInfo.LCJobID, _
                    objJobInfo.PbPJobID, _
                    objJobInfo.UserSerialNo, _
                    objJobInfo.UserName, _
                    objJobInfo.ComputerName, _
                    objJobInfo.IPAddress, _
                    objJobInfo.Hostname, _
                    objJobInfo.MACAddress, _
                    objJobInfo.StartTime, _
                    objJobInfo.EventTime, _
                    objJobInfo.EndTime, _
                    objJobInfo.DocumentName, _
                    objJobInfo.Pages, _
                    objJobInfo.PaperName, _
                    objJobInfo.PaperSize, _
                    objJobInfo.Color, _
                    objJobInfo.Duplex, _
                    objJobInfo.Copies, _
                    objJobInfo.PrinterName, _
                    objJobInfo.PortName, _
                    objJobInfo.Application, _
                    objJobInfo.OS, _
                    objJobInfo.Header, _
                    objJobInfo.Footer, _
                    objJobInfo.WaterMark, _
                    objJobInfo.DHI, _
                    objJobInfo.EventID, _
                    objJobInfo.PagesCurrent, _
                    objJobInfo.ApproverName, _
                    objJobInfo.SoftwareVersion, _
                    objJobInfo.SettingVersion, _
                    objJobInfo.LocalLog, _
                    objJobInfo.Description, _
                    strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error!!!! from Operator... " & objSPSDB2Provider.GetErrMsg
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Both dates reach the provider as the caller's unparsed strings, so their format is
        ''' whatever the provider accepts; on an exception the message starts with "Error: " instead
        ''' of the prefix the other methods use.
        ''' </summary>
        Public Shared Function DeleteJobByDate(ByVal strFromDate As String, ByVal strToDate As String, ByVal strCurSessionID As String) As Boolean
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                If objSPSDB2Provider.DeleteJobInfoByDate(strFromDate, strToDate, strCurSessionID) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                m_strErr = "Error: " & objSPSDB2Provider.GetErrMsg
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Any exception yields Nothing without touching m_strErr, so a failed lookup and a
        ''' provider that itself returned Nothing look the same to the caller.
        ''' </summary>
        Public Shared Function GetEventMessageByEventID(ByVal intEventID As Integer, ByVal strCurSessionID As String) As String
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                Return objSPSDB2Provider.GetEventMessageByEventID(intEventID, strCurSessionID)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads from a DataSet the caller already loaded instead of the provider: rows of its
        ''' "EventMessage" table are scanned in order, and the first whose EventID equals intEventID
        ''' supplies its MessageWeb text. With EventIDs 5, 7 and 7 and intEventID 7, the second
        ''' row's message is returned. No match returns an empty string, whereas a Nothing DataSet,
        ''' a missing table or an EventID cell that cannot be compared gives Nothing.
        ''' </summary>
        Public Shared Function GetEventMessageByEventID_New(ByVal intEventID As Integer, ByVal objDataSet As DataSet) As String
            Dim strEventName As String = ""
            Dim i As Integer = 0
            Try
                For i = 0 To objDataSet.Tables("EventMessage").Rows.Count - 1
                    If intEventID = objDataSet.Tables("EventMessage").Rows(i)("EventID") Then
                        strEventName = objDataSet.Tables("EventMessage").Rows(i)("MessageWeb").ToString
                        Exit For
                    End If
                Next
                Return strEventName
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
