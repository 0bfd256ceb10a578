' Runs integration tests of the FTP client against a real FTP server started as a python3
' pyftpdlib process on the loopback address. ServeurFtp is an xUnit class fixture, so all tests in
' FtpTests share one server, its port and its root folder, while each test instance gets its own
' local folder. Client builds a new FTP object on each call and routes its ResultatCommande event
' into CodeRetour, Reponse and Resultat. A test therefore starts a command, waits on Resultat and
' then reads those fields. Files are compared byte by byte between the local folder and the server
' root.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Syvivex.MyFunctions
Imports Xunit

''' <summary>
''' Un vrai serveur FTP (pyftpdlib de Debian) sur 127.0.0.1, un port libre et un dossier temporaire.
''' </summary>
Public Class ServeurFtp : Implements IDisposable

    ''' <summary>
    ''' Served as the FTP root through -d, so tests create and check server-side files directly in
    ''' this folder.
    ''' </summary>
    Public ReadOnly Repertoire As String = NouveauRepertoire()
    Public ReadOnly Port As Integer
    Private ReadOnly _Processus As Process

    Public Sub New()
        ' Binding to port 0 lets the system pick a free port, and the listener is stopped at once
        ' so that the server process can bind that port itself.
        Dim Ecoute As New TcpListener(IPAddress.Loopback, 0)
        Ecoute.Start()
        Port = CType(Ecoute.LocalEndpoint, IPEndPoint).Port
        Ecoute.Stop()
        ' Listens on the loopback address and the chosen port and grants write access (-w) to
        ' Repertoire for the single account essai/secret, which Client logs in with.
        _Processus = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {Port} -w -d {Repertoire} -u essai -P secret") With {.UseShellExecute = False, .RedirectStandardError = True})
        ' Polls until the server accepts a TCP connection, sleeping 100 ms after each refusal.
        ' Once 10 s have passed, the exception filter is false and the SocketException leaves the
        ' constructor.
        Dim Fin As Date = Date.Now.AddSeconds(10)
        Do
            Try
                Using Essai As New TcpClient("127.0.0.1", Port)
                End Using
                Exit Do
            Catch ex As SocketException When Date.Now < Fin
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Processus.Kill()
        ' Dispose returns only after the process has actually ended.
        _Processus.WaitForExit()
    End Sub

End Class

Public Class FtpTests : Implements IClassFixture(Of ServeurFtp)

    Private ReadOnly Serveur As ServeurFtp
    Private ReadOnly Local As String = NouveauRepertoire()
    ''' <summary>
    ''' A manual-reset event stays set after the first result, so a test that waits for a second
    ''' result must call Reset first, as TesterConnexion does.
    ''' </summary>
    Private ReadOnly Resultat As New ManualResetEventSlim
    Private CodeRetour As Integer
    Private Reponse As String

    Public Sub New(Serveur As ServeurFtp)
        Me.Serveur = Serveur
    End Sub

    ''' <summary>
    ''' Each call builds a fresh client. The handler stores the code and text before Set, so both
    ''' are filled by the time Wait returns true.
    ''' </summary>
    Private Function Client(Optional MotPasse As String = "secret") As FTP
        Dim F As New FTP("127.0.0.1", Serveur.Port, "essai", MotPasse, 10, True)
        AddHandler F.ResultatCommande, Sub(Code, Texte)
                                           CodeRetour = Code
                                           Reponse = Texte
                                           Resultat.Set()
                                       End Sub
        Return F
    End Function

    Private Function Fichier(Nom As String, Taille As Integer) As String
        Dim Chemin As String = Path.Combine(Local, Nom)
        Dim Octets(Taille - 1) As Byte
        ' Seeding with the size makes the content depend on size alone: the three 100000-byte
        ' files below hold identical bytes.
        Call New Random(Taille).NextBytes(Octets)
        File.WriteAllBytes(Chemin, Octets)
        Return Chemin
    End Function

    <Fact>
    Public Sub EnvoyerFichiers_DeuxFichiersSousLeurNomFinalEtLExistantRemplace()
        ' b.bin already exists on the server with other content, so the upload has to replace it.
        ' The DeleteFile entry in Reponse and the absence of leftover .tmp files confirm this.
        File.WriteAllText(Path.Combine(Serveur.Repertoire, "b.bin"), "ancien")
        Dim A = Fichier("a.bin", 3000), B = Fichier("b.bin", 5000)
        Client.EnvoyerFichiers({A, B}, {"/a.bin", "/b.bin"})
        Assert.True(Resultat.Wait(20000))
        ' -1 is the code a failed command reports, as the wrong-password case below shows.
        Assert.NotEqual(-1, CodeRetour)
        Assert.Equal(File.ReadAllBytes(A), File.ReadAllBytes(Path.Combine(Serveur.Repertoire, "a.bin")))
        Assert.Equal(File.ReadAllBytes(B), File.ReadAllBytes(Path.Combine(Serveur.Repertoire, "b.bin")))
        Assert.Empty(Directory.GetFiles(Serveur.Repertoire, "*.tmp"))
        Assert.Contains("DeleteFile > /b.bin", Reponse)
    End Sub

    <Fact>
    Public Sub TelechargerFichiers_LaCopieLocaleALesOctetsDuServeur()
        Dim Octets(9999) As Byte
        Call New Random(1).NextBytes(Octets)
        File.WriteAllBytes(Path.Combine(Serveur.Repertoire, "c.bin"), Octets)
        Client.TelechargerFichiers("/c.bin", Path.Combine(Local, "c.bin"))
        Assert.True(Resultat.Wait(20000))
        Assert.Contains("DownloadFile > /c.bin", Reponse)
        Assert.Equal(Octets, File.ReadAllBytes(Path.Combine(Local, "c.bin")))
    End Sub

    <Fact>
    Public Sub TesterConnexion_CodeDeStatutPuisMoinsUnAvecUnMauvaisMotDePasse()
        Directory.CreateDirectory(Path.Combine(Serveur.Repertoire, "dossier"))
        Client.TesterConnexion("/dossier/res.txt")
        Assert.True(Resultat.Wait(20000))
        ' A successful connection test gives a positive status code with empty text, while a wrong
        ' password gives -1 with a non-empty message.
        Assert.True(CodeRetour > 0)
        Assert.Equal("", Reponse)

        Resultat.Reset()
        Client("faux").TesterConnexion("/")
        Assert.True(Resultat.Wait(20000))
        Assert.Equal(-1, CodeRetour)
        Assert.NotEqual("", Reponse)
    End Sub

    <Fact>
    Public Sub TransfertProgression_AvecAfficherProgression()
        Dim Pourcentages As New Concurrent.ConcurrentQueue(Of Integer)
        Dim F = Client()
        F.AfficherProgression = True
        AddHandler F.TransfertProgression, Sub(P) Pourcentages.Enqueue(P)
        F.EnvoyerFichiers(Fichier("gros.bin", 400000), "/gros.bin")
        Assert.True(Resultat.Wait(20000))
        Assert.NotEmpty(Pourcentages)
        ' Each reported percentage must lie between 1 and 100.
        Assert.All(Pourcentages, Sub(P) Assert.InRange(P, 1, 100))
    End Sub

    <Fact>
    Public Sub FermerConnexion_PendantUnTransfert_SansResultat()
        Dim F = Client()
        Dim Demarre As New ManualResetEventSlim
        F.AfficherProgression = True
        AddHandler F.TransfertProgression, Sub(P)
                                               ' Retient le transfert le temps de l'annuler.
                                               If Not Demarre.IsSet Then Demarre.Set() : Thread.Sleep(300)
                                           End Sub
        ' The handler blocks for 300 ms on its first call, and the 20000000-byte upload keeps
        ' running meanwhile, so FermerConnexion arrives in the middle of the transfer.
        F.EnvoyerFichiers(Fichier("long.bin", 20000000), "/long.bin")
        Assert.True(Demarre.Wait(20000))
        Assert.True(F.ConnexionEnCours)
        F.FermerConnexion()
        Assert.False(F.ConnexionEnCours)
        ' A cancelled transfer raises no result event, and the partial upload never appears under
        ' its final name.
        Assert.False(Resultat.Wait(1000))
        Assert.False(File.Exists(Path.Combine(Serveur.Repertoire, "long.bin")))

        ' Plusieurs fichiers : l'annulation pendant le premier arrête aussi les suivants.
        Dim Sources = {"e1.bin", "e2.bin", "e3.bin"}.Select(Function(N) Fichier(N, 100000)).ToArray
        Dim Distants = {"/e1.bin", "/e2.bin", "/e3.bin"}
        ' The upload pass must run first. It leaves only e1.bin.tmp on the server, then the
        ' sources are copied there so that the download pass has e1 to e3 to fetch.
        For Each Envoi In {True, False}
            Dim Annule = Client(), Premier As New ManualResetEventSlim
            Annule.AfficherProgression = True
            AddHandler Annule.TransfertProgression, Sub(P)
                                                        If Not Premier.IsSet Then Premier.Set() : Thread.Sleep(300)
                                                    End Sub
            If Envoi Then Annule.EnvoyerFichiers(Sources, Distants) Else Annule.TelechargerFichiers(Distants, Sources)
            Assert.True(Premier.Wait(20000))
            Annule.FermerConnexion()
            If Envoi Then
                Assert.Equal({"e1.bin.tmp"}, Directory.GetFiles(Serveur.Repertoire, "e*").Select(Function(N) Path.GetFileName(N)))
                For Each Source In Sources
                    File.Copy(Source, Path.Combine(Serveur.Repertoire, Path.GetFileName(Source)))
                Next
            Else
                ' The download writes into the source paths. The third local file still holding
                ' its 100000 bytes shows that the cancel did not cut it short.
                Assert.Equal(100000, New FileInfo(Sources(2)).Length)
            End If
        Next

        ' Un serveur muet : l'arrêt forcé du fil termine aussi la connexion.
        Using Muet As New Afficheur
            ' Muet listens but never sends anything, so the connection opened by TesterConnexion
            ' gets no reply before FermerConnexion is called.
            Dim Attente As New FTP("127.0.0.1", Muet.Port, "essai", "secret", 10, True)
            Attente.TesterConnexion("/")
            Attente.FermerConnexion()
            Assert.False(Attente.ConnexionEnCours)
        End Using
    End Sub

End Class
