' Carries a registry key path, a value name and value data as a plain holder; it reads and writes
' no registry itself. The three constructors fill one, two or all three of these, and whatever is
' not given stays Nothing until its property is set.
Option Strict On
Option Explicit On

Namespace Common

Public Class UserRegistryKey
    Private pstrPath As String
    Private pstrValueName As String
    Private pstrValueData As Object
    Private pblnSuccess As Boolean

    Public Sub New(ByVal keyPath As String)
        pstrPath = keyPath
    End Sub

    Public Sub New(ByVal keyPath As String, ByVal keyValueName As String)
        pstrPath = keyPath
        pstrValueName = keyValueName
    End Sub

    Public Sub New(ByVal keyPath As String, ByVal keyValueName As String, ByVal keyValueData As Object)
        pstrPath = keyPath
        pstrValueName = keyValueName
        pstrValueData = keyValueData
    End Sub

    Public Property KeyPath() As String
        Get
            Return pstrPath
        End Get
        Set(ByVal Value As String)
            pstrPath = Value
        End Set

    End Property

    Public Property KeyValueName() As String
        Get
            Return pstrValueName
        End Get
        Set(ByVal Value As String)
            pstrValueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so the data can be a string, a number or any other value a registry value
    ''' may hold.
    ''' </summary>
    Public Property KeyValueData() As Object
        Get
            Return pstrValueData
        End Get
        Set(ByVal Value As Object)
            pstrValueData = Value
        End Set
    End Property

End Class

End Namespace
