' Streams the first table of a DataSet to the browser as a Shift-JIS CSV download, writing
' straight to the current HTTP response instead of building a file. Columns are formatted by
' index: column 1 holds an event ID turned into a message through JobOperator, columns 2 and 3
' pass through FormatDateTime, and several coded columns become Japanese labels. A trace is
' started first and exported on each path. The result is True only when the table had rows and
' every row was written.
Imports System
Imports System.Data
Imports System.Web.HttpContext
Imports System.IO
Imports System.Text

Imports TORDALOR.Web.Components.BU.JobManagement
Imports TORDALOR.Web.Components.BU.TraceManagement
Imports System.Web

Namespace BU.Common
Public Class ExportCSV

    ''' <summary>
    ''' operation log export to CSV
    ''' </summary>
    ''' <param name="ds">data source export</param>
    ''' <param name="exportcolumnheadings">column headers export</param>
    ''' <param name="strFileName">CSV file name export</param>
    ''' <param name="strCurSessionID">Session ID export</param>
    ''' <returns>if true export successful else if false export false</returns>
    ''' <remarks></remarks>
    Public Function ExportToCSV(ByVal ds As DataSet, ByVal exportcolumnheadings As Boolean, _
                                ByVal strFileName As String, _
                                ByVal strCurSessionID As String) As Boolean

        Dim strHeader As String = ""
        Dim objFormatDateTime As FormatDateTime = New FormatDateTime
        Dim objTraceOperator As TraceOperator = New TraceOperator
        Dim drRow As DataRow
        Dim myResponse As System.Web.HttpResponse
        Dim record As String = ""
        Dim rowValues As Object()
        Dim column As Integer
        Dim check As Boolean = True

        ' Any exception, including a missing table or a bad event ID, is traced. The function
        ' then returns False, and output already sent stays sent.
        Try

            objTraceOperator.AddStartDateTime(Now)
            objTraceOperator.AddMethodName("ExportCSV - ExportToCSV()")
            objTraceOperator.InException = False

            ' An empty first table leaves the response untouched and sets the result to False.
            If ds.Tables(0).Rows.Count > 0 Then

                objTraceOperator.AddVariable("ds.Tables(0).Rows.Count", ds.Tables(0).Rows.Count)
                myResponse = Current.Response
                ' Every header and row is converted to Shift-JIS bytes and written with
                ' BinaryWrite, so the download's encoding does not depend on the response's own
                ' encoding setting.
                Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")

                '-- Clear Response stream and set up HTTP Header
                myResponse.Clear()
                ' Anything already buffered in the response is cleared first so the download holds
                ' only CSV data; the file name goes into the header exactly as passed in.
                myResponse.AddHeader("Content-Disposition", "attachment;filename=" & strFileName)
                myResponse.ContentType = "application/Excel"

                ' The 31 header labels come from resources CSV1 to CSV31 and line up with row
                ' columns 0 to 30, which the index-based cases below rely on; the last label ends
                ' the line with CR-LF instead of a comma.
                If exportcolumnheadings Then
                    strHeader &= My.Resources.CSV1 & "," '-- 操作

                    strHeader &= My.Resources.CSV2 & "," '-- 日付
                    strHeader &= My.Resources.CSV3 & "," '-- 時刻
                    strHeader &= My.Resources.CSV4 & "," '-- ログインユーザID
                    strHeader &= My.Resources.CSV5 & "," '-- ユーザ名
                    strHeader &= My.Resources.CSV6 & "," '-- 操作者ID
                    strHeader &= My.Resources.CSV7 & "," '-- 操作者名
                    strHeader &= My.Resources.CSV8 & "," '-- 組織名１
                    strHeader &= My.Resources.CSV9 & "," '-- 組織名2
                    strHeader &= My.Resources.CSV10 & "," '-- ジョブID
                    strHeader &= My.Resources.CSV11 & "," '-- ジョブ名
                    strHeader &= My.Resources.CSV12 & "," '-- 処理日時
                    strHeader &= My.Resources.CSV13 & "," '-- 納期
                    strHeader &= My.Resources.CSV14 & "," '-- 登録日時
                    strHeader &= My.Resources.CSV15 & "," '-- 更新日時
                    strHeader &= My.Resources.CSV16 & "," '-- カラーモード
                    strHeader &= My.Resources.CSV17 & "," '-- 両面印刷
                    strHeader &= My.Resources.CSV18 & "," '-- 面付方法
                    strHeader &= My.Resources.CSV19 & "," '-- 面付名
                    strHeader &= My.Resources.CSV20 & "," '-- 面付枚数
                    strHeader &= My.Resources.CSV21 & "," '-- 商品ID
                    strHeader &= My.Resources.CSV22 & "," '-- 商品名
                    strHeader &= My.Resources.CSV23 & "," '-- 商品サイズ
                    strHeader &= My.Resources.CSV24 & "," '-- 台紙ID
                    strHeader &= My.Resources.CSV25 & "," '-- 台紙名
                    strHeader &= My.Resources.CSV26 & "," '-- チラシサイズ
                    strHeader &= My.Resources.CSV27 & "," '-- テンプレートID
                    strHeader &= My.Resources.CSV28 & "," '-- テンプレート名
                    strHeader &= My.Resources.CSV29 & "," '-- 登録ファイル名
                    strHeader &= My.Resources.CSV30 & "," '-- 再配信
                    strHeader &= My.Resources.CSV31 & vbCrLf '-- 一時保留
                    myResponse.BinaryWrite(enc.GetBytes(strHeader))
                End If
                '-- Loop through all rows in the dataset
                For Each drRow In ds.Tables(0).Rows


                    ' ItemArray gives the values in table column order, and each is turned into
                    ' text with ToString, so a DBNull value becomes an empty field.
                    rowValues = drRow.ItemArray
                    For column = 0 To rowValues.Length - 1
                        ' A value containing a comma is wrapped in double quotes so it stays one
                        ' field. This branch has no cases for columns 12, 17, 22 to 24 or 30, so
                        ' those go out as their raw value in quotes, without the event-ID check or
                        ' label mapping.
                        If rowValues(column).ToString().IndexOf(",") >= 0 Then '-- row value contain ","
                            Select Case column
                                Case 1 '-- EventID => EventMessage
                                    ' The event ID text is trimmed and converted to Integer, and
                                    ' the current session ID is passed along with it to the
                                    ' lookup.
                                    record &= """" & JobOperator.GetEventMessageByEventID(CType(rowValues(column).ToString.Trim, Integer), strCurSessionID) & ""","
                                Case 2 '-- format date
                                    record &= """" & objFormatDateTime.FormatDate(rowValues(column).ToString) & ""","
                                Case 3 '-- format time
                                    record &= """" & objFormatDateTime.FormatTime(rowValues(column).ToString) & ""","
                                Case 9  '-- check null time if client had default value => remove client defauft value
                                    ' This exact timestamp text is written as a single space in
                                    ' columns 9 and 10, in both branches.
                                    If rowValues(column).ToString.Trim = "0000/00/00 00:00:00" Then
                                        record &= """ "","
                                    Else
                                        record &= """" & rowValues(column).ToString & ""","
                                    End If
                                Case 10  '-- check null time if client had default value => remove client defauft value
                                    If rowValues(column).ToString.Trim = "0000/00/00 00:00:00" Then
                                        record &= """ "","
                                    Else
                                        record &= """" & rowValues(column).ToString & ""","
                                    End If
                                Case 15  '-- カラーモード
                                    ' Color mode codes 1 and 2 become the labels for monochrome
                                    ' and color; any other value, including empty, becomes a
                                    ' space.
                                    If rowValues(column).ToString.Trim = "1" Then
                                        record &= """モノクロ" & ""","
                                    ElseIf rowValues(column).ToString.Trim = "2" Then
                                        record &= """カラー" & ""","
                                    Else
                                        record &= """" & " " & ""","
                                    End If
                                Case 16  '-- 両面印刷
                                    ' Duplex codes 1, 2 and 3 become single-sided, short-edge
                                    ' binding and long-edge binding; anything else becomes a
                                    ' space.
                                    If rowValues(column).ToString.Trim = "1" Then
                                        record &= """片面印刷" & ""","
                                    ElseIf rowValues(column).ToString.Trim = "2" Then
                                        record &= """短辺とじ両面印刷" & ""","
                                    ElseIf rowValues(column).ToString.Trim = "3" Then
                                        record &= """長辺とじ両面印刷" & ""","
                                    Else
                                        record &= """" & " " & ""","
                                    End If
                                Case Else
                                    record &= """" & rowValues(column).ToString & ""","
                            End Select
                        Else
                            Select Case column
                                Case 1 '-- EventID => EventMessage
                                    record &= "" & JobOperator.GetEventMessageByEventID(CType(rowValues(column).ToString.Trim, Integer), strCurSessionID) & ","
                                Case 2 '-- format date
                                    record &= "" & objFormatDateTime.FormatDate(rowValues(column).ToString) & ","
                                Case 3 '-- format time
                                    record &= "" & objFormatDateTime.FormatTime(rowValues(column).ToString) & ","
                                Case 9  '-- check null time if client had default value => remove client defauft value
                                    If rowValues(column).ToString.Trim = "0000/00/00 00:00:00" Then
                                        record &= " ,"
                                    Else
                                        record &= rowValues(column).ToString & ","
                                    End If
                                Case 10  '-- check null time if client had default value => remove client defauft value
                                    If rowValues(column).ToString.Trim = "0000/00/00 00:00:00" Then
                                        record &= " ,"
                                    Else
                                        record &= rowValues(column).ToString & ","
                                    End If
                                Case 12, 17 '-- テンプレートBox「1」でなかった場合には "" のCSVで出力
                                    ' These columns are filled only when the raw value of column
                                    ' 1, the event ID before lookup, equals 1; a row whose event
                                    ' ID is 3 gets a single space here.
                                    If Not (rowValues(1) = 1) Then
                                        record &= " ,"
                                    Else
                                        record &= rowValues(column).ToString & ","
                                    End If
                                Case 15  '-- カラーモード
                                    If rowValues(column).ToString.Trim = "1" Then
                                        record &= "モノクロ,"
                                    ElseIf rowValues(column).ToString.Trim = "2" Then
                                        record &= "カラー,"
                                    Else
                                        record &= " ,"
                                    End If
                                Case 16  '-- 両面印刷
                                    If rowValues(column).ToString.Trim = "1" Then
                                        record &= "片面印刷,"
                                    ElseIf rowValues(column).ToString.Trim = "2" Then
                                        record &= "短辺とじ両面印刷,"
                                    ElseIf rowValues(column).ToString.Trim = "3" Then
                                        record &= "長辺とじ両面印刷,"
                                    Else
                                        record &= " ,"
                                    End If
                                Case 22, 23, 24 '-- テンプレートBox「1」でなかった場合には "" のCSVで出力
                                    If Not (rowValues(1) = 1) Then
                                        record &= " ,"
                                    Else
                                        ' For event ID 1 these flag columns map 1 to yes and 0 to
                                        ' no; any other value becomes a space.
                                        If rowValues(column).ToString.Trim = "1" Then
                                            record &= "はい,"
                                        ElseIf rowValues(column).ToString.Trim = "0" Then
                                            record &= "いいえ,"
                                        Else
                                            record &= " ,"
                                        End If
                                    End If
                                Case 30  '-- 一時保留
                                    ' Hold code 1 becomes print after a temporary hold and 0
                                    ' becomes print without holding; anything else becomes a
                                    ' space.
                                    If rowValues(column).ToString.Trim = "1" Then
                                        record &= "一時保留後に印刷,"
                                    ElseIf rowValues(column).ToString.Trim = "0" Then
                                        record &= "一時保留しないで印刷,"
                                    Else
                                        record &= " ,"
                                    End If
                                Case Else
                                    record &= rowValues(column).ToString & ","
                            End Select
                        End If

                    Next
                    ' Every field was appended with a trailing comma, so the last character is cut
                    ' before CR-LF is added: fields A and B build "A,B," and end as "A,B" plus
                    ' CR-LF.
                    record = record.Substring(0, record.Length - 1) & vbCrLf
                    objTraceOperator.AddVariable("record", record)
                    ' Each row is sent as soon as it is built and record is reset for the next
                    ' row, so the CSV text is never held whole in memory; the trace still receives
                    ' every record.
                    myResponse.BinaryWrite(enc.GetBytes(record))
                    record = ""
                Next
                objTraceOperator.AddVariable("check", check)
                objTraceOperator.AddEndDateTime(Now)
                objTraceOperator.ExportMethodInfo()
                ' Flush pushes the remaining output and Close ends the response, so nothing more
                ' can be written to it after the export. The trace is exported here and then once
                ' more just below.
                myResponse.Flush()
                myResponse.Close()

            Else
                check = False
            End If
            objTraceOperator.AddVariable("check", check)
            objTraceOperator.AddEndDateTime(Now)
            objTraceOperator.ExportMethodInfo()
            Return check
        Catch ex As Exception
            objTraceOperator.InException = True
            ' The full exception text, including the stack, goes into the trace before it is
            ' exported.
            objTraceOperator.AddVariable("Error Message", ex.ToString)
            objTraceOperator.AddEndDateTime(Now)
            objTraceOperator.ExportMethodInfo()
        End Try
    End Function


End Class
End Namespace
