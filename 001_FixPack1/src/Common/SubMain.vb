' Starts the setup wizard. Main takes a named mutex so only one copy runs, checks administrator
' permission, then CheckSource finds an "isec" folder beside the program, loads event log settings
' and hands over to InstallProcess. InstallProcess loops, showing one modal form chosen by
' mstrFlagFrm, until mblnClosing becomes True. The module's public fields are the state the wizard
' shares. Exceptions are caught and dropped at each level, so a failure ends the program without a
' message.
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports System.io

Namespace Common

Module SubMain

    Public Sub Main()
        ' An exception anywhere below ends Main quietly because the Catch is empty.
        Try

            Dim blnFirstInstance As Boolean = True
            Dim objAppMutex As System.Threading.Mutex = Nothing

            ' When another copy already holds the mutex, blnFirstInstance is False and Main returns
            ' without showing any dialog.
            blnFirstInstance = CheckMutex(objAppMutex)

            If blnFirstInstance Then
                ' CheckSource, and with it the whole wizard, runs only when the permission check
                ' passes.
                If FixProcess.CheckAdminPermission Then
                    CheckSource()
                Else
                    MessageBox.Show(Messages.STR_NO_PERMISSION, _
                                    Messages.STR_ERROR_TITLE, _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error)
                End If

            End If
            ' Keeps the mutex object reachable until the wizard has finished, so it is not
            ' collected and released while the forms are still open.
            GC.KeepAlive(objAppMutex)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Names the next screen for InstallProcess. It is cleared before each form is shown, so the
    ''' value it holds when that form closes picks the following screen.
    ''' </summary>
    Public mstrFlagFrm As String = ""
    Public mblnBack As Boolean = False
    ''' <summary>
    ''' Ends the InstallProcess loop once it is True.
    ''' </summary>
    Public mblnClosing As Boolean = False
    Public mblnFirstLoadWelcom As Boolean = True
    Public mblnStartStop As Boolean = True
    ''' <summary>
    ''' Full path of the "isec" folder found by CheckSource. EventLogOperator.GetCfgInfo reads
    ''' IBMISSVR.CFG from this folder.
    ''' </summary>
    Public mstrSource As String = ""
    Public strEx As String = ""
    Public mstrInstallKey As String = "SOFTWARE\IBM\ISec Server"
    Public mstrDB2Key As String = "SOFTWARE\IBM\DB2\CurrentVersion"
    Public mstrIISKey As String = "SYSTEM\CurrentControlSet\Services\W3SVC\Performance"
    Public mstrConfigFileName As String = "IBMISSVR.CFG"
    Public strInstallFileName As String = "DALNORA.EXE"
    Public strReadmeFileName As String = "README_FP1.TXT"
    Public strAdminFileName As String = "IBMISSAG.PDF"
    Public strLicenseFileName As String = "LICENSE.TXT"
    Public strTraceFileName As String = "DALNORA.LOG"

    Public strPath As String = ""
    Public strUserName As String
    Public strPassword As String
    Public intPort As Integer
    Public VerKeyValue As String
    ''' <summary>
    ''' Version string for this fix pack, kept beside its display name strName.
    ''' </summary>
    Public UpdateVerValue As String = "1.1.2.0"
    Public strName As String = "FixPack 1"

    ''' <summary>
    ''' Value names under the install registry key.
    ''' </summary>
    Public Const STR_REGISTRY_PATH As String = "Path"
    Public Const STR_REGISTRY_USERNAME As String = "UserName"
    Public Const STR_REGISTRY_PORT As String = "Port"
    Public Const STR_REGISTRY_PASSWORD As String = "Password"

    Public Const STR_PASSWORD_CHARACTER As String = "*"
    ''' <summary>
    ''' Characters listed as special, including a doubled quote that stands for one " character.
    ''' </summary>
    Public Const STR_SPECIAL_CHARACTER As String = "*?""<>|"

    Public strTraceFilePathNameKey As String = "ISecInstallerLogFilePathName"
    Public strTraceEnabledKey As String = "ISecInstallerTraceEnabled"
    Public strTraceLevelKey As String = "ISecServerTraceLevel"
    ''' <summary>
    ''' GetCfgInfo matches these two keys anywhere within a config line, not only at its start.
    ''' </summary>
    Public strEventLogEnabledKey As String = "ISecInstallerEventLogEnabled"
    Public strEventLogLevelKey As String = "ISecServerEventLogLevel"

    ''' <summary>
    ''' Centres a 503 by 420 window in the screen's working area. For a 1024-pixel width, (1024 -
    ''' 503) / 2 = 260.5, and CInt rounds half to even, giving 260. For a 768-pixel height it is
    ''' (768 - 420) / 2 = 174.
    ''' </summary>
    Public mintXLocation As Integer = CInt((My.Computer.Screen.WorkingArea.Width - 503) / 2)
    Public mintYLocation As Integer = CInt((My.Computer.Screen.WorkingArea.Height - 420) / 2)

    ''' <summary>
    ''' Computes the same numbers as mintXLocation and mintYLocation. InstallProcess positions its
    ''' forms with the mint pair.
    ''' </summary>
    Public XLocation As Integer = CInt((My.Computer.Screen.WorkingArea.Width - 503) / 2)
    Public YLocation As Integer = CInt((My.Computer.Screen.WorkingArea.Height - 420) / 2)

    ''' <summary>
    ''' Module-level, so once a match sets it, it stays True for the rest of the run.
    ''' </summary>
    Private blnCheckSource As Boolean = False

    ''' <summary>
    ''' Looks for a subfolder named "isec" in the directory returned by
    ''' FixProcess.GetCurrentDirectory. It records that folder in mstrSource, initialises event
    ''' logging and starts the wizard. On a path that is too long, or when no folder is found, it
    ''' shows an error and returns.
    ''' </summary>
    Public Sub CheckSource()

        Try

            Dim strSourcePath As String = ""
            Dim index As Integer = 0
            Dim strFolder As String = ""
            Dim strFolderName As String = ""
            Dim strInstallFilePath As String = ""

            Try

                Dim objFixProcess As New FixProcess

                strSourcePath = objFixProcess.GetCurrentDirectory()

                ' Directory.GetDirectories throws if the folder is missing or cannot be read. The
                ' inner Catch then ends CheckSource without a dialog.
                Dim listFolder() As String = Directory.GetDirectories(strSourcePath)

                strInstallFilePath = strSourcePath + "\" + Common.SubMain.strInstallFileName

                ' The path to the install file beside the program must be at most 220 characters.
                ' For example, a 209-character folder plus "\" plus "DALNORA.EXE" is exactly 220
                ' and passes.
                If (strInstallFilePath.Length > 220) Then

                    MessageBox.Show(Messages.STR_FOLDER_NAME_TOO_LONG, _
                                     Messages.STR_ERROR_TITLE, _
                                     MessageBoxButtons.OK, _
                                     MessageBoxIcon.Error)
                    Return

                End If

                ' The first matching folder wins, because the loop exits as soon as it finds one.
                For index = 0 To listFolder.Length - 1

                    ' Only the folder's own name is lower-cased, so "ISec" and "ISEC" both match
                    ' and mstrSource keeps the folder's path as it is, whichever separator it uses.
                    strFolder = listFolder(index).Trim
                    strFolderName = Path.GetFileName(strFolder).ToLower

                    If strFolderName = "isec" Then

                        ' DirectoryInfo.FullName turns the listed path into an absolute one.
                        SubMain.mstrSource = New DirectoryInfo(strFolder).FullName
                        blnCheckSource = True
                        Exit For

                    End If

                Next index

                If Not blnCheckSource Then

                    MessageBox.Show(Messages.STR_NO_SOURCE_FOLDER, _
                                  Messages.STR_ERROR_TITLE, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                    Return

                End If

                ' The event log setup runs only after mstrSource is set, because Init reads the
                ' config file from that folder.
                Dim objEvent As ISecEvent.EventLogOperator

                objEvent = New ISecEvent.EventLogOperator
                objEvent.Init()
                InstallProcess()

            Catch objException As Exception

            End Try

        Catch objException As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the wizard as a state loop. Each pass shows one modal form chosen by mstrFlagFrm.
    ''' </summary>
    Public Sub InstallProcess()

        Try

            mstrFlagFrm = "Welcome"

            Do

                Select Case mstrFlagFrm

                    Case "Welcome"

                        mstrFlagFrm = ""

                        Dim frmWelcomex As New frmWelcome
                        frmWelcomex.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmWelcomex.ShowDialog()

                    Case "Review"

                        mstrFlagFrm = ""
                        Dim frmReviewx As New frmReview
                        frmReviewx.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmReviewx.ShowDialog()

                    Case "InstallFail"

                        mstrFlagFrm = ""
                        Dim frmInstallFailx As New frmInstallFail
                        frmInstallFailx.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmInstallFailx.ShowDialog()
                        ' InstallFail and both ErrorFixPack cases set mblnClosing after their form
                        ' closes, so the loop ends after any of them. Welcome, Review, Installing
                        ' and Finish leave it unchanged here.
                        mblnClosing = True

                    Case "Installing"

                        mstrFlagFrm = ""
                        Dim frmInstallingx As New frmInstalling
                        frmInstallingx.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmInstallingx.ShowDialog()

                    Case "Finish"

                        mstrFlagFrm = ""

                        Dim frmFinishx As New frmFinish
                        frmFinishx.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmFinishx.ShowDialog()

                    Case "ErrorFixPack1_3"
                        mstrFlagFrm = ""
                        Dim frmErrorFixPack1_3x As New frmErrorFixPack1_3
                        frmErrorFixPack1_3x.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmErrorFixPack1_3x.ShowDialog()
                        mblnClosing = True
                    Case "ErrorFixPack1_4"
                        mstrFlagFrm = ""
                        Dim frmErrorFixPack1_4x As New frmErrorFixPack1_4
                        frmErrorFixPack1_4x.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmErrorFixPack1_4x.ShowDialog()
                        mblnClosing = True

                    ' Also handles an empty flag, which is the value left when a form closes
                    ' without naming a next screen. This case shows frmInstallFail but does not
                    ' set mblnClosing, so the loop goes on.
                    Case Else

                        mstrFlagFrm = ""

                        Dim frmInstallFailx As New frmInstallFail
                        frmInstallFailx.Location = New System.Drawing.Point(Common.SubMain.mintXLocation, Common.SubMain.mintYLocation)
                        frmInstallFailx.ShowDialog()

                End Select

            Loop Until mblnClosing = True

        Catch objException As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates the named mutex without owning it, then tries for 1 millisecond to acquire it. If
    ''' another process holds it, the wait fails, the handle is closed and False is returned. On
    ''' success the mutex goes back through the ByRef parameter, so Main keeps holding it.
    ''' </summary>
    Private Function CheckMutex(ByRef objMutex As System.Threading.Mutex) As Boolean

        objMutex = New System.Threading.Mutex(False, "SINGLE_INSTANCE_ISEC_MUTEX")

        If Not objMutex.WaitOne(1, True) Then

            objMutex.Close()
            objMutex = Nothing
            Return False

        End If

        Return True

    End Function

End Module

End Namespace
