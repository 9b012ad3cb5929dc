' Stand-in for the licence server that ElnetoRegistration.CActivation asks to confirm a module's
' licence. The real server can't be had here, so this one refuses every licence.
Namespace LicenceServer
    Public Class CLicenceServer
        Public Function ConfirmLicence(ByVal section As String, ByVal addInId As Integer) As Boolean
            Return False
        End Function
    End Class
End Namespace
