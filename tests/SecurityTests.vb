''' <summary>
''' The security check (command 3). Each module's AddInId and trial start are saved under its
''' section, as the add-ins' installers and the first check do.
''' </summary>
Public Class SecurityTests
    ''' <summary>
    ''' trialStartedDaysAgo is taken from today, so 0 starts the trial today and a negative count
    ''' puts the start in the future; the date is written in the yyyy-MM-dd form that CActivation
    ''' reads.
    ''' </summary>
    Friend Shared Sub SaveModule(ByVal section As String, ByVal addInId As Integer, ByVal trialStartedDaysAgo As Integer)
        SaveSetting(TutisSession.AppTitle, section, "AddInId", addInId)
        SaveSetting(TutisSession.AppTitle, section, "TrialStart", Today.AddDays(-trialStartedDaysAgo).ToString("yyyy-MM-dd"))
    End Sub

    <Fact>
    Public Sub EachModuleRunsByItsIdAndItsTrial()
        ' Always (id 40) and Internal (id -1) are expected to get no form though their trials
        ' began 60 days ago; Over, 30 days ago, has 30 - 30 = 0 days left.
        SaveModule("Always", 40, 60)
        SaveModule("Internal", -1, 60)
        SaveModule("InTrial", 5, 0)
        SaveModule("Over", 6, 30)
        Using tutis As New TutisSession
            Dim command As String = "3Always; Always Module; 1.0; Internal; Internal Module; 1.0; InTrial; In Trial Module; 1.0; Over; Over Module; 1.0"

            tutis.Send(command)
            ' Replies 0 and 1 are the start-up messages, so the third answers this command: 6
            ' followed by the section whose trial is over.
            Assert.Equal("6Over", tutis.WaitForReplies(3)(2))
            Assert.Contains("30 days left", tutis.LabelText(tutis.WaitForForm("In Trial Module")))
            Assert.Contains("is over", tutis.LabelText(tutis.WaitForForm("Over Module")))
            Assert.Empty(tutis.FormsTitled("Always Module"))
            Assert.Empty(tutis.FormsTitled("Internal Module"))

            ' A form that is already open is not shown again.
            tutis.Send(command)
            ' Waiting for this log line makes sure the repeated command has been handled before
            ' forms and replies are counted.
            TutisSession.WaitFor(Function() tutis.Log().Contains("Found already displayed: Over Module"))
            Assert.Single(tutis.FormsTitled("In Trial Module"))
            Assert.Single(tutis.FormsTitled("Over Module"))
            ' Still three replies: the repeated command sends no second 6Over.
            Assert.Equal(3, tutis.Replies().Count)
        End Using
    End Sub

    <Fact>
    Public Sub DuplicateEliminatorsAreCheckedUnderTheirOwnSections()
        ' The .lic files are written beside Tutis' assembly, and the names in them are the form
        ' titles the test then waits for.
        Dim folder As String = Path.GetDirectoryName(GetType(Tutis.frmMain).Assembly.Location)

        SaveModule("Bundle", 32, 0)
        ' Started 31 days ago, past the 30 days, so DuplicateContacts is the section reported;
        ' DuplicateNotes starts today and has days left.
        SaveModule("DuplicateContacts", 0, 31)
        SaveModule("DuplicateNotes", 0, 0)
        File.WriteAllText(Path.Combine(folder, "DuplicateContacts.lic"), "Duplicate Contacts Eliminator" & vbCrLf)
        File.WriteAllText(Path.Combine(folder, "DuplicateNotes.lic"), "Duplicate Notes Eliminator")
        Try
            Using tutis As New TutisSession
                tutis.Send("3Bundle; Duplicate Eliminator Bundle; 1.0")

                Assert.Equal("6DuplicateContacts", tutis.WaitForReplies(3)(2))
                Assert.Contains("is over", tutis.LabelText(tutis.WaitForForm("Duplicate Contacts Eliminator")))
                Assert.Contains("days left", tutis.LabelText(tutis.WaitForForm("Duplicate Notes Eliminator")))
                ' The ids 9 and 13 take the place of the 0 saved above, so the check saves each
                ' eliminator's own id under its section.
                Assert.Equal("9", GetSetting(TutisSession.AppTitle, "DuplicateContacts", "AddInId"))
                Assert.Equal("13", GetSetting(TutisSession.AppTitle, "DuplicateNotes", "AddInId"))
                Assert.Equal(3, tutis.Replies().Count)
            End Using
        Finally
            ' Deleting in Finally keeps later sessions from finding these files even when an
            ' assertion fails.
            File.Delete(Path.Combine(folder, "DuplicateContacts.lic"))
            File.Delete(Path.Combine(folder, "DuplicateNotes.lic"))
        End Try
    End Sub

    <Fact>
    Public Sub ModuleSwitchedOffWithItsTrialOverIsToldSoAndDisabled()
        SaveModule("SwitchedOff", 7, 45)
        ' With SwitchedOff saved as False and a trial started 45 days ago, the test expects the
        ' trial-ended form, not the trial form.
        SaveSetting(TutisSession.AppTitle, "ElnetoSoftware", "SwitchedOff", False)
        Using tutis As New TutisSession
            tutis.Send("3SwitchedOff; Switched Off Module; 1.0")

            Assert.Equal("6SwitchedOff", tutis.WaitForReplies(3)(2))
            Assert.Contains("has ended", tutis.LabelText(tutis.WaitForForm("Switched Off Module")))
        End Using
    End Sub

    <Fact>
    Public Sub TrialLastsThirtyDaysFromTheFirstCheck()
        ' A new section name on every run, so no TrialStart is saved yet and the first CActivation
        ' saves today's date.
        Dim fresh As String = "FirstCheck" & Guid.NewGuid().ToString("N")

        CYSUtil.YSUtil_Initialize(TutisSession.AppTitle, TutisSession.AppTitle)
        ' No days since the start gives Min(30, 30 - 0) = 30.
        Assert.Equal(30, New CActivation(fresh, 5).DaysLeftInTrial)
        Assert.Equal(Today.ToString("yyyy-MM-dd"), GetSetting(TutisSession.AppTitle, fresh, "TrialStart"))
        ' Still in trial, because ConfirmLicence returns False for every section here.
        Assert.True(New CActivation(fresh, 5).IsInTrialMode)

        SaveModule("Counted", 5, 29)
        ' Started 29 days ago: 30 - 29 = 1.
        Assert.Equal(1, New CActivation("Counted", 5).DaysLeftInTrial)
        SaveModule("Counted", 5, 31)
        ' Started 31 days ago: 30 - 31 = -1, raised to 0 by Math.Max.
        Assert.Equal(0, New CActivation("Counted", 5).DaysLeftInTrial)
        SaveModule("Counted", 5, -10)
        ' Started 10 days ahead: 30 - (-10) = 40, held to 30 by Math.Min.
        Assert.Equal(30, New CActivation("Counted", 5).DaysLeftInTrial)
        SaveSetting(TutisSession.AppTitle, "Counted", "TrialStart", "someday")
        ' TryParseExact can't read this start, so m_daysLeft keeps its default of 0.
        Assert.Equal(0, New CActivation("Counted", 5).DaysLeftInTrial)
    End Sub
End Class
