''' <summary>
''' Upgrades from the update server at the setting UpgradeUrl (section ElnetoSoftware). For each
''' section the server holds &lt;section&gt;.txt, the section's latest version, and one installer
''' &lt;section&gt;-&lt;major.minor&gt;.exe for each major.minor version.
''' </summary>
Public Class CUpgrade
    ''' <summary>
    ''' "Yes" when the server's latest version of section is newer than version, else "No";
    ''' "Unknown" when the server can't be read, which is logged, and with showProgress reported in
    ''' a message box too.
    ''' </summary>
    Public Function IsUpgradeAvailable(ByVal section As String, ByVal version As String, ByVal showProgress As Boolean) As String
        On Error GoTo ErrorHandler

        Dim latest As String

        latest = New WebClient().DownloadString(ServerUrl() & section & ".txt").Trim()
        SharedGlobals.WriteToLog("IsUpgradeAvailable", section & " " & version & ", latest " & latest)
        If New Version(latest) > New Version(version) Then
            Return "Yes"
        End If
        Return "No"

ErrorHandler:
        ReportError("IsUpgradeAvailable", "Could not check " & section & " for upgrades.  Reason: " & Err.Description, showProgress)
        Return "Unknown"
    End Function

    Public Function UpgradeLocation(ByVal section As String, ByVal majorMinor As String) As String
        Return ServerUrl() & section & "-" & majorMinor & ".exe"
    End Function

    ''' <summary>Downloads the installer at location into the temp folder and starts it.</summary>
    Public Sub InstallUpdate(ByVal broadcaster As IXDBroadcaster, ByVal location As String, ByVal showProgress As Boolean)
        On Error GoTo ErrorHandler

        Dim installer As String

        installer = Path.Combine(Path.GetTempPath(), Path.GetFileName(New Uri(location).LocalPath))
        Call New WebClient().DownloadFile(location, installer)
        SharedGlobals.WriteToLog("InstallUpdate", "Starting " & installer)
        Process.Start(installer)
        Exit Sub

ErrorHandler:
        ReportError("InstallUpdate", "Could not install " & location & ".  Reason: " & Err.Description, showProgress)
    End Sub

    Private Function ServerUrl() As String
        Dim url As String

        url = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "UpgradeUrl", "")
        If url = "" Then
            Throw New InvalidOperationException("The setting UpgradeUrl is not set")
        End If
        Return url.TrimEnd("/"c) & "/"
    End Function

    Private Sub ReportError(ByVal where As String, ByVal message As String, ByVal showProgress As Boolean)
        Dim log As New CLog

        log.SaveMessage(CYSUtil.YSUtil_GetAppTitle(), where, message, showProgress)
    End Sub
End Class
