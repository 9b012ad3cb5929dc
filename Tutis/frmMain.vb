' Runs as a hidden helper window that takes text commands from a message channel, checks whether
' add-in modules may run, and offers upgrades. Received messages are only queued; a one-second
' timer takes one message per tick and passes it to ProcessChannelMessage. That method reads the
' first character as the command and passes the rest as data. CheckForSecurity and
' CheckForUpgrades walk "; " separated groups in that data, with AllowedToRun deciding per module.
' Replies and disable requests go out on the "OutlookCommand" channel through the shared
' broadcaster, which InitializeMode must create before any send.
Imports ElnetoShared
Imports XDMessaging
Imports ElnetoRegistration

Public Class frmMain
    ''' <summary>
    ''' Add-in ids read from each section's "AddInId" setting choose the path in CheckForSecurity:
    ''' 40 and -1 skip the check, 32 goes through the duplicate-eliminator file scan, and any other
    ''' id goes to AllowedToRun.
    ''' </summary>
    Private Const m_addInIdContactsSortOrder As Integer = 40
    Private Const m_addInIdInternal As Integer = -1
    Private Const m_addInIdDuplicateEliminators As Integer = 32

    ''' <summary>
    ''' One-character command codes that lead every channel message, both incoming and outgoing;
    ''' ProcessChannelMessage compares only the first character against them.
    ''' </summary>
    Private Const m_commandReady As String = "0"
    Private Const m_commandCheckForUpdates As String = "1"
    Private Const m_commandCheckForUpdatesShowProgress As String = "2"
    Private Const m_commandCheckSecurity As String = "3"
    Private Const m_commandCheckForSecurityThenUpdates As String = "4"
    Private Const m_commandExit As String = "5"
    Private Const m_commandOutlookDisableOneModule As String = "6"
    Private Const m_commandOutlookTakeFocusBack As String = "7"
    Private Const m_commandOutlookSendMessageToModule As String = "8"
    Private Const m_commandOutlookSendEmail As String = "9"
    Private Const m_commandCheckSecurityOneModule As String = "A"

    Private m_command As Integer
    Private m_commandData As String
    ''' <summary>
    ''' Guards the timer handler so a message is not started while another is still running, for
    ''' example when DoEvents inside a check lets a new Tick fire.
    ''' </summary>
    Private m_currentlyProcessing As Boolean
    ''' <summary>
    ''' Holds raw message strings in arrival order until the timer handles them, one per tick.
    ''' </summary>
    Private m_queue As Queue
    Private WithEvents m_timer As System.Windows.Forms.Timer
    Private m_broadcast As IXDBroadcaster
    Private m_client As XDMessagingClient
    Private WithEvents m_listener As IXDListener
    ''' <summary>
    ''' Built from the product name and the window handle in InitializeMode.
    ''' </summary>
    Private m_uniqueInstanceName As String
    Private m_langStrings As Collection

    ''' <summary>
    ''' Sets up the log, queue, timer and messaging in that order, because the Ready reply needs the
    ''' broadcaster that InitializeMode creates.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        Dim t As String

        Cursor.Current = Cursors.WaitCursor

        CYSUtil.YSUtil_Initialize("ElnetoSoftware", "ElnetoSoftware")

        SharedGlobals.WriteToLog("Load", "Entering with " & Handle.ToString)

        m_currentlyProcessing = False
        m_queue = New Queue

        ' A message waits up to about one second after arrival before it is handled.
        m_timer = New Timer
        m_timer.Interval = 1000
        m_timer.Start()

        InitializeMode(XDTransportMode.HighPerformanceUI)
        GiveFocusBack()

        ' Announces readiness with this window's handle appended, e.g. "0" followed by the handle
        ' digits, so the other side can find this instance.
        m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Handle.ToString())

        ' The form stays hidden unless an upgrade check needs to show itself.
        Visible = False
        Cursor.Current = Cursors.Default

        Exit Sub

ErrorHandler:
        Cursor.Current = Cursors.Default
        t = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(t, MsgBoxResult.Ok, "Tutis.Load")
    End Sub

    ''' <summary>
    ''' Replaces any earlier listener and broadcaster with ones for the given transport mode.
    ''' </summary>
    Private Sub InitializeMode(ByVal mode As XDTransportMode)
        m_uniqueInstanceName = My.Application.Info.ProductName & ":" & Handle.ToString

        ' The old listener is disposed first so it stops raising MessageReceived for a channel
        ' that is being registered again.
        If (m_listener IsNot Nothing) Then
            m_listener.Dispose()
            m_listener = Nothing
        End If

        m_client = New XDMessagingClient()
        ' Because m_listener is declared WithEvents, assigning it here hooks OnMessageReceived to
        ' the new listener automatically.
        m_listener = m_client.Listeners.GetListenerForMode(mode)
        m_listener.RegisterChannel("TutisCommand")
        m_listener.RegisterChannel("BinaryChannel1")
        m_broadcast = m_client.Broadcasters.GetBroadcasterForMode(mode, False)
    End Sub

    ''' <summary>
    ''' Only queues the message text; all processing happens later in m_timer_Tick, so the event
    ''' handler itself stays short.
    ''' </summary>
    Private Sub OnMessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs) Handles m_listener.MessageReceived
        On Error GoTo ErrorHandler

        Dim s As String

        m_queue.Enqueue(e.DataGram.Message)

        Exit Sub

ErrorHandler:
        s = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(s, MsgBoxResult.Ok, "Tutis.OnMessageReceived")
    End Sub

    ''' <summary>
    ''' Takes at most one queued message per tick, so a burst of N messages takes about N seconds to
    ''' drain.
    ''' </summary>
    Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
        On Error GoTo ErrorHandler

        If m_currentlyProcessing Then
            'Do nothing...wait for the next tick
        Else
            m_currentlyProcessing = True

            If (m_queue.Count > 0) Then
                SharedGlobals.WriteToLog("TimerTick", "Processing message")
                ProcessChannelMessage(m_queue.Dequeue)
            End If

            ' Cleared after the message is handled so the next tick can take the next queued item.
            m_currentlyProcessing = False
        End If

        Exit Sub

ErrorHandler:
        Dim message As String
        message = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, MsgBoxResult.Ok, "ElnetoSoftware.TimerTick")

        ' Cleared again here because an error skips the normal reset, and a stuck flag would stop
        ' all further processing.
        m_currentlyProcessing = False
    End Sub

    ''' <summary>
    ''' Splits the message into its first character and the rest, e.g. "3Sec; Name; 1.0" gives
    ''' command "3" and data "Sec; Name; 1.0". An empty message makes Substring fail, and the error
    ''' handler shows a message box.
    ''' </summary>
    Private Sub ProcessChannelMessage(ByVal channelMessage As String)
        On Error GoTo ErrorHandler

        Dim command As String
        Dim data As String

        command = channelMessage.Substring(0, 1)
        data = channelMessage.Substring(1)

        Select Case command
            Case m_commandCheckSecurity
                CheckForSecurity(data)
            ' Security runs first, so modules found not allowed have already been sent a disable
            ' request before any upgrade is offered.
            Case m_commandCheckForSecurityThenUpdates
                CheckForSecurity(data)

                CheckForUpgrades(data)
            Case m_commandCheckForUpdates
                CheckForUpgrades(data)
            Case m_commandCheckForUpdatesShowProgress
                CheckForUpgrades(data, True)
            ' Repeats the Ready reply on request, in the same form as in Load.
            Case m_commandReady
                m_broadcast.SendToChannel("OutlookCommand", m_commandReady & Handle.ToString())
            Case m_commandExit
                Close()
                Application.Exit()
            ' The other codes, such as disable or focus, are only sent by this form and are logged
            ' as unknown if received.
            Case Else
                SharedGlobals.WriteToLog("MessageReceived", "Unknown command")
        End Select

        Exit Sub

ErrorHandler:
        Dim message As String
        message = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, MsgBoxResult.Ok, "Tutis.ProcessChannelMessage")
    End Sub

    ''' <summary>
    ''' Returns True only when every group is checked without error; any error leaves it False and
    ''' reports the last progress marker held in i.
    ''' </summary>
    Private Function CheckForSecurity(ByVal commandData As String) As Boolean
        On Error GoTo ErrorHandler

        Dim data As String
        Dim stringSeparators As String() = {"; "}
        Dim friendlyName As String
        Dim i As Integer
        Dim names As String()
        Dim section As String
        Dim addInId As Integer
        Dim index As Integer
        Dim version As String
        Dim message As String
        Dim allowed As Boolean

        SharedGlobals.WriteToLog("Tick", "Entering")
        ' For "A; Alpha; 1.0; B; Beta; 2.0", index 0 handles A, becomes 2, the loop steps to 3 and
        ' handles B, then 5 steps to 6 and the loop ends.
        CheckForSecurity = False

        ' The values in i only mark progress for the error message.
        i = 10
        data = commandData
        i = 12
        ' The data is a "; " separated list of triples: section, friendly name, and a version that
        ' is read but not used here.
        names = data.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)
        SharedGlobals.WriteToLog("Tick", "Names: " & data)
        ' Changing index inside the loop, together with the loop's own step, moves three entries
        ' at a time. A short final group makes the index go out of range, and the error handler
        ' stops the remaining checks.
        For index = 0 To names.Length - 1
            section = names(index)
            ' Groups whose section is "ElnetoSoftwareEngine" get no check but still use up three
            ' entries.
            If section <> "ElnetoSoftwareEngine" Then
                friendlyName = names(index + 1)
                version = names(index + 2)

                ' GetSetting reads the id saved for this section under the application title, with
                ' 0 when none is stored.
                addInId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), section, "AddInId", 0)
                If addInId = m_addInIdContactsSortOrder Or addInId = m_addInIdInternal Then
                    allowed = True
                ElseIf addInId = m_addInIdDuplicateEliminators Then
                    i = 14
                    CheckDuplicateEliminators(friendlyName, section)
                Else
                    i = 16
                    allowed = AllowedToRun(friendlyName, section, addInId)
                    If Not allowed Then
                        i = 18
                        ' The disable request is the command "6" followed by the section name,
                        ' sent once for each module that is not allowed.
                        m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & section)
                    End If
                End If
                ' Lets pending window messages run between modules, so forms opened by
                ' AllowedToRun can paint.
                My.Application.DoEvents()
            End If

            index = index + 2
        Next index

        CheckForSecurity = True
        SharedGlobals.WriteToLog("Tick", "Leaving")
        Exit Function

ErrorHandler:
        message = "Error occurred at line " & i & ".  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, MsgBoxResult.Ok, "Tutis.CheckForTutis")
    End Function

    ''' <summary>
    ''' Asks the other side to take focus back; returns True once the request has been sent.
    ''' </summary>
    Private Function GiveFocusBack() As Boolean
        On Error GoTo ErrorHandler

        GiveFocusBack = False
        m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookTakeFocusBack)

        GiveFocusBack = True
    
        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(s, MsgBoxResult.Ok, "Tutis.GiveFocusBack")
    End Function

    ''' <summary>
    ''' Starts from True, so an empty section or an add-in id of 0 only logs a warning and lets the
    ''' module run.
    ''' </summary>
    Private Function AllowedToRun(ByVal friendlyName As String, ByVal section As String, ByVal addInId As Integer) As Boolean
        On Error GoTo ErrorHandler

        Dim enabled As Boolean

        AllowedToRun = True

        If section = "" Then
            SharedGlobals.WriteToLog("CheckSecurity", "Warning: No valid section name")
        Else
            If addInId = 0 Then
                SharedGlobals.WriteToLog("CheckSecurity", "Warning: No valid addInId for " & section)
            Else
                SharedGlobals.WriteToLog("CheckSecurity", "Checking " & section)
                ' A per-module flag under the "ElnetoSoftware" section, keyed by the section name
                ' and True when missing, chooses between the security form and the trial check.
                enabled = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", section, True)
                If enabled Then
                    Dim result As Boolean
                    Dim i As Integer
                    Dim f As Form
                    Dim t As String
                    Dim ctrl As frmSecurity

                    result = False
                    ' OpenForms is zero-based, so the loop counter is shifted by one when
                    ' indexing.
                    For i = 1 To My.Application.OpenForms.Count
                        f = My.Application.OpenForms.Item(i - 1)
                        t = f.Text
                        ' A window whose title already contains the friendly name means a check
                        ' for this module is already on screen, so no second form is opened and
                        ' the result stays True.
                        If t.Contains(friendlyName) Then
                            SharedGlobals.WriteToLog("CheckSecurity", "Found already displayed: " & t)
                            result = True
                            f = Nothing
                            Exit For
                        End If
                        f = Nothing
                    Next i

                    ' frmSecurity decides the result through ModuleCanRun, given the broadcaster,
                    ' friendly name and section.
                    If Not result Then
                        ctrl = New frmSecurity()
                        ctrl.AddInId = addInId
                        AllowedToRun = ctrl.ModuleCanRun(m_broadcast, friendlyName, section)
                    End If
                Else
                    If addInId <> 0 Then
                        Dim a As CActivation
                        Dim f As frmTrialMode

                        a = New CActivation(section, addInId)
                        ' Only a trial with exactly zero days left blocks the module; a running
                        ' trial or a non-trial activation leaves the result True.
                        If a.IsInTrialMode Then
                            If a.DaysLeftInTrial = 0 Then
                                f = New frmTrialMode()
                                f.AddInId = addInId
                                f.friendlyName = friendlyName
                                f.AppTitle = CYSUtil.YSUtil_GetAppTitle()
                                f.Section = section
                                f.Engine = m_broadcast
                                f.Activation = a
                                ' The trial form is shown without waiting, so this method returns
                                ' False while that form stays open.
                                f.Show()
                                f.TopLevel = True
                                f.BringToFront()
                                f.Refresh()
                                f.Activate()
                                AllowedToRun = False
                            End If
                        End If
                        a = Nothing
                    Else
                        SharedGlobals.WriteToLog("CheckSecurity", "Warning: Invalid addInId found")
                        AllowedToRun = False
                    End If
                End If
            End If
        End If

        Exit Function

ErrorHandler:
        Dim s As String
        s = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(s, Nothing, "Tutis.AllowedToRun")
    End Function

    ''' <summary>
    ''' Derives the section and add-in id for each matching licence file, saves the id, then checks
    ''' each module with AllowedToRun.
    ''' </summary>
    Private Function CheckDuplicateEliminators(ByVal originalFriendlyName As String, ByVal section As String) As Boolean
        On Error GoTo ErrorHandler

        Dim i As Integer

        CheckDuplicateEliminators = False
        i = 4

        Dim a As CFileList

        a = New CFileList
        ' Only files in the application folder whose names start with "Duplicate" and end in
        ' ".lic" are listed.
        a.FileNameMask = "Duplicate*.lic"
        a.FolderName = My.Application.Info.DirectoryPath
        Dim d As Boolean
        Dim t As String
        Dim addInId As Integer
        Dim j As Integer
        Dim m As String

        i = 20
        SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Looking for " & My.Application.Info.DirectoryPath & "\*.lic")
        SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Found " & a.FileCount & " candidates")
        For j = 1 To a.FileCount
            SharedGlobals.WriteToLog("CheckDuplicateEliminators", "Checking " & a.FileName(j))
            i = 22
            ' The section is the file name without its last four characters, e.g.
            ' "DuplicateTasks.lic" gives "DuplicateTasks"; this replaces the section passed in.
            section = a.FileName(j).Substring(0, Len(a.FileName(j)) - 4)
            i = 24
            ' The file text, with one trailing line break removed, must match a product name
            ' exactly to be recognised.
            t = ReadContents(My.Application.Info.DirectoryPath & "\" & a.FileName(j))
            i = 26
            ' Text not in this list leaves addInId as it was for the previous file, or 0 for the
            ' first.
            If t = "Duplicate Appointments Eliminator" Then
                addInId = 8
            ElseIf t = "Duplicate Contacts Eliminator" Then
                addInId = 9
            ElseIf t = "Duplicate Email Eliminator" Then
                addInId = 10
            ElseIf t = "Duplicate Email Eliminator Across Folders" Then
                addInId = 11
            ElseIf t = "Duplicate Journals Eliminator" Then
                addInId = 12
            ElseIf t = "Duplicate Notes Eliminator" Then
                addInId = 13
            ElseIf t = "Duplicate Posts Eliminator" Then
                addInId = 14
            ElseIf t = "Duplicate Tasks Eliminator" Then
                addInId = 15
            ElseIf t = "Duplicate Eliminator Bundle" Or t = "Eliminator Bundle" Then
                addInId = m_addInIdDuplicateEliminators
            End If
            i = 28
            ' Saving the id lets later CheckForSecurity calls find this section's id directly in
            ' the settings.
            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), section, "AddInId", addInId)

            i = 30
            ' The file text doubles as the friendly name, which AllowedToRun also uses to find
            ' forms already open.
            d = AllowedToRun(t, section, addInId)
            If Not d Then
                m_broadcast.SendToChannel("OutlookCommand", m_commandOutlookDisableOneModule & section)
            End If
        Next j

        CheckDuplicateEliminators = False
        Exit Function

ErrorHandler:
        m = "Error occurred at line " & i & ". Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(m, MsgBoxResult.Ok, "ElnetoSoftware.CheckDuplicateEliminators")
    End Function

    ''' <summary>
    ''' Returns the whole file text with a single trailing CRLF removed; on error it shows a message
    ''' and returns Nothing, which matches no product name.
    ''' </summary>
    Private Function ReadContents(ByRef filePath As String) As String
        On Error GoTo ErrorHandler

        Dim s As String
        Dim sr As System.IO.StreamReader
        Dim message As String

        sr = My.Computer.FileSystem.OpenTextFileReader(filePath)
        s = sr.ReadToEnd()
        ' Only one CRLF is stripped, so "Name\r\n\r\n" still ends with a line break and would not
        ' match.
        If s.EndsWith(vbCrLf) Then
            ReadContents = s.Substring(0, Len(s) - 2)
        Else
            ReadContents = s
        End If
        sr.Close()
        sr.Dispose()
        sr = Nothing

        Exit Function

ErrorHandler:
        message = "Error occurred.  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, MsgBoxResult.Ok, "ElnetoSoftware.ReadContacts (" & filePath & ")")
    End Function

    ''' <summary>
    ''' The data holds three header entries, section, this version and latest version, followed by
    ''' groups of section, friendly name and version. When showProgress is set, the hidden form is
    ''' shown so progress and dialogs have a visible owner.
    ''' </summary>
    Private Sub CheckForUpgrades(ByVal myCommandData As String, Optional ByVal showProgress As Boolean = False)
        On Error GoTo ErrorHandler

        Dim addInId As Integer
        Dim allowed As Boolean
        Dim friendlyName As String
        Dim index As Long
        Dim newVersion As String
        Dim section As String
        Dim message As String
        Dim sections As String()
        Dim stringSeparators As String() = {"; "}
        Dim thisVersion As String
        Dim upgradeAvailable As String
        Dim updateLocation As String
        Dim upgradeOk As Boolean
        Dim versionLatest As String
        Dim i As Integer

        i = 2
        If showProgress Then
            ' Set the mouse pointer to an hourglass.
            Cursor.Current = Cursors.WaitCursor

            TopLevel = True
            BringToFront()
            Refresh()
            Activate()
            Visible = True
            My.Application.DoEvents()
        End If
        i = 4
        ' Fewer than three entries make the indexing below fail, and the error handler hides the
        ' form again.
        sections = myCommandData.Split(stringSeparators, StringSplitOptions.RemoveEmptyEntries)
        section = sections(0)
        thisVersion = sections(1)

        versionLatest = sections(2)

        i = 6
        upgradeOk = True
        ' The date of this check is saved whenever the header is read, even if the check fails
        ' later.
        Call SaveSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", "LastUpdateCheck", Today)

        Dim u As CUpgrade
        u = New CUpgrade

        newVersion = "Unknown"
        ' A "Yes" answer for the header section applies to every group, so the per-module check
        ' below is skipped.
        upgradeAvailable = u.IsUpgradeAvailable(section, versionLatest, showProgress)

        i = 8
        SharedGlobals.WriteToLog("CheckForUpgrades", "Names: " & myCommandData)
        ' Each pass moves three entries: one inside the body, one at its end and one from the loop
        ' step, e.g. indexes 3, 6, 9 for three groups.
        For index = 3 To sections.Length - 1
            i = 10
            section = sections(index)
            friendlyName = sections(index + 1)
            index = index + 1
            newVersion = sections(index + 1)
            addInId = GetSetting(CYSUtil.YSUtil_GetAppTitle(), section, "AddInId", 0)
            ' The same per-module flag that AllowedToRun reads; a disabled module is not offered
            ' an upgrade.
            allowed = GetSetting(CYSUtil.YSUtil_GetAppTitle(), "ElnetoSoftware", section, "True")

            If allowed Then
                If upgradeAvailable <> "Yes" Then
                    i = 12
                    newVersion = u.IsUpgradeAvailable(section, newVersion, showProgress)
                End If

                ' The dialog is shown for each enabled group with an upgrade until the user
                ' accepts one; a refusal moves on to the next group.
                If upgradeAvailable = "Yes" Or newVersion = "Yes" Then
                    Dim result As MsgBoxResult
                    Dim upper As frmUpgradeAvailable

                    i = 14
                    ' Clearing this flag stops the "check complete" notice from showing later,
                    ' even if the user declines.
                    upgradeOk = False
                    SharedGlobals.WriteToLog("CheckForUpgrades", "Asking to upgrade")
                    CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
                    Dim title As String
                    title = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 210)

                    Dim extra As String
                    extra = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 211)
                    ' The form is restored and brought forward so the modal upgrade dialog opens
                    ' in front.
                    If Me.WindowState = FormWindowState.Minimized Then
                        Me.WindowState = FormWindowState.Normal
                    End If
                    TopLevel = True
                    BringToFront()
                    Refresh()
                    Activate()
                    Visible = True
                    upper = New frmUpgradeAvailable
                    upper.lblInstructions.Text = title & " " & friendlyName & " " & extra

                    result = upper.ShowDialog
                    If result = MsgBoxResult.Yes Then
                        i = 16
                        ' The first three characters of the latest version pick the download
                        ' location, e.g. "4.2.1" gives "4.2".
                        updateLocation = u.UpgradeLocation(section, versionLatest.Substring(0, 3))

                        i = 18
                        SharedGlobals.WriteToLog("CheckForUpgrades", "URL: " & updateLocation & "; showProgress: " & showProgress)
                        u.InstallUpdate(m_broadcast, updateLocation, showProgress)
                        ' Only one upgrade is installed per check; the remaining groups are not
                        ' looked at.
                        Exit For
                    End If
                End If
            End If

            index = index + 1
        Next index

        i = 20
        ' The notice appears only for a visible check where no upgrade was offered.
        If upgradeOk And showProgress Then
            CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "ElnetoSoftware")
            Dim text As String
            Dim title As String
            title = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 208)

            text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 209)
            Dim upper As frmUpgradeCheckComplete
            upper = New frmUpgradeCheckComplete
            upper.lblInstructions.Text = text
            upper.Text = title
            upper.Show()
            upper.TopLevel = True
            upper.BringToFront()
            upper.Refresh()
            upper.Activate()
        End If

        ' The form hides itself again after each check, whether or not a dialog was shown.
        Visible = False
        ' Restore the mouse pointer.
        Cursor.Current = Cursors.Default

        u = Nothing

        Exit Sub

ErrorHandler:    ' Error-handling routine.
        Cursor.Current = Cursors.Default
        Visible = False
        ' The message includes the progress marker and the last DLL error code next to the
        ' description.
        message = "Error occurred at line " & i & "(" & Err.LastDllError & ").  Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(message, Nothing, "Tutis.CheckForUpgrades")
    End Sub

    ''' <summary>
    ''' Opens a trial-mode form with fixed module values and no activation object, shown without
    ''' waiting.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As frmTrialMode

        f = New frmTrialMode
        f.AddInId = 52
        f.friendlyName = "Delete Stale Emails"
        f.AppTitle = CYSUtil.YSUtil_GetAppTitle()
        f.Section = "ElnetoSoftware"
        f.Engine = m_broadcast
        f.Show()
    End Sub
End Class
