''' <summary>
''' Shows how a module's trial stands. It is shown only for a module in its trial, without
''' blocking, and its title holds the module's friendly name.
''' </summary>
Public Class frmSecurity
    Public Property AddInId As Integer

    ''' <summary>
    ''' True for a confirmed licence (no form) or a trial with days left; False, saying so, for a
    ''' trial that is over.
    ''' </summary>
    Public Function ModuleCanRun(ByVal broadcaster As IXDBroadcaster, ByVal friendlyName As String, ByVal section As String) As Boolean
        Dim a As CActivation

        a = New CActivation(section, AddInId)
        If Not a.IsInTrialMode Then
            Return True
        End If

        Text = friendlyName & " - Trial"
        If a.DaysLeftInTrial > 0 Then
            lblInstructions.Text = "Your trial of " & friendlyName & " has " & a.DaysLeftInTrial & " days left."
        Else
            lblInstructions.Text = "Your trial of " & friendlyName & " is over."
        End If
        Show()
        Return a.DaysLeftInTrial > 0
    End Function
End Class
