' Stand-in for ComponentOne's C1.Win.C1SuperTooltip, which is not served here: C1SuperLabel is a
' plain Label.
Namespace C1.Win.C1SuperTooltip
    Public Class C1SuperLabel
        Inherits Label
    End Class
End Namespace
