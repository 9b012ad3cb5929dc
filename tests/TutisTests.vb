<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Tutis' start and the commands 0 and 5, and what it does with others.</summary>
Public Class TutisTests
    <Fact>
    Public Sub StartsHiddenAndSaysItIsReady()
        Using tutis As New TutisSession
            Dim handle As String = tutis.OnUi(Function() tutis.MainForm.Handle.ToString())

            ' The two start-up replies: 7, then 0 followed by the main form's window handle, the
            ' same answer that command 0 gives.
            Assert.Equal({"7", "0" & handle}, tutis.Replies())
            Assert.False(tutis.OnUi(Function() tutis.MainForm.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub CommandReadyAnswersWithTheWindowHandle()
        Using tutis As New TutisSession
            tutis.Send("0")

            Assert.Equal("0" & tutis.OnUi(Function() tutis.MainForm.Handle.ToString()), tutis.WaitForReplies(3)(2))
        End Using
    End Sub

    <Fact>
    Public Sub CommandExitEndsTutis()
        Using tutis As New TutisSession
            tutis.Send("5")

            ' Running turns false once the thread running Tutis' entry point ends.
            TutisSession.WaitFor(Function() Not tutis.Running)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownAndEmptyCommandsAreReportedAndTutisGoesOn()
        Using tutis As New TutisSession
            tutis.Send("Z")
            tutis.Send("")
            ' Closing the box titled Tutis.ProcessChannelMessage matters, as a dialog left open
            ' keeps Dispose's exit command waiting.
            tutis.CloseForm("Tutis.ProcessChannelMessage")
            tutis.Send("0")

            ' A third reply, to the 0 sent after the bad commands, shows that Tutis still answers.
            tutis.WaitForReplies(3)
            Assert.Contains("MessageReceived" & vbTab & "Unknown command", tutis.Log())
        End Using
    End Sub
End Class
