''' <summary>
''' The one log file, ElnetoSoftware.log in the temp folder (/tmp/ElnetoSoftware.log here): a line
''' a message, with its date, section, title and text separated by tabs.
''' </summary>
Public Class CLog
    ''' <summary>Appends the message to the log, and with showMessage shows it in a message box too.</summary>
    Public Sub SaveMessage(ByVal section As String, ByVal title As String, ByVal message As String, ByVal showMessage As Boolean)
        File.AppendAllText(Path.Combine(Path.GetTempPath(), "ElnetoSoftware.log"), Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & section & vbTab & title & vbTab & message & Environment.NewLine)
        If showMessage Then
            CYSUtil.YSUtil_MsgBox(message, MsgBoxStyle.OkOnly, title)
        End If
    End Sub
End Class
