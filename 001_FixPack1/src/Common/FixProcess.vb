Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.IO

Namespace Common

''' <summary>
''' The checks and install steps the wizard's forms call. Only StopIIS and StartIIS show a message;
''' the other members leave the message to their callers.
''' </summary>
Public Class FixProcess

    Public Shared Function CheckAdminPermission() As Boolean
        Dim objPrincipal As New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent())
        Return objPrincipal.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' The folder that holds the program, without a trailing separator.
    ''' </summary>
    Public Function GetCurrentDirectory() As String
        Return Path.GetDirectoryName(GetType(FixProcess).Assembly.Location)
    End Function

    Public Function CheckIISExist() As Boolean
        Return KeyExists(SubMain.mstrIISKey)
    End Function

    Public Function CheckDB2Exist() As Boolean
        Return KeyExists(SubMain.mstrDB2Key)
    End Function

    Private Function KeyExists(ByVal strKey As String) As Boolean
        Dim objKey As RegistryKey = Registry.LocalMachine.OpenSubKey(strKey)
        If objKey Is Nothing Then Return False
        objKey.Close()
        Return True
    End Function

    ''' <summary>
    ''' Returns "" for a missing or empty value, and throws when the key itself is missing.
    ''' </summary>
    Public Function GetRegValue(ByVal objUserReg As UserRegistryKey) As String
        Dim objKey As RegistryKey = Registry.LocalMachine.OpenSubKey(objUserReg.KeyPath)
        If objKey Is Nothing Then
            Throw New ApplicationException(Messages.STR_CANNOT_FIND_KEY & objUserReg.KeyPath)
        End If
        Dim objValue As Object = objKey.GetValue(objUserReg.KeyValueName)
        objKey.Close()
        If objValue Is Nothing Then Return ""
        Return objValue.ToString
    End Function

    ''' <summary>
    ''' Sets SubMain.VerKeyValue from the first trimmed line of the installed configuration file
    ''' that holds both "Version" and "=", the lines frmInstalling rewrites.
    ''' </summary>
    Public Function ReadKeyValue(ByVal strPath As String) As Boolean
        Try
            For Each strLine As String In File.ReadAllLines(strPath + "\" + SubMain.mstrConfigFileName)
                strLine = strLine.Trim
                If InStr(strLine, "Version") > 0 And InStr(strLine, "=") > 0 Then
                    SubMain.VerKeyValue = strLine.Substring(InStr(strLine, "=")).Trim
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares dotted versions part by part as numbers; a missing part counts as 0.
    ''' </summary>
    Public Function IsStringSmaller(ByVal strValue As String, ByVal strCompare As String) As Boolean
        Dim arrValue() As String = strValue.Split("."c)
        Dim arrCompare() As String = strCompare.Split("."c)
        For i As Integer = 0 To Math.Max(arrValue.Length, arrCompare.Length) - 1
            Dim dblValue As Double = 0
            Dim dblCompare As Double = 0
            If i < arrValue.Length Then dblValue = Val(arrValue(i))
            If i < arrCompare.Length Then dblCompare = Val(arrCompare(i))
            If dblValue <> dblCompare Then Return dblValue < dblCompare
        Next
        Return False
    End Function

    Public Function CheckString(ByVal strValue As String) As Boolean
        Return strValue.IndexOfAny(SubMain.STR_SPECIAL_CHARACTER.ToCharArray) < 0
    End Function

    Public Function StopIIS() As Boolean
        Return RunIISReset("/stop", Messages.STR_ERROR_STOP_IIS)
    End Function

    Public Function StartIIS() As Boolean
        Return RunIISReset("/start", Messages.STR_ERROR_START_IIS)
    End Function

    Private Function RunIISReset(ByVal strArgument As String, ByVal strError As String) As Boolean
        Try
            Dim objInfo As New ProcessStartInfo("iisreset", strArgument)
            objInfo.UseShellExecute = False
            objInfo.CreateNoWindow = True
            Using objProcess As Process = Process.Start(objInfo)
                objProcess.WaitForExit()
                If objProcess.ExitCode = 0 Then Return True
            End Using
        Catch ex As Exception
        End Try
        MessageBox.Show(strError, Messages.STR_ERROR_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
    End Function

    ''' <summary>
    ''' Copies the isec folder with its subfolders over the ISec Server folder. On failure strEx
    ''' holds the reason and SuccessInstall stays False.
    ''' </summary>
    Public Sub CopySourceFiles(ByVal objInstaller As Installer, ByRef strEx As String)
        Try
            objInstaller.SuccessInstall = False
            CopyFolder(objInstaller.SourcePath, objInstaller.DestinationPath)
            objInstaller.SuccessInstall = True
        Catch ex As Exception
            strEx = ex.Message
        End Try
    End Sub

    Private Sub CopyFolder(ByVal strSource As String, ByVal strDestination As String)
        Directory.CreateDirectory(strDestination)
        For Each strFile As String In Directory.GetFiles(strSource)
            File.Copy(strFile, strDestination + "\" + Path.GetFileName(strFile), True)
        Next
        For Each strFolder As String In Directory.GetDirectories(strSource)
            CopyFolder(strFolder, strDestination + "\" + Path.GetFileName(strFolder))
        Next
    End Sub

    ''' <summary>
    ''' Copies the readme, the administrator's guide and the license from the package folder.
    ''' </summary>
    Public Sub CopyFixPackFiles(ByVal objInstaller As Installer, ByVal strSourceFolder As String, ByVal strDestination As String)
        Try
            objInstaller.SuccessCopyAndRename = False
            For Each strFile As String In New String() {SubMain.strReadmeFileName, SubMain.strAdminFileName, SubMain.strLicenseFileName}
                File.Copy(strSourceFolder + "\" + strFile, strDestination + "\" + strFile, True)
            Next
            objInstaller.SuccessCopyAndRename = True
        Catch ex As Exception
        End Try
    End Sub

End Class

End Namespace
