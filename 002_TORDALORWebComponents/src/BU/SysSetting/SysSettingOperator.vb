Imports TORDALOR.Web.Components.DataAccess

Namespace BU.SysSetting

    ''' <summary>
    ''' Reads and advances the system settings through SPSDB2Provider, in the manner of
    ''' UserOperator and JobOperator.
    ''' </summary>
    Public Class SysSettingOperator

        ''' <summary>
        ''' Returns the settings from the first SysSetting row, or Nothing when there is no row or
        ''' the read fails.
        ''' </summary>
        Public Shared Function GetCurrentSysSetting(ByVal strCurSessionID As String) As SysSettingInfo
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                Dim row As DataRow = objSPSDB2Provider.GetCurrentSetting(strCurSessionID).Tables("SysSetting").Rows(0)
                Dim objSysSettingInfo As New SysSettingInfo
                objSysSettingInfo.LimitationResetDateTime = row("LimitationResetDateTime").ToString
                objSysSettingInfo.LimitationResetType = row("LimitationResetType")
                objSysSettingInfo.LimitationResetDate1 = row("LimitationResetDate1").ToString
                objSysSettingInfo.LimitationResetInterval = row("LimitationResetInterval")
                objSysSettingInfo.LimitationResetTime = row("LimitationResetTime").ToString
                objSysSettingInfo.LimitationResetLastDate = row("LimitationResetLastDate").ToString
                Return objSysSettingInfo
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function SetResetDateTimeSysSetting(ByVal strNewDateTime As String, ByVal strOldDateTime As String, ByVal strCurSessionID As String) As Boolean
            Dim objSPSDB2Provider As New SPSDB2Provider
            Try
                Return objSPSDB2Provider.SetResetDateTimeSysSetting(strNewDateTime, strOldDateTime, strCurSessionID)
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
