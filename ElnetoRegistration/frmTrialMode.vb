''' <summary>Tells the user that the trial of a module has ended.</summary>
Public Class frmTrialMode
    Public Property AddInId As Integer
    Public Property friendlyName As String
    Public Property AppTitle As String
    Public Property Section As String
    Public Property Engine As IXDBroadcaster
    Public Property Activation As CActivation

    ''' <summary>
    ''' The title and label are filled in on Load, so friendlyName must be set before the form is
    ''' first shown; one left unset joins as an empty name.
    ''' </summary>
    Private Sub frmTrialMode_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = friendlyName & " - Trial Ended"
        lblInstructions.Text = "The trial of " & friendlyName & " has ended."
    End Sub
End Class
