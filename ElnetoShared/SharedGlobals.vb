Public Module SharedGlobals
    ''' <summary>Logs message under the application's title, saying where it was written.</summary>
    Public Sub WriteToLog(ByVal where As String, ByVal message As String)
        Dim log As New CLog

        log.SaveMessage(CYSUtil.YSUtil_GetAppTitle(), where, message, False)
    End Sub
End Module
