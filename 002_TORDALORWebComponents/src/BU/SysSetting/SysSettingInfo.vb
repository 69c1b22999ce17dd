Namespace BU.SysSetting
    ''' <summary>
    ''' Data holder for the limitation-of-printing reset settings kept in the SysSetting row.
    ''' </summary>
    Public Class SysSettingInfo
        ''' <summary>
        ''' The four string fields start as "", so a new instance returns "" rather than Nothing
        ''' until set; SysSettingOperator.GetCurrentSysSetting fills them with each column's
        ''' ToString, which also gives "" for a DBNull column.
        ''' </summary>
        Private strLimitationResetDateTime As String = ""
        ''' <summary>
        ''' Stays 0 until set. GetCurrentSysSetting assigns the row's LimitationResetType value to
        ''' it directly, so a DBNull there makes the conversion throw and that method returns
        ''' Nothing instead of a partly filled object.
        ''' </summary>
        Private intLimitationResetType As Integer
        Private strLimitationResetDate1 As String = ""
        Private intLimitationResetInterval As Integer
        Private strLimitationResetTime As String = ""
        Private strLimitationResetLastDate As String = ""

        ''' <summary>
        ''' A plain pass-through with no parsing or checking: the text keeps whatever date and time
        ''' format the SysSetting row holds, and the same holds for the other string properties
        ''' below.
        ''' </summary>
        Public Property LimitationResetDateTime() As String
            Get
                Return strLimitationResetDateTime
            End Get
            Set(ByVal Value As String)
                strLimitationResetDateTime = Value
            End Set
        End Property
        Public Property LimitationResetType() As Integer
            Get
                Return intLimitationResetType
            End Get
            Set(ByVal Value As Integer)
                intLimitationResetType = Value
            End Set
        End Property
        Public Property LimitationResetDate1() As String
            Get
                Return strLimitationResetDate1
            End Get
            Set(ByVal Value As String)
                strLimitationResetDate1 = Value
            End Set
        End Property
        Public Property LimitationResetInterval() As Integer
            Get
                Return intLimitationResetInterval
            End Get
            Set(ByVal Value As Integer)
                intLimitationResetInterval = Value
            End Set
        End Property
        Public Property LimitationResetTime() As String
            Get
                Return strLimitationResetTime
            End Get
            Set(ByVal Value As String)
                strLimitationResetTime = Value
            End Set
        End Property
        Public Property LimitationResetLastDate() As String
            Get
                Return strLimitationResetLastDate
            End Get
            Set(ByVal Value As String)
                strLimitationResetLastDate = Value
            End Set
        End Property
    End Class
End Namespace
