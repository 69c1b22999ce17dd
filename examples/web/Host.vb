Imports System.Web.Hosting

''' <summary>
''' Serves one request to the app folder (the parent of this program's bin folder) through ASP.NET
''' in-process and writes the response body to standard output.
''' Usage: WebHost.exe "default.aspx?pid=1" [file whose bytes are posted as the body]
''' </summary>
Public Module Program
    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: WebHost.exe ""default.aspx?query"" [body file]")
            Return 2
        End If
        Dim strApp As String = Path.GetDirectoryName(Path.GetDirectoryName(GetType(Host).Assembly.Location))
        Dim objHost As Host = CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", strApp), Host)
        Dim parts() As String = args(0).Split(New Char() {"?"c}, 2)
        Dim body() As Byte = If(args.Length > 1, File.ReadAllBytes(args(1)), Nothing)
        Dim response() As Byte = objHost.Serve(parts(0), If(parts.Length > 1, parts(1), ""), body)
        Using stdout As Stream = Console.OpenStandardOutput()
            stdout.Write(response, 0, response.Length)
        End Using
        Return 0
    End Function
End Module

''' <summary>
''' Lives in the application's domain; the program calls it across the domain boundary.
''' </summary>
Public Class Host
    Inherits MarshalByRefObject

    Public Function Serve(ByVal strPage As String, ByVal strQuery As String, ByVal body() As Byte) As Byte()
        Dim objRequest As New BodyWorkerRequest(strPage, strQuery, body)
        HttpRuntime.ProcessRequest(objRequest)
        objRequest.Done.WaitOne()
        Return objRequest.Output.ToArray()
    End Function
End Class

''' <summary>
''' A SimpleWorkerRequest that keeps the response bytes as sent (the CSV is Shift-JIS) and, given a
''' body, is a POST carrying it.
''' </summary>
Public Class BodyWorkerRequest
    Inherits SimpleWorkerRequest

    Public ReadOnly Output As New MemoryStream
    Public ReadOnly Done As New Threading.ManualResetEvent(False)
    Private ReadOnly m_body() As Byte

    Public Sub New(ByVal strPage As String, ByVal strQuery As String, ByVal body() As Byte)
        MyBase.New(strPage, strQuery, TextWriter.Null)
        m_body = body
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return If(m_body Is Nothing, "GET", "POST")
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        If m_body IsNot Nothing AndAlso index = HeaderContentLength Then Return m_body.Length.ToString()
        If m_body IsNot Nothing AndAlso index = HeaderContentType Then Return "text/xml"
        Return MyBase.GetKnownRequestHeader(index)
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return m_body
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
        Output.Write(data, 0, length)
    End Sub

    Public Overrides Sub EndOfRequest()
        Done.Set()
    End Sub
End Class
