' Stand-in for the XDMessaging library, which is not served here. It carries messages between
' processes on this machine through files: one folder per channel under the temp folder (for
' example /tmp/XDMessaging/TutisCommand) and one text file per message, named so that the files
' sort in the order they were sent. Every transport mode works this way.
Namespace XDMessaging
    Public Enum XDTransportMode
        HighPerformanceUI
    End Enum

    Public Class DataGram
        Public Property Channel As String
        Public Property Message As String
    End Class

    Public Class XDMessageEventArgs
        Inherits EventArgs
        Public Property DataGram As DataGram
    End Class

    Public Interface IXDListener
        Inherits IDisposable
        Event MessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs)
        Sub RegisterChannel(ByVal channelName As String)
    End Interface

    Public Interface IXDBroadcaster
        Sub SendToChannel(ByVal channelName As String, ByVal message As String)
    End Interface

    Public Class XDMessagingClient
        Public ReadOnly Property Listeners As New XDListeners
        Public ReadOnly Property Broadcasters As New XDBroadcasters

        Friend Shared Function ChannelFolder(ByVal channelName As String) As String
            Return Path.Combine(Path.GetTempPath(), "XDMessaging", channelName)
        End Function
    End Class

    Public Class XDListeners
        Public Function GetListenerForMode(ByVal mode As XDTransportMode) As IXDListener
            Return New XDFileListener
        End Function
    End Class

    Public Class XDBroadcasters
        Public Function GetBroadcasterForMode(ByVal mode As XDTransportMode, ByVal propagateNetwork As Boolean) As IXDBroadcaster
            Return New XDFileBroadcaster
        End Function
    End Class

    Friend Class XDFileBroadcaster
        Implements IXDBroadcaster

        Private Shared m_sent As Integer

        Public Sub SendToChannel(ByVal channelName As String, ByVal message As String) Implements IXDBroadcaster.SendToChannel
            Dim folder As String = XDMessagingClient.ChannelFolder(channelName)

            Directory.CreateDirectory(folder)
            m_sent += 1
            File.WriteAllText(Path.Combine(folder, Date.UtcNow.Ticks.ToString("D19") & "-" & Process.GetCurrentProcess().Id & "-" & m_sent.ToString("D6")), message)
        End Sub
    End Class

    ''' <summary>
    ''' Polls its channels' folders on a Windows Forms timer, so MessageReceived is raised on the
    ''' thread that made the listener, once for each file that appeared after its channel was
    ''' registered, in file-name order. A file is read once it has been left alone for 100 ms, so
    ''' that a message still being written is not read half-way.
    ''' </summary>
    Friend Class XDFileListener
        Implements IXDListener

        Private ReadOnly m_seen As New Dictionary(Of String, HashSet(Of String))
        Private WithEvents m_timer As New Timer With {.Interval = 100, .Enabled = True}

        Public Event MessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs) Implements IXDListener.MessageReceived

        Public Sub RegisterChannel(ByVal channelName As String) Implements IXDListener.RegisterChannel
            Dim folder As String = XDMessagingClient.ChannelFolder(channelName)

            Directory.CreateDirectory(folder)
            m_seen(channelName) = New HashSet(Of String)(Directory.GetFiles(folder))
        End Sub

        Private Sub m_timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            For Each channelName As String In m_seen.Keys.ToList()
                Dim files As String() = Directory.GetFiles(XDMessagingClient.ChannelFolder(channelName))

                Array.Sort(files, StringComparer.Ordinal)
                For Each f As String In files
                    If Not m_seen(channelName).Contains(f) Then
                        If File.GetLastWriteTimeUtc(f) > Date.UtcNow.AddMilliseconds(-100) Then
                            Exit For
                        End If
                        m_seen(channelName).Add(f)
                        Dim gram As New DataGram With {.Channel = channelName, .Message = File.ReadAllText(f)}
                        RaiseEvent MessageReceived(Me, New XDMessageEventArgs With {.DataGram = gram})
                    End If
                Next
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Dispose()
        End Sub
    End Class
End Namespace
