' Carries the details of one print job as a mutable record of private fields. Each field is
' exposed through a read-write property that stores and returns the value unchanged. No setter
' validates or converts anything, and instances share no state, so each object is filled and read
' by its caller. Fields start at fixed defaults: 0 for numbers, empty text for strings, the
' character 1 for color and duplex, and the character 0 for the remaining single-character flags.
Imports System
Namespace BU.JobManagement

Public Class JobInfo

    ''' <summary>
    ''' The three job identifiers are independent, since nothing here ties one to another, and each
    ''' starts at 0 until set.
    ''' </summary>
    Private intJobID As Integer = 0
    Private intLCJobID As Integer = 0
    Private intPbPJobID As Integer = 0
    ''' <summary>
    ''' User and machine fields begin as empty strings, but a setter given Nothing stores Nothing,
    ''' so readers cannot rely on a non-null value.
    ''' </summary>
    Private strUserSerialNo As String = ""
    Private strUserName As String = ""
    Private strComputerName As String = ""
    Private strIPAddress As String = ""
    Private strHostname As String = ""
    Private strMACAddress As String = ""
    ''' <summary>
    ''' Times are kept as plain text in whatever format the caller writes, and no order is enforced
    ''' between start, event and end.
    ''' </summary>
    Private strStartTime As String = ""
    Private strEventTime As String = ""
    Private strEndTime As String = ""
    Private strDocumentName As String = ""
    ''' <summary>
    ''' The page count is not checked against PagesCurrent or Copies.
    ''' </summary>
    Private intPages As Integer = 0
    Private strPaperName As String = ""
    Private strPaperSize As String = ""
    ''' <summary>
    ''' Color and duplex default to the character 1, unlike the other flag fields, which default to
    ''' 0.
    ''' </summary>
    Private chrColor As Char = "1"
    Private chrDuplex As Char = "1"
    ''' <summary>
    ''' Copies starts at 0, not 1, until a caller sets it.
    ''' </summary>
    Private intCopies As Integer = 0
    Private strPrinterName As String = ""
    Private strPortName As String = ""
    Private strApplication As String = ""
    Private strOS As String = ""
    ''' <summary>
    ''' Single-character flags that default to the character 0.
    ''' </summary>
    Private chrHeader As Char = "0"
    Private chrFooter As Char = "0"
    Private chrWaterMark As Char = "0"
    Private chrDHI As Char = "0"
    ''' <summary>
    ''' Event number for the job, 0 until assigned.
    ''' </summary>
    Private intEventID As Integer = 0
    Private intPagesCurrent As Integer = 0
    ''' <summary>
    ''' Approver and version texts start empty and are never filled in by this class itself.
    ''' </summary>
    Private strApproverName As String = ""
    Private strSoftwareVersion As String = ""
    Private strSettingVersion As String = ""
    ''' <summary>
    ''' Another single-character flag that defaults to 0.
    ''' </summary>
    Private chrLocalLog As Char = "0"
    Private strDescription As String = ""

    ''' <summary>
    ''' Summary of JobID.
    ''' </summary>
    Public Property JobID() As Integer

        Get
            ' Returns whatever was last assigned, which is 0 for a new instance.
            Return intJobID
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer is accepted, including 0 or negative values.
            intJobID = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of LCJobID.
    ''' </summary>
    Public Property LCJobID() As Integer

        Get
            Return intLCJobID
        End Get
        Set(ByVal Value As Integer)
            ' No check links this ID to JobID, so the two can be set independently.
            intLCJobID = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PbPJobID.
    ''' </summary>
    Public Property PbPJobID() As Integer

        Get
            Return intPbPJobID
        End Get
        Set(ByVal Value As Integer)
            ' Stored as given, with no range check.
            intPbPJobID = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of UserSerialNo.
    ''' </summary>
    Public Property UserSerialNo() As String

        Get
            Return strUserSerialNo
        End Get
        Set(ByVal Value As String)
            ' Stores Nothing or any text as is, with no trimming or length limit.
            strUserSerialNo = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of UserName.
    ''' </summary>
    Public Property UserName() As String

        Get
            Return strUserName
        End Get
        Set(ByVal Value As String)
            ' Stored without trimming, so surrounding spaces are kept.
            strUserName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of ComputerName.
    ''' </summary>
    Public Property ComputerName() As String

        Get
            Return strComputerName
        End Get
        Set(ByVal Value As String)
            strComputerName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of IPAddress.
    ''' </summary>
    Public Property IPAddress() As String

        Get
            Return strIPAddress
        End Get
        Set(ByVal Value As String)
            ' The address text is not parsed or validated, so any string is accepted.
            strIPAddress = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Hostname.
    ''' </summary>
    Public Property Hostname() As String

        Get
            Return strHostname
        End Get
        Set(ByVal Value As String)
            strHostname = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of MACAddress.
    ''' </summary>
    Public Property MACAddress() As String

        Get
            Return strMACAddress
        End Get
        Set(ByVal Value As String)
            ' There is no format check, so any separator style or letter case is kept as written.
            strMACAddress = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of StartTime.
    ''' </summary>
    Public Property StartTime() As String

        Get
            Return strStartTime
        End Get
        Set(ByVal Value As String)
            ' Any text is stored, and the getter returns it unchanged rather than as a parsed
            ' time.
            strStartTime = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of EventTime.
    ''' </summary>
    Public Property EventTime() As String

        Get
            Return strEventTime
        End Get
        Set(ByVal Value As String)
            ' Like StartTime, this keeps the caller's text verbatim.
            strEventTime = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of EndTime.
    ''' </summary>
    Public Property EndTime() As String

        Get
            Return strEndTime
        End Get
        Set(ByVal Value As String)
            ' Not compared with StartTime, so an end before the start is accepted.
            strEndTime = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of DocumentName.
    ''' </summary>
    Public Property DocumentName() As String

        Get
            Return strDocumentName
        End Get
        Set(ByVal Value As String)
            strDocumentName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Pages.
    ''' </summary>
    Public Property Pages() As Integer

        Get
            ' Returns the stored count, which is 0 until set.
            Return intPages
        End Get
        Set(ByVal Value As Integer)
            ' Negative counts are accepted, since the setter stores any Integer.
            intPages = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PaperName.
    ''' </summary>
    Public Property PaperName() As String

        Get
            Return strPaperName
        End Get
        Set(ByVal Value As String)
            strPaperName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PaperSize.
    ''' </summary>
    Public Property PaperSize() As String

        Get
            Return strPaperSize
        End Get
        Set(ByVal Value As String)
            strPaperSize = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Color.
    ''' </summary>
    Public Property Color() As Char

        Get
            Return chrColor
        End Get
        Set(ByVal Value As Char)
            ' Accepts any character, not only 0 or 1; the default is 1.
            chrColor = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Duplex.
    ''' </summary>
    Public Property Duplex() As Char

        Get
            Return chrDuplex
        End Get
        Set(ByVal Value As Char)
            ' Also defaults to 1 and accepts any character.
            chrDuplex = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Copies.
    ''' </summary>
    Public Property Copies() As Integer

        Get
            Return intCopies
        End Get
        Set(ByVal Value As Integer)
            ' There is no minimum: 0, the default, and negative values are stored as given.
            intCopies = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PrinterName.
    ''' </summary>
    Public Property PrinterName() As String

        Get
            Return strPrinterName
        End Get
        Set(ByVal Value As String)
            strPrinterName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PortName.
    ''' </summary>
    Public Property PortName() As String

        Get
            Return strPortName
        End Get
        Set(ByVal Value As String)
            strPortName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Application.
    ''' </summary>
    Public Property Application() As String

        Get
            Return strApplication
        End Get
        Set(ByVal Value As String)
            strApplication = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of OS.
    ''' </summary>
    Public Property OS() As String

        Get
            Return strOS
        End Get
        Set(ByVal Value As String)
            strOS = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Header.
    ''' </summary>
    Public Property Header() As Char

        Get
            Return chrHeader
        End Get
        Set(ByVal Value As Char)
            ' Defaults to the character 0, and any character is stored.
            chrHeader = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Footer.
    ''' </summary>
    Public Property Footer() As Char

        Get
            Return chrFooter
        End Get
        Set(ByVal Value As Char)
            chrFooter = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of WaterMark.
    ''' </summary>
    Public Property WaterMark() As Char

        Get
            Return chrWaterMark
        End Get
        Set(ByVal Value As Char)
            chrWaterMark = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of DHI.
    ''' </summary>
    Public Property DHI() As Char

        Get
            Return chrDHI
        End Get
        Set(ByVal Value As Char)
            chrDHI = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of EventID.
    ''' </summary>
    Public Property EventID() As Integer

        Get
            Return intEventID
        End Get
        Set(ByVal Value As Integer)
            ' Stores any Integer without checking it against a list of event numbers.
            intEventID = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of PagesCurrent.
    ''' </summary>
    Public Property PagesCurrent() As Integer

        Get
            Return intPagesCurrent
        End Get
        Set(ByVal Value As Integer)
            ' Held separately from Pages, so a current count above the total is not prevented.
            intPagesCurrent = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of ApproverName.
    ''' </summary>
    Public Property ApproverName() As String

        Get
            Return strApproverName
        End Get
        Set(ByVal Value As String)
            strApproverName = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of SoftwareVersion.
    ''' </summary>
    Public Property SoftwareVersion() As String

        Get
            Return strSoftwareVersion
        End Get
        Set(ByVal Value As String)
            strSoftwareVersion = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of SettingVersion.
    ''' </summary>
    Public Property SettingVersion() As String

        Get
            Return strSettingVersion
        End Get
        Set(ByVal Value As String)
            strSettingVersion = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of LocalLog.
    ''' </summary>
    Public Property LocalLog() As Char

        Get
            Return chrLocalLog
        End Get
        Set(ByVal Value As Char)
            ' Defaults to the character 0 and accepts any character.
            chrLocalLog = Value
        End Set

    End Property

    ''' <summary>
    ''' Summary of Description.
    ''' </summary>
    Public Property Description() As String

        Get
            Return strDescription
        End Get
        Set(ByVal Value As String)
            ' Free text, stored unchanged and empty by default.
            strDescription = Value
        End Set

    End Property

End Class

End Namespace
