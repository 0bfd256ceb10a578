' Exercises ClientTcp against local listeners. Connecter starts the background connection, lets
' the listener accept it and waits up to five seconds for ConnectionChanged, since OuvrirConnexion
' returns before the connection exists. The handlers count ConnectionChanged in Changements and
' signal the AutoResetEvent objects, so a test can wait for events raised on the client's receive
' thread. xUnit builds a new instance for each test, and Dispose closes whatever connection is
' left open.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Syvivex.MyNetwork
Imports Xunit

Public Class ClientTcpTests : Implements IDisposable

    Private ReadOnly Client As New ClientTcp
    Private Changements As Integer
    Private ReadOnly Changement As New AutoResetEvent(False)
    Private ReadOnly Reception As New AutoResetEvent(False)

    Public Sub New()
        AddHandler Client.ConnectionChanged, Sub()
                                                 ' The event is raised on the client's background
                                                 ' thread, hence the interlocked increment.
                                                 Interlocked.Increment(Changements)
                                                 Changement.Set()
                                             End Sub
        AddHandler Client.DataReceived, Sub() Reception.Set()
    End Sub

    Private Sub Connecter(A As Afficheur)
        Client.OuvrirConnexion("127.0.0.1", A.Port, 0)
        A.Accepter()
        Assert.True(Changement.WaitOne(5000))
    End Sub

    <Fact>
    Public Sub OuvrirConnexion_LeveConnectionChangedEtDonneLExtremiteDistante()
        Using A As New Afficheur
            Connecter(A)
            Assert.True(Client.Connecte)
            Assert.Equal("127.0.0.1", Client.IpDistante)
            Assert.Equal(A.Port, Client.PortDistant)
            ' Exactly one event: the opening of the connection.
            Assert.Equal(1, Changements)
        End Using
    End Sub

    <Fact>
    Public Sub EnvoyerDonnees_EnvoieLeTexteEnUtf8()
        Using A As New Afficheur
            Connecter(A)
            Client.EnvoyerDonnees("$5;NORMAL;Été" & vbCrLf)
            Assert.Equal("$5;NORMAL;Été", A.Lire())
        End Using
    End Sub

    <Fact>
    Public Sub EnvoyerDonnees_SansConnexion_NEnvoieRienEtNeLevePas()
        Client.EnvoyerDonnees("$4" & vbCrLf)
        Assert.False(Client.Connecte)
    End Sub

    <Fact>
    Public Sub DonneesRecues_AjouteesAuBufferPuisUnePartieSupprimee()
        Using A As New Afficheur
            Connecter(A)
            ' Un caractère UTF-8 coupé entre deux envois reste entier dans le buffer.
            Dim Octets = Text.Encoding.UTF8.GetBytes("$5;é" & vbCrLf & "$5")
            A.Accepter(False).GetStream.Write(Octets, 0, 5)
            Assert.True(Reception.WaitOne(5000))
            Thread.Sleep(100)
            A.Accepter(False).GetStream.Write(Octets, 5, Octets.Length - 5)
            ' "$5;é", CR LF and "$5" make 8 characters once decoded; removing the first 6 (up to
            ' and including CR LF) leaves "$5".
            Assert.True(Attendre(Function() Client.ObtenirBuffer.Length = 8, 5000))
            Assert.Equal("$5;é" & vbCrLf & "$5", Client.ObtenirBuffer)
            Client.SupprimerBuffer(0, 6)
            Assert.Equal("$5", Client.ObtenirBuffer)
        End Using
    End Sub

    <Fact>
    Public Sub FermetureParLeServeur_LeveConnectionChangedEtDeconnecte()
        Using A As New Afficheur
            Connecter(A)
            ' Closing the accepted socket makes the client's Read return 0, which ends its loop;
            ' since it was connected, ConnectionChanged is raised again, for 2 in all.
            A.Accepter(False).Close()
            Assert.True(Changement.WaitOne(5000))
            Assert.False(Client.Connecte)
            Assert.Equal(2, Changements)
        End Using
    End Sub

    <Fact>
    Public Sub ConnexionAUnPortFerme_NiEvenementNiException()
        ' Port 0 lets the system pick a free port; stopping the listener leaves that port closed,
        ' so Connect fails inside Recevoir, the error is caught, and with the client never
        ' connected no event is raised.
        Dim Ecoute As New TcpListener(IPAddress.Loopback, 0)
        Ecoute.Start()
        Dim Port As Integer = CType(Ecoute.LocalEndpoint, IPEndPoint).Port
        Ecoute.Stop()
        Client.OuvrirConnexion("127.0.0.1", Port, 0)
        Assert.False(Changement.WaitOne(1000))
        Assert.False(Client.Connecte)
    End Sub

    <Fact>
    Public Sub Reconnexion_VersUneAutreExtremite_SansEvenementPourLAncienne()
        Using A As New Afficheur, B As New Afficheur
            Connecter(A)
            ' Reopening closes the client connected to A first; A's receive thread finds its
            ' client is no longer the current one and exits without an event, so only B's
            ' connection adds one, giving 2.
            Client.OuvrirConnexion("127.0.0.1", B.Port, 0)
            B.Accepter()
            Assert.True(Changement.WaitOne(5000))
            Assert.True(Client.Connecte)
            Assert.Equal(B.Port, Client.PortDistant)
            Assert.False(Changement.WaitOne(500))
            Assert.Equal(2, Changements)
            ' FermerConnexion clears the current client before closing it, so the receive thread
            ' exits silently and no third event comes.
            Client.FermerConnexion()
            Assert.False(Client.Connecte)
            Assert.False(Changement.WaitOne(500))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.FermerConnexion()
    End Sub

End Class
