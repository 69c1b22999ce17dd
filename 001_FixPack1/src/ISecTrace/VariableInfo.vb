' Holds one traced variable's name, value and recording time. TraceOperator prints these as one
' row in a method block.
Namespace ISecTrace
Public Class VariableInfo

    Private strNameOfVariable As String = ""
    Private objValueOfVariable As Object = Nothing
    ''' <summary>
    ''' Defaults to the creation time when the parameterless constructor is used.
    ''' </summary>
    Private dtmTimeOfVariable As Date = Now

    Public Property NameOfVariable() As String
        Get
            Return strNameOfVariable
        End Get
        Set(ByVal strValue As String)
            strNameOfVariable = strValue
        End Set
    End Property

    Public Property TimeOfVariable() As Date
        Get
            Return dtmTimeOfVariable
        End Get
        Set(ByVal dtmValue As Date)
            dtmTimeOfVariable = dtmValue
        End Set
    End Property

    Public Property ValueOfVariable() As Object
        Get
            Return objValueOfVariable
        End Get
        Set(ByVal objValue As Object)
            objValueOfVariable = objValue
        End Set
    End Property
    Public Sub New()

    End Sub
    Public Sub New(ByVal dtmTime As Date, ByVal strName As String, ByVal objValue As Object)

        dtmTimeOfVariable = dtmTime
        objValueOfVariable = objValue
        strNameOfVariable = strName
    End Sub

End Class
End Namespace
