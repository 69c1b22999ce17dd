' Holds the trace record for one method call: its name, start and end times, and a growing array
' of variable snapshots. Callers append snapshots through SetVariable and read them back through
' GetArrayOfVariable.
Namespace ISecTrace
Public Class TraceInfo

    Private dtmStartTime As DateTime
    Private dtmEndTime As DateTime
    Private arrVariable() As VariableInfo

    Private Shared iCount As Integer = 0


    Public Sub New()
        ' Slot 0 starts as Nothing and is never filled, so the array returned by
        ' GetArrayOfVariable always has one more element than the number of variables added.
        ReDim arrVariable(0)
        dtmStartTime = Now
        dtmEndTime = Now
    End Sub

    Private strMethodName As String = ""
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
            Return arrVariable
        End Get
    End Property

    Public WriteOnly Property SetVariable() As VariableInfo
        Set(ByVal Value As VariableInfo)
            If Not arrVariable Is Nothing Then
                ' The count is recomputed from the array length on every set, so the shared field
                ' holds no lasting per-instance meaning.
                iCount = arrVariable.Length - 1
                ReDim Preserve arrVariable(iCount + 1)
                With Value
                    ' The three fields are copied into a new VariableInfo, so later changes to the
                    ' passed object do not alter the stored entry.
                    arrVariable(iCount + 1) = New VariableInfo
                    arrVariable(iCount + 1).NameOfVariable = .NameOfVariable
                    arrVariable(iCount + 1).TimeOfVariable = .TimeOfVariable
                    arrVariable(iCount + 1).ValueOfVariable = .ValueOfVariable
                End With

            End If
        End Set
    End Property

End Class
End Namespace
