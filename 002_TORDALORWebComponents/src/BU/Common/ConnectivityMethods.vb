' Turns the raw body of an HTTP request into an XmlReader over its text, tracing the call and
' returning Nothing when anything fails. The whole input stream is read into one byte array,
' decoded as UTF-8 and handed to the reader through a StringReader, so the caller reads an
' in-memory copy.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO

Imports TORDALOR.Web.Components.BU.TraceManagement

Namespace BU.Common
Public Class ConnectivityMethods


#Region " XML "
    ''' <summary>
    ''' ReceiveXMLFromClient
    ''' </summary>
    ''' <param name="Request"></param>
    ''' <returns>System.Xml.XmlReader</returns>
    ''' <remarks></remarks>
    Public Shared Function ReceiveXMLFromClient(ByVal Request As System.Web.HttpRequest) As System.Xml.XmlReader

        Dim objTempTrace As TraceOperator = New TraceOperator
        Try

            Dim fileData As Byte()
            Dim numberOfBytes, fileTotalLength As Integer
            Dim objXMLSettings As System.Xml.XmlReaderSettings = New XmlReaderSettings
            Dim strBuffer As String = ""

            objTempTrace.InException = False
            objTempTrace.AddMethodName("ConnectivityMethods - ReceiveXMLFromClient()")
            objTempTrace.AddStartDateTime(Now)

            Dim stream As System.IO.Stream = Request.InputStream
            Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8

            fileTotalLength = stream.Length
            ReDim fileData(fileTotalLength - 1)
            numberOfBytes = stream.Read(fileData, 0, fileTotalLength)

            ' The first three bytes are always skipped before decoding. A body shorter than three
            ' bytes makes the count negative, which throws and leads to the Nothing return.
            strBuffer = enc.GetString(fileData, 3, fileTotalLength - 3)

            '--
            objXMLSettings.IgnoreWhitespace = True
            objXMLSettings.IgnoreProcessingInstructions = True
            objXMLSettings.IgnoreComments = True

            ' The reader is returned unread, so the caller does the parsing and sees no
            ' whitespace, comments or processing instructions.
            Dim objXMLReader As XmlReader = XmlReader.Create(New StringReader(strBuffer), objXMLSettings)

            objTempTrace.AddVariable("strBuffer", strBuffer)
            objTempTrace.AddEndDateTime(Now)
            objTempTrace.ExportMethodInfo()

            Return objXMLReader
            '--

        Catch ex As Exception

            objTempTrace.InException = True
            objTempTrace.AddEndDateTime(Now)
            objTempTrace.ExportMethodInfo()
            Return Nothing

        End Try

    End Function
#End Region

End Class
End Namespace
