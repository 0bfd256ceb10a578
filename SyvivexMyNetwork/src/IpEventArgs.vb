''' <summary>
''' Arguments de l'évènement <see cref="ClientTcp.DataReceived"/> : les données reçues sont dans
''' le buffer du client (<see cref="ClientTcp.ObtenirBuffer"/>).
''' </summary>
Public Class IpEventArgs : Inherits EventArgs
End Class
