' Stand-in for System.Data.OleDb (the DB2 OLE DB provider), which this Mono does not implement.
' Compiled into the web components only off Windows (see TORDALORWebComponents.vbproj); VB then
' binds every OleDb line of DataAccess/SPSDB2Provider*.vb to these classes, which hand each command
' to the DB2 stand-in, MariaDB (stubs/start-db2.sh), through MySqlConnector. Only the members the
' provider calls are here.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Inner As MySqlConnection

        ''' <summary>
        ''' Takes the provider's DB2 string ("Location=host:port; ...; Data Source=db; User ID=u;
        ''' Password=p") and keeps the four keys MariaDB needs. DB2 treats a backslash in a literal
        ''' as a plain character, so the connection does too (NO_BACKSLASH_ESCAPES).
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
            Dim csb As New MySqlConnectionStringBuilder()
            For Each strPart As String In connectionString.Split(";"c)
                Dim intEq As Integer = strPart.IndexOf("="c)
                If intEq < 0 Then Continue For
                Dim strValue As String = strPart.Substring(intEq + 1).Trim()
                Select Case strPart.Substring(0, intEq).Trim().ToLowerInvariant()
                    Case "location"
                        Dim intColon As Integer = strValue.LastIndexOf(":"c)
                        If intColon < 0 Then
                            csb.Server = strValue
                        Else
                            csb.Server = strValue.Substring(0, intColon)
                            csb.Port = CUInt(strValue.Substring(intColon + 1))
                        End If
                    Case "data source"
                        csb.Database = strValue
                    Case "user id"
                        csb.UserID = strValue
                    Case "password"
                        csb.Password = strValue
                End Select
            Next
            csb.NoBackslashEscapes = True
            Inner = New MySqlConnection(csb.ConnectionString)
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
            Using cmd As New MySqlCommand("SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES')", Inner)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Inner.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend ReadOnly Inner As MySqlTransaction

        Friend Sub New(ByVal objTransaction As MySqlTransaction)
            Inner = objTransaction
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    ''' <summary>
    ''' Holds the values for the "?" markers in the order they are added; names are ignored, as
    ''' OLE DB binds by position.
    ''' </summary>
    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public Property CommandTimeout As Integer = 30
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ' DB2 deletes a limited number of rows through a fullselect; MariaDB says it with LIMIT.
        Private Shared ReadOnly rxDeleteFetchFirst As New Regex(
            "^\s*DELETE\s+FROM\s+\(\s*SELECT\s+\*\s+FROM\s+(\w+)\s+WHERE\s+(.*?)\s+FETCH\s+FIRST\s+(\d+)\s+ROWS\s+ONLY\s*\)\s*$",
            RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        ' Each "?" marker or quoted literal, with group 1 set where it is a LIKE pattern.
        Private Shared ReadOnly rxToken As New Regex("(\bLIKE\s*)?('(?:[^']|'')*'|\?)", RegexOptions.IgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>
        ''' The MariaDB command for this one. Without a connection it throws, as OLE DB does.
        ''' </summary>
        Friend Function ToMySql() As MySqlCommand
            If Connection Is Nothing Then
                Throw New InvalidOperationException("The command has no connection.")
            End If
            ' DB2's LIKE has no escape character; MariaDB's is "\", so each "\" of a LIKE pattern, in
            ' the SQL or in a "?" value, is doubled to match itself.
            Dim lstLike As New List(Of Boolean)
            Dim strSQL As String = rxToken.Replace(CommandText, Function(m As Match)
                                                                   If m.Groups(2).Value = "?" Then lstLike.Add(m.Groups(1).Success)
                                                                   If m.Groups(1).Success Then Return m.Value.Replace("\", "\\")
                                                                   Return m.Value
                                                               End Function)
            Dim cmd As New MySqlCommand(rxDeleteFetchFirst.Replace(strSQL, "DELETE FROM $1 WHERE $2 LIMIT $3"), Connection.Inner)
            cmd.CommandTimeout = CommandTimeout
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Inner
            For intIndex As Integer = 0 To Parameters.Values.Count - 1
                Dim objValue As Object = Parameters.Values(intIndex)
                If intIndex < lstLike.Count AndAlso lstLike(intIndex) AndAlso TypeOf objValue Is String Then
                    objValue = CStr(objValue).Replace("\", "\\")
                End If
                cmd.Parameters.Add(New MySqlParameter() With {.Value = objValue})
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return ToMySql().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToMySql().ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly m_reader As MySqlDataReader

        Friend Sub New(ByVal reader As MySqlDataReader)
            m_reader = reader
        End Sub

        Public Function Read() As Boolean
            Return m_reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return m_reader.GetValue(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return m_reader.GetValue(m_reader.GetOrdinal(name))
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return m_reader.FieldCount
            End Get
        End Property

        Public Sub Close()
            m_reader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Fill(dataSet, "Table")
        End Function

        ''' <summary>
        ''' Like OLE DB's Fill: opens a closed connection for the query and closes it again.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim cmd As MySqlCommand = SelectCommand.ToMySql()
            Dim blnOpened As Boolean = (SelectCommand.Connection.State = ConnectionState.Closed)
            If blnOpened Then SelectCommand.Connection.Open()
            Try
                Return New MySqlDataAdapter(cmd).Fill(dataSet, srcTable)
            Finally
                If blnOpened Then SelectCommand.Connection.Close()
            End Try
        End Function
    End Class

End Namespace
