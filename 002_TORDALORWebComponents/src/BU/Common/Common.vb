' String and timing helpers for the web layer: cutting text to a character or UTF-8 byte limit,
' inserting CR-LF breaks into long text, testing that every character is numeric, a fixed error
' message, and a busy-wait delay. The methods share no state and each uses only its arguments, so
' they can be called in any order.
Imports System
Imports System.Web

Namespace BU.Common
Public Class Common

    ''' <summary>
    ''' Left returns at most intCutLen leading characters, and shorter text comes back as given. No
    ''' return type is declared, so callers receive the result typed as Object.
    ''' </summary>
    Public Function CutStr(ByVal strInput As String, ByVal intCutLen As Integer)

        Dim intMaxLen As Integer = intCutLen

        If strInput.Length > intMaxLen Then

            Return Left(strInput, intMaxLen)

        Else

            Return strInput

        End If

    End Function

    ''' <summary>
    ''' Cuts the text into fixed chunks of intBrkLen characters joined by CR-LF, ignoring word and
    ''' symbol boundaries; for example "ABCDEFG" with 3 gives "ABC", "DEF" and "G" on separate
    ''' lines.
    ''' </summary>
    Public Function BreakStr_Old(ByVal strInput As String, ByVal intBrkLen As Integer) As String

        Dim strInput2 As String = strInput
        Dim strTemp As String = ""

        If strInput2.Length > intBrkLen Then
            Do While strInput2.Length > intBrkLen
                strTemp &= Left(strInput2, intBrkLen) & vbCrLf
                strInput2 = Right(strInput2, strInput2.Length - intBrkLen)
            Loop
            strTemp &= strInput2
        Else
            strTemp = strInput2
        End If

        Return strTemp

    End Function

    '--
    '-- 20070306 for B0001
    Public Function BreakStr(ByVal strInput As String, ByVal intBrkLen As Integer) As String

        Dim blnFlag1 As Boolean
        Dim blnFlag2 As Boolean
        Dim strInput2 As String = strInput
        Dim strTemp As String = ""
        Dim intPosDelimiter As Short = 0
        Dim intPosSpace As Short = 0

        '-- 区切り文字セット
        Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
        Dim intByteNumber As Integer = 0
        Dim strDelimiter As String = "~!@#$%^&*()_+|}{:?><`-=\][';/.,"

        blnFlag1 = False : blnFlag2 = False

        ' The loop runs only while more than intBrkLen+10 characters remain, which keeps every
        ' index read in the five-character windows inside the string. The remaining tail is
        ' appended unbroken. Example: 40 ASCII characters, intBrkLen 20, no symbols or spaces: one
        ' cut of 20 plus CR-LF leaves 20, which stops the loop, giving two lines.
        If strInput2.Length > intBrkLen Then
            '-- クリア文字数以上の文字列がある場合

            Do While strInput2.Length > intBrkLen + 10
                '-- 約クリア文字数の前後五文字から区切り記号を見て、あった場合の処理
                For intPosDelimiter = intBrkLen + 5 To intBrkLen - 5 Step -1
                    ' The scan runs backwards, so the latest symbol in the window wins, and it
                    ' stays at the end of the current line; lines cut this way hold intBrkLen-4 to
                    ' intBrkLen+6 characters.
                    If strDelimiter.IndexOf(strInput2(intPosDelimiter)) >= 0 Then
                        strTemp &= Left(strInput2, intPosDelimiter + 1) & vbCrLf
                        strInput2 = Right(strInput2, strInput2.Length - (intPosDelimiter + 1))
                        blnFlag1 = True  '-- 区切り文字があった場合
                        Exit For
                    End If
                Next

                '-- 約クリア文字数の前後五文字に区切り記号がない場合の処理
                If Not (blnFlag1) Then
                    '-- 分割した最後文字は半角文字かどうかの処理、PC_QCのためです。
                    intByteNumber = enc.GetBytes(strInput2(intBrkLen)).Length
                    ' Only when the character at position intBrkLen encodes to a single UTF-8 byte
                    ' is the window searched for a space.
                    If intByteNumber = 1 Then
                        '-- 最後文字は半角文字の場合
                        For intPosSpace = intBrkLen - 5 To intBrkLen + 5
                            '-- 約クリア文字数の前後五文字から空白を探す処理
                            If strInput2(intPosSpace) = " " Then
                                blnFlag2 = True  '-- 空白があった場合
                                Exit For
                            End If
                        Next
                        ' With no space in the window the text is hard-broken at intBrkLen with
                        ' CR-LF. When a space exists, or the character is multi-byte, the same
                        ' intBrkLen characters move across with no CR-LF added.
                        If Not (blnFlag2) Then
                            strTemp &= Left(strInput2, intBrkLen) & vbCrLf
                            strInput2 = Right(strInput2, strInput2.Length - intBrkLen)
                        Else
                            strTemp &= Left(strInput2, intBrkLen)
                            strInput2 = Right(strInput2, strInput2.Length - intBrkLen)
                        End If
                    Else
                        strTemp &= Left(strInput2, intBrkLen)
                        strInput2 = Right(strInput2, strInput2.Length - intBrkLen)
                    End If
                End If

                If (blnFlag1) Then
                    blnFlag1 = False
                End If
                If (blnFlag2) Then
                    blnFlag2 = False
                End If
            Loop

            strTemp &= strInput2

        Else

            strTemp = strInput2

        End If

        Return strTemp

    End Function

    ''' <summary>
    ''' Char.IsNumber accepts any Unicode numeric character, so full-width digits pass while signs
    ''' and decimal points fail. An empty string returns True because the loop never runs.
    ''' </summary>
    Public Function CheckIsNumber(ByVal strNumber As String) As Boolean

        Dim x As Integer = 0
        Dim blnIsNumeric As Boolean = True

        For x = 0 To strNumber.Length - 1
            If Not Char.IsNumber(strNumber, x) Then
                blnIsNumeric = False
                Exit For
            End If
        Next


        Return blnIsNumeric

    End Function

    Public Function ErrorException() As String

        Return "内部エラーが発生しました。システム管理者に連絡してください。<br><br>"

    End Function

    ''' <summary>
    ''' Busy-waits by polling the seconds field of the clock and counting each change as one second.
    ''' Values outside 1 to 60 return at once. The first change can come almost immediately: asking
    ''' for 2 at 10.9 s ends at 12.0 s, about 1.1 s later.
    ''' </summary>
    Public Sub DelaySecond(ByVal intSeconds As Integer)

        Dim intNowSec As Integer = 0
        Dim intInitSec As Integer = 0
        Dim intCheckSec As Integer = DateAndTime.Second(Now)

        intInitSec = intCheckSec
        intNowSec = 0

        If intSeconds > 0 And intSeconds <= 60 Then

            Do While (intSeconds > intNowSec)

                intInitSec = DateAndTime.Second(Now)

                If intCheckSec <> intInitSec Then

                    intNowSec = intNowSec + 1
                    intCheckSec = intInitSec

                End If
            Loop

        End If

    End Sub

    '-- 2007/08/04 id0052
    Public Function CutStringLimitBytes(ByVal strValue As String, ByVal intNumberBytes As Integer) As String

        Dim strOut As String = ""
        Dim intLoopChar As Integer
        Dim intByteCount As Integer = 0

        Try
            ' Over-limit text is walked character by character, summing UTF-8 lengths and stopping
            ' before the character that would pass the limit. Example: "あいう" is 9 bytes; with a
            ' limit of 7 the count goes 3, 6, then 9, so "あい" is returned.
            If System.Text.Encoding.UTF8.GetBytes(strValue).Length > intNumberBytes Then

                For intLoopChar = 0 To strValue.Length
                    intByteCount += System.Text.Encoding.UTF8.GetBytes(strValue(intLoopChar)).Length
                    If intByteCount > intNumberBytes Then
                        Return strOut
                    End If
                    strOut += strValue(intLoopChar)
                Next

                Return strOut
            Else
                Return strValue
            End If
        Catch ex As Exception
            ' Any exception, such as a Nothing input failing in GetBytes, returns the input
            ' unchanged.
            Return strValue
        End Try

    End Function

End Class
End Namespace
