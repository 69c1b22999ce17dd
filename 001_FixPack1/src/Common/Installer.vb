' Holds a source path, a destination path and success flags for the install and copy-and-rename
' steps as plain state. It does no file work itself: the flags change only through their property
' setters, and SourcePath is read back exactly as it was last set.
Option Strict On
Option Explicit On

Namespace Common

Public Class Installer

    Private strDesPath As String
    Private strSouPath As String
    Private blnSuccessInstall As Boolean
    Private blnSuccessRemove As Boolean
    Private blnSuccessCopyAndRename As Boolean

    ''' <summary>
    ''' With only a destination given, SourcePath stays Nothing until it is assigned through its
    ''' property.
    ''' </summary>
    Public Sub New(ByVal Destination As String)
        Me.strDesPath = Destination
    End Sub

    Public Sub New(ByVal Source As String, ByVal Destination As String)
        Me.strDesPath = Destination
        strSouPath = Source
    End Sub

    Public Property DestinationPath() As String
        Get
            Return strDesPath
        End Get
        Set(ByVal Value As String)
            strDesPath = Value
        End Set
    End Property

    Public Property SourcePath() As String
        Get
            Return Me.strSouPath
        End Get
        Set(ByVal Value As String)
            Me.strSouPath = Value
        End Set
    End Property

    Public Property SuccessInstall() As Boolean

        Get
            Return Me.blnSuccessInstall
        End Get

        Set(ByVal Value As Boolean)
            Me.blnSuccessInstall = Value
        End Set

    End Property

    Public Property SuccessCopyAndRename() As Boolean

        Get
            Return Me.blnSuccessCopyAndRename
        End Get

        Set(ByVal Value As Boolean)
            Me.blnSuccessCopyAndRename = Value
        End Set

    End Property

End Class

End Namespace
