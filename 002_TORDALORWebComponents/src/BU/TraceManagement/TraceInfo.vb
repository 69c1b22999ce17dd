' Records one method's trace: the constructor stamps both times with the current time and
' allocates a one-element variable array, and SetVariable appends copies to that array. Index 0 is
' never written by SetVariable, so readers of GetArrayOfVariable see it first.
Namespace BU.TraceManagement
    ''' <summary>
    ''' One method's trace data: its start and end times, its name and the variables recorded for it.
    ''' </summary>
    Public Class TraceInfo

        Private dtmStartTime As DateTime
        Private dtmEndTime As DateTime
        Private arrVariable() As VariableInfo
        Private strMethodName As String = ""

        Public Sub New()
            ' An upper bound of 0 gives a length-1 array, so the first SetVariable writes index 1.
            ReDim arrVariable(0)
            dtmStartTime = Now
            dtmEndTime = Now
        End Sub

        Public Property StartDateTime() As DateTime
            Get
                Return dtmStartTime
            End Get
            Set(ByVal Value As DateTime)
                dtmStartTime = Value
            End Set
        End Property

        Public Property EndDateTime() As DateTime
            Get
                Return dtmEndTime
            End Get
            Set(ByVal Value As DateTime)
                dtmEndTime = Value
            End Set
        End Property

        Public Property MethodName() As String
            Get
                Return strMethodName
            End Get
            Set(ByVal Value As String)
                strMethodName = Value
            End Set
        End Property

        Public ReadOnly Property GetArrayOfVariable() As VariableInfo()
            Get
                ' This returns the field itself rather than a copy, so changes to its elements
                ' show here.
                Return arrVariable
            End Get
        End Property

        Public WriteOnly Property SetVariable() As VariableInfo
            Set(ByVal Value As VariableInfo)
                Dim intLast As Integer = arrVariable.Length
                ' For example, at length 3 intLast is 3, and the array grows to indices 0 through
                ' 3 with the old items kept.
                ReDim Preserve arrVariable(intLast)
                ' The stored item is a new VariableInfo built from the given value's three
                ' members.
                arrVariable(intLast) = New VariableInfo(Value.TimeOfVariable, Value.NameOfVariable, Value.ValueOfVariable)
            End Set
        End Property

    End Class
End Namespace
