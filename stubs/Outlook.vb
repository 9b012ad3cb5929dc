' Stand-in for Microsoft.Office.Interop.Outlook, which is not served here (and there is no COM):
' a ContactItem that holds the values it is given, with only the members that HFN uses.
Namespace Microsoft.Office.Interop.Outlook
    Public Class ContactItem
        Public Property FullName As String = ""
        Public Property GovernmentIDNumber As String = ""
        Public Property BusinessFaxNumber As String = ""
        Public Property HomeFaxNumber As String = ""
        Public Property OtherFaxNumber As String = ""

        ''' <summary>Outlook writes the item to its store; this one keeps its values in memory.</summary>
        Public Sub Save()
        End Sub
    End Class
End Namespace
