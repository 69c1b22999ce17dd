' Holds the Japanese text for the setup wizard's error dialogs, and the title shared by all of
' them, as constants so any code can show them without creating an instance.
Namespace Common

Public Class Messages

    Public Const STR_NO_SOURCE_FOLDER As String = "プログラムの起動に失敗しました。" & vbCrLf & "インストール・パッケージを確認して、もう一度実行してください。"
    ''' <summary>
    ''' Ends with a "KEY: " label, so text appended after it reads as the registry key that failed.
    ''' </summary>
    Public Const STR_CANNOT_FIND_KEY As String = "レジストリーのアクセスに失敗しました。" & vbCrLf & "KEY: "
    Public Const STR_ERROR_READ_CFG As String = "設定ファイルのアクセスに失敗しました。"
    Public Const STR_COPY_ERROR As String = "ファイルをコピーできません。"
    Public Const STR_FAIL_TO_UPDATE As String = "設定ファイルのアクセスに失敗しました。"
    Public Const STR_ERROR_STOP_IIS As String = "IIS でエラーが発生しました。"
    Public Const STR_ERROR_START_IIS As String = "IIS でエラーが発生しました。"
    Public Const STR_NO_PERMISSION As String = "この操作を実行する権限がありません。"
    Public Const STR_IIS_DOES_NOT_INSTALL As String = "インターネット インフォメーション サービス (IIS) がインストールされていません。"
    Public Const STR_DB2_DOES_NOT_SETUP As String = "IBM DB2 Universal Database がインストールされていません。"
    Public Const STR_ERROR_TITLE As String = "ISec サーバー セットアップ・ウィザード"
    ''' <summary>
    ''' The 220-character limit stated here is the same one SubMain.CheckSource enforces on the
    ''' install file path.
    ''' </summary>
    Public Const STR_FOLDER_NAME_TOO_LONG As String = "インストール先のフォルダー名は 220 文字 (1 バイト文字の場合) 以内にしてください。"

End Class

End Namespace
