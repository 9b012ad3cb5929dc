''' <summary>Offers an upgrade; ShowDialog returns Yes or No, the DialogResult of the button pressed.</summary>
Public Class frmUpgradeAvailable
End Class
