''' <summary>
''' What every module starts with: its title, its message boxes and its language strings.
''' </summary>
Public Class CYSUtil
    Private Shared m_appTitle As String = ""

    ''' <summary>
    ''' Sets the title that YSUtil_GetAppTitle returns; GetSetting and SaveSetting use it as the
    ''' application's name.
    ''' </summary>
    Public Shared Sub YSUtil_Initialize(ByVal appName As String, ByVal appTitle As String)
        m_appTitle = appTitle
    End Sub

    Public Shared Function YSUtil_GetAppTitle() As String
        Return m_appTitle
    End Function

    Public Shared Function YSUtil_MsgBox(ByVal prompt As String, ByVal buttons As MsgBoxStyle, ByVal title As String) As MsgBoxResult
        Return MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>
    ''' Loads the file appName.lang beside the program, one "id=text" line a string, into a new
    ''' collection keyed by id.
    ''' </summary>
    Public Shared Sub YSUtil_LoadLanguageStrings(ByRef langStrings As Collection, ByVal appName As String)
        langStrings = New Collection
        For Each line As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, appName & ".lang"))
            Dim idx As Integer = line.IndexOf("="c)

            If idx > 0 Then
                langStrings.Add(line.Substring(idx + 1), line.Substring(0, idx))
            End If
        Next
    End Sub

    Public Shared Function YSUtil_GetHelpForControl(ByVal langStrings As Collection, ByVal id As Integer) As String
        Return langStrings(CStr(id))
    End Function
End Class
