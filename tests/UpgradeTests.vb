''' <summary>
''' The update server's stand-in for the tests: a folder served by python3's http.server on
''' 127.0.0.1, holding each section's latest version and its installers.
''' </summary>
Public Class UpdateServer
    Implements IDisposable

    ''' <summary>
    ''' Fixed path under the temp folder, so every instance and every run serves and writes the same
    ''' directory; files published by one test are still there for the next.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "UpdateServer")
    Public ReadOnly Url As String
    Private ReadOnly m_server As Process

    Public Sub New()
        ' The port is found free and then released before python3 binds it, so the server and Url
        ' below share the same number.
        Dim port As Integer = FreePort()

        Directory.CreateDirectory(Folder)
        m_server = Process.Start(New ProcessStartInfo("python3", "-m http.server " & port & " --bind 127.0.0.1 --directory " & Folder) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' Redirected output must be read continuously, or python3 could block writing once the
        ' pipe fills; the asynchronous readers keep both streams drained.
        m_server.BeginOutputReadLine()
        m_server.BeginErrorReadLine()
        Url = "http://127.0.0.1:" & port & "/"
        ' Process.Start returns before python3 is listening, so the constructor waits until a TCP
        ' listener appears on the port; tests then never request before the server is up.
        TutisSession.WaitFor(Function() Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(e) e.Port = port))
    End Sub

    ''' <summary>A port on 127.0.0.1 that nothing listens on.</summary>
    Public Shared Function FreePort() As Integer
        ' Port 0 asks the OS for any free loopback port, which is read back from LocalEndpoint
        ' before the listener is stopped.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)

        probe.Start()
        FreePort = DirectCast(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
    End Function

    Public Sub Publish(ByVal section As String, ByVal latestVersion As String)
        ' Writes Folder\section.txt holding only the version and a CRLF; for example
        ' Publish("Wanted", "3.1") serves "3.1" plus CRLF as Wanted.txt.
        File.WriteAllText(Path.Combine(Folder, section & ".txt"), latestVersion & vbCrLf)
    End Sub

    ''' <summary>
    ''' Publishes an installer for section and major.minor: a program that, once started, writes
    ''' the file that InstalledMarker names.
    ''' </summary>
    Public Sub PublishInstaller(ByVal section As String, ByVal majorMinor As String)
        ' For "Wanted" and "2.0" the assembly is Wanted-2.0 and is saved as Folder\Wanted-2.0.exe.
        Dim name As New Reflection.AssemblyName(section & "-" & majorMinor)
        Dim builder = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, Folder)
        Dim type = builder.DefineDynamicModule(name.Name, name.Name & ".exe").DefineType("Installer")
        Dim main = type.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static)
        Dim il = main.GetILGenerator()

        ' The emitted Main is File.WriteAllText(InstalledMarker(section), majorMinor), so running
        ' the installer leaves a marker whose content is the installed major.minor.
        il.Emit(OpCodes.Ldstr, InstalledMarker(section))
        il.Emit(OpCodes.Ldstr, majorMinor)
        il.Emit(OpCodes.Call, GetType(File).GetMethod("WriteAllText", {GetType(String), GetType(String)}))
        il.Emit(OpCodes.Ret)
        ' The type must be created before the assembly is saved, and SetEntryPoint makes the saved
        ' module a runnable exe with Main as its start.
        type.CreateType()
        builder.SetEntryPoint(main)
        builder.Save(name.Name & ".exe")
    End Sub

    Public Function InstalledMarker(ByVal section As String) As String
        Return Path.Combine(Folder, section & ".installed")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' As a class fixture, one server serves all tests in UpgradeTests and is killed once after
        ' the last of them.
        m_server.Kill()
    End Sub
End Class

''' <summary>The upgrade check (commands 1, 2 and 4) against the update server's stand-in.</summary>
Public Class UpgradeTests
    Implements IClassFixture(Of UpdateServer)

    Private ReadOnly m_server As UpdateServer

    Public Sub New(ByVal server As UpdateServer)
        m_server = server
        ' Runs before each test, pointing the app at this server again and republishing Caller,
        ' since a test may change UpgradeUrl.
        SaveSetting(TutisSession.AppTitle, "ElnetoSoftware", "UpgradeUrl", server.Url)
        server.Publish("Caller", "2.0.1")
    End Sub

    <Fact>
    Public Sub NewerModulesAreOfferedAndYesInstallsOne()
        m_server.Publish("Declined", "1.5")
        m_server.Publish("Current", "1.0")
        m_server.Publish("Wanted", "3.1")
        m_server.PublishInstaller("Wanted", "2.0")
        ' Cleared so the assertion below can only pass on a date written during this run.
        SaveSetting(TutisSession.AppTitle, "ElnetoSoftware", "LastUpdateCheck", "")
        Using tutis As New TutisSession
            ' Against published versions, Declined 1.0 < 1.5 and Wanted 3.0 < 3.1 are older, while
            ' Current 1.0 matches 1.0.
            tutis.Send("1Caller; 2.0.1; 2.0.1; Declined; Declined Module; 1.0; Current; Current Module; 1.0; Wanted; Wanted Module; 3.0")

            tutis.ClickButton(tutis.WaitForForm("Upgrade Available", "A newer version of Declined Module is available. Would you like to install it now?"), "btnNo")
            ' Current Module, being up to date, is not offered between the two.
            tutis.ClickButton(tutis.WaitForForm("Upgrade Available", "Wanted Module"), "btnYes")

            ' The marker exists only once the published installer has been fetched and run.
            TutisSession.WaitFor(Function() File.Exists(m_server.InstalledMarker("Wanted")))
            Assert.Equal(Today, CDate(GetSetting(TutisSession.AppTitle, "ElnetoSoftware", "LastUpdateCheck")))
        End Using
    End Sub

    <Fact>
    Public Sub CheckWithProgressThatFindsNothingSaysSo()
        m_server.Publish("UpToDate", "1.2")
        Using tutis As New TutisSession
            tutis.Send("2Caller; 2.0.1; 2.0.1; UpToDate; Up To Date Module; 1.2")

            Dim complete As Form = tutis.WaitForForm("Upgrade Check Complete", "All of your modules are up to date.")
            tutis.ClickButton(complete, "btnOk")
            ' The offer list is checked only after the completion form is gone.
            TutisSession.WaitFor(Function() tutis.FormsTitled("Upgrade Check Complete").Count = 0)
            Assert.Empty(tutis.FormsTitled("Upgrade Available"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckWithoutServerEndsWithNoOfferAndSaysWhy()
        m_server.Publish("Lost", "9.0")
        Using tutis As New TutisSession
            ' Cleared after the session starts but before the command, so the failure comes from
            ' the empty setting.
            SaveSetting(TutisSession.AppTitle, "ElnetoSoftware", "UpgradeUrl", "")
            tutis.Send("1Caller; 2.0.1; 2.0.1; Lost; Lost Module; 1.0")
            TutisSession.WaitFor(Function() tutis.Log().Contains("Could not check Lost for upgrades.  Reason: The setting UpgradeUrl is not set"))

            ' A port nothing listens on makes the second check fail at connection rather than on a
            ' missing setting.
            SaveSetting(TutisSession.AppTitle, "ElnetoSoftware", "UpgradeUrl", "http://127.0.0.1:" & UpdateServer.FreePort() & "/")
            tutis.Send("2Caller; 2.0.1; 2.0.1; Lost; Lost Module; 1.0")
            tutis.CloseForm("IsUpgradeAvailable")
            tutis.CloseForm("IsUpgradeAvailable")
            tutis.WaitForForm("Upgrade Check Complete")

            ' Log lines end with vbLf, so the split leaves a trailing empty entry that is skipped
            ' to reach the last real line.
            Assert.Contains("Could not check Lost for upgrades.  Reason: ", tutis.Log().Split(vbLf).Last(Function(l) l <> ""))
            Assert.Empty(tutis.FormsTitled("Upgrade Available"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandFourChecksSecurityThenUpgrades()
        SecurityTests.SaveModule("Expired", 6, 40)
        m_server.Publish("ElnetoSoftwareEngine", "2.0.1")
        m_server.Publish("Expired", "1.1")
        Using tutis As New TutisSession
            tutis.Send("4ElnetoSoftwareEngine; 2.0.1; 2.0.1; Expired; Expired Module; 1.0")

            Dim offer As Form = tutis.WaitForForm("Upgrade Available", "Expired Module")
            ' The third reply must be "6Expired" while the upgrade offer is already showing.
            Assert.Equal("6Expired", tutis.Replies()(2))
            tutis.WaitForForm("Expired Module - Trial")
            tutis.ClickButton(offer, "btnNo")
        End Using
    End Sub

    <Fact>
    Public Sub VersionsAreComparedAsNumbers()
        Dim upgrade As New CUpgrade

        CYSUtil.YSUtil_Initialize(TutisSession.AppTitle, TutisSession.AppTitle)
        m_server.Publish("Numbers", "4.10")
        ' Compared as text "4.10" would sort before "4.9"; as numbers 10 > 9, so 4.10 counts as
        ' newer.
        Assert.Equal("Yes", upgrade.IsUpgradeAvailable("Numbers", "4.9", False))
        Assert.Equal("No", upgrade.IsUpgradeAvailable("Numbers", "4.10", False))
        ' An installed 4.10.1 is past the published 4.10, so no upgrade is offered.
        Assert.Equal("No", upgrade.IsUpgradeAvailable("Numbers", "4.10.1", False))
        m_server.Publish("Numbers", "soon")
        ' A published value that is not a version gives "Unknown" instead of Yes or No.
        Assert.Equal("Unknown", upgrade.IsUpgradeAvailable("Numbers", "4.9", False))
    End Sub
End Class
