' Holds one user's account data as plain properties: serial number, group code, name, password,
' email, page counters and limits, an approver serial number and two single-character flags. No
' property validates its input or is linked to another, so setters accept any value, including
' empty strings and negative counts.
Namespace BU.UserManagement
    Public Class UserInfo
        Private strSerialNo As String = ""
        Private strGroupCode As String = ""
        Private strUserName As String = ""
        Private strPassword As String = ""
        Private strEmail As String = ""
        ''' <summary>
        ''' PagesCurrent starts at 0 explicitly; the three limit fields below have no initializer
        ''' and also start at the Integer default of 0, so a new instance has every count and limit
        ''' at zero.
        ''' </summary>
        Private intPagesCurrent As Integer = 0
        Private intPagesLimitDefault As Integer
        Private intPagesLimitAdded As Integer
        Private intPagesLimitPrinted As Integer
        ''' <summary>
        ''' Stores a serial number as a string; nothing in the class checks it against any user.
        ''' </summary>
        Private strApproverSerialNo As String = ""
        ''' <summary>
        ''' NoLimitation and Role each hold one Char; a new instance leaves NoLimitation at the Char
        ''' default, ChrW(0).
        ''' </summary>
        Private chrNoLimitation As Char
        Private chrRole As Char = ""

        Public Property SerialNo() As String
            Get
                Return strSerialNo
            End Get
            Set(ByVal Value As String)
                strSerialNo = Value
            End Set
        End Property
        Public Property GroupCode() As String
            Get
                Return strGroupCode
            End Get
            Set(ByVal Value As String)
                strGroupCode = Value
            End Set
        End Property
        Public Property UserName() As String
            Get
                Return strUserName
            End Get
            Set(ByVal Value As String)
                strUserName = Value
            End Set
        End Property
        Public Property Password() As String
            Get
                Return strPassword
            End Get
            Set(ByVal Value As String)
                strPassword = Value
            End Set
        End Property
        Public Property Email() As String
            Get
                Return strEmail
            End Get
            Set(ByVal Value As String)
                strEmail = Value
            End Set
        End Property
        ''' <summary>
        ''' The setters assign directly with no bounds checks, so PagesCurrent may exceed any limit
        ''' or go negative.
        ''' </summary>
        Public Property PagesCurrent() As Integer
            Get
                Return intPagesCurrent
            End Get
            Set(ByVal Value As Integer)
                intPagesCurrent = Value
            End Set
        End Property
        Public Property PagesLimitDefault() As Integer
            Get
                Return intPagesLimitDefault
            End Get
            Set(ByVal Value As Integer)
                intPagesLimitDefault = Value
            End Set
        End Property
        Public Property PagesLimitAdded() As Integer
            Get
                Return intPagesLimitAdded
            End Get
            Set(ByVal Value As Integer)
                intPagesLimitAdded = Value
            End Set
        End Property
        Public Property PagesLimitPrinted() As Integer
            Get
                Return intPagesLimitPrinted
            End Get
            Set(ByVal Value As Integer)
                intPagesLimitPrinted = Value
            End Set
        End Property
        Public Property ApproverSerialNo() As String
            Get
                Return strApproverSerialNo
            End Get
            Set(ByVal Value As String)
                strApproverSerialNo = Value
            End Set
        End Property
        Public Property NoLimitation() As Char
            Get
                Return chrNoLimitation
            End Get
            Set(ByVal Value As Char)
                chrNoLimitation = Value
            End Set
        End Property
        Public Property Role() As Char
            Get
                Return chrRole
            End Get
            Set(ByVal Value As Char)
                chrRole = Value
            End Set
        End Property
    End Class
End Namespace
