''' <summary>
''' Runs Tutis from its own start, the entry point that `mono Tutis.exe` runs, on a thread of the
''' test; sends it commands and reads its replies through the XDMessaging stand-in, and reads the
''' lines it adds to the log.
''' </summary>
Public Class TutisSession
    Implements IDisposable

    Public Const AppTitle As String = "ElnetoSoftware"

    Private ReadOnly m_logFile As String = Path.Combine(Path.GetTempPath(), "ElnetoSoftware.log")
    Private ReadOnly m_replyFolder As String = Path.Combine(Path.GetTempPath(), "XDMessaging", "OutlookCommand")
    Private ReadOnly m_oldReplies As New HashSet(Of String)
    Private ReadOnly m_logStart As Long
    Private ReadOnly m_thread As Threading.Thread
    Private ReadOnly m_broadcast As IXDBroadcaster = New XDMessagingClient().Broadcasters.GetBroadcasterForMode(XDTransportMode.HighPerformanceUI, False)
    Public ReadOnly MainForm As Form

    Public Sub New()
        Directory.CreateDirectory(m_replyFolder)
        m_oldReplies.UnionWith(Directory.GetFiles(m_replyFolder))
        If File.Exists(m_logFile) Then
            m_logStart = New FileInfo(m_logFile).Length
        End If
        m_thread = New Threading.Thread(Sub() GetType(Tutis.frmMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {}}))
        m_thread.SetApartmentState(Threading.ApartmentState.STA)
        m_thread.Start()
        WaitFor(Function() Replies().Count = 2)
        MainForm = Application.OpenForms.OfType(Of Tutis.frmMain)().Single()
    End Sub

    Public ReadOnly Property Running As Boolean
        Get
            Return m_thread.IsAlive
        End Get
    End Property

    Public Sub Send(ByVal message As String)
        m_broadcast.SendToChannel("TutisCommand", message)
    End Sub

    ''' <summary>The messages Tutis sent on OutlookCommand since this session started, in order.</summary>
    Public Function Replies() As List(Of String)
        Dim files = Directory.GetFiles(m_replyFolder).Where(Function(f) Not m_oldReplies.Contains(f))

        Return files.OrderBy(Function(f) f, StringComparer.Ordinal).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function

    ''' <summary>Waits until Tutis has sent count messages since it started, and returns them.</summary>
    Public Function WaitForReplies(ByVal count As Integer) As List(Of String)
        WaitFor(Function() Replies().Count >= count)
        Return Replies()
    End Function

    Public Function Log() As String
        Using reader As New StreamReader(New FileStream(m_logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            reader.BaseStream.Seek(m_logStart, SeekOrigin.Begin)
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return DirectCast(MainForm.Invoke(f), T)
    End Function

    ''' <summary>The open forms whose titles contain text.</summary>
    Public Function FormsTitled(ByVal text As String) As List(Of Form)
        Return OnUi(Function() Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Text.Contains(text)).ToList())
    End Function

    ''' <summary>Waits for a form whose title contains text and, where it is given, whose label contains saying.</summary>
    Public Function WaitForForm(ByVal text As String, Optional ByVal saying As String = "") As Form
        Dim found As Form = Nothing

        WaitFor(Function()
                    found = FormsTitled(text).FirstOrDefault(Function(f) saying = "" OrElse LabelText(f).Contains(saying))
                    Return found IsNot Nothing
                End Function)
        Return found
    End Function

    Public Function LabelText(ByVal form As Form) As String
        Return OnUi(Function() form.Controls.Find("lblInstructions", True)(0).Text)
    End Function

    Public Sub ClickButton(ByVal form As Form, ByVal name As String)
        OnUi(Function()
                 DirectCast(form.Controls.Find(name, True)(0), Button).PerformClick()
                 Return True
             End Function)
    End Sub

    ''' <summary>Waits for a message box (or form) with this title and closes it.</summary>
    Public Sub CloseForm(ByVal text As String)
        Dim f As Form = WaitForForm(text)

        OnUi(Function()
                 f.Close()
                 Return True
             End Function)
        WaitFor(Function() Not FormsTitled(text).Contains(f))
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)

        Do Until condition()
            Assert.True(Date.Now < deadline, "Timed out")
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' Sends the exit command, which waits until Tutis has finished its work; a dialog left open
    ''' keeps it waiting, and then the application is told to exit.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_thread.IsAlive Then
            Send("5")
        End If
        If Not m_thread.Join(5000) Then
            MainForm.BeginInvoke(New MethodInvoker(AddressOf Application.Exit))
            m_thread.Join(10000)
        End If
    End Sub
End Class
