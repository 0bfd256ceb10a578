Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Syvivex.MyTrace

''' <summary>
''' Client TCP : la connexion s'ouvre et les données (UTF-8) se reçoivent sur un fil en
''' arrière-plan. Les évènements sont levés depuis ce fil.
''' </summary>
Public Class ClientTcp

    Private _Client As TcpClient
    Private _Connecte As Boolean
    Private _IpDistante As String = ""
    Private _PortDistant As Integer
    Private ReadOnly _Buffer As New StringBuilder
    Private ReadOnly _Verrou As New Object

    ''' <summary>
    ''' Levé quand une connexion s'ouvre, et quand le serveur la ferme ou qu'elle échoue ; pas
    ''' pour une connexion fermée par OuvrirConnexion ou FermerConnexion.
    ''' </summary>
    Public Event ConnectionChanged(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Levé après l'ajout des octets reçus au buffer.
    ''' </summary>
    Public Event DataReceived(sender As Object, e As IpEventArgs)

    Public ReadOnly Property Connecte As Boolean
        Get
            Return _Connecte
        End Get
    End Property

    Public ReadOnly Property IpDistante As String
        Get
            Return _IpDistante
        End Get
    End Property

    Public ReadOnly Property PortDistant As Integer
        Get
            Return _PortDistant
        End Get
    End Property

    ''' <summary>
    ''' Ferme la connexion en cours puis se connecte en arrière-plan ; retourne aussitôt.
    ''' </summary>
    ''' <param name="PortLocal">Port local, 0 pour laisser le système le choisir.</param>
    Public Sub OuvrirConnexion(AdresseIP As String, Port As Integer, PortLocal As Integer)
        Try
            FermerConnexion()

            Dim Client As New TcpClient(New IPEndPoint(IPAddress.Any, PortLocal))
            SyncLock _Verrou
                _Client = Client
                _IpDistante = AdresseIP
                _PortDistant = Port
            End SyncLock

            Dim Fil As New Thread(Sub() Recevoir(Client, AdresseIP, Port))
            Fil.IsBackground = True
            Fil.Start()
        Catch ex As Exception
            TraceApp.Ecrire(TraceLevel.Warning, ex)
        End Try
    End Sub

    Private Sub Recevoir(Client As TcpClient, AdresseIP As String, Port As Integer)
        Dim Octets(4095) As Byte
        Dim NbLu As Integer
        Dim Decodeur As Decoder = Encoding.UTF8.GetDecoder
        Dim Caracteres(Encoding.UTF8.GetMaxCharCount(Octets.Length) - 1) As Char

        Try
            Client.Connect(AdresseIP, Port)
            SyncLock _Verrou
                If Client IsNot _Client Then Exit Sub
                _Connecte = True
            End SyncLock
            RaiseEvent ConnectionChanged(Me, EventArgs.Empty)

            Dim Flux As NetworkStream = Client.GetStream
            NbLu = Flux.Read(Octets, 0, Octets.Length)
            While NbLu <> 0
                ' Le décodeur garde un caractère coupé entre deux lectures.
                Dim NbCaracteres As Integer = Decodeur.GetChars(Octets, 0, NbLu, Caracteres, 0)
                SyncLock _Buffer
                    _Buffer.Append(Caracteres, 0, NbCaracteres)
                End SyncLock
                RaiseEvent DataReceived(Me, New IpEventArgs)
                NbLu = Flux.Read(Octets, 0, Octets.Length)
            End While
        Catch ex As Exception
            If Client Is _Client Then TraceApp.Ecrire(TraceLevel.Warning, ex)
        End Try

        ' Fermée par le serveur ou en échec : seul un changement d'état est signalé.
        Dim EtaitConnecte As Boolean
        SyncLock _Verrou
            If Client IsNot _Client Then Exit Sub
            EtaitConnecte = _Connecte
            _Connecte = False
            _Client = Nothing
        End SyncLock
        Client.Close()
        If EtaitConnecte Then RaiseEvent ConnectionChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Envoie le texte en UTF-8 si connecté ; sinon n'envoie rien.
    ''' </summary>
    Public Sub EnvoyerDonnees(Texte As String)
        Try
            Dim Client As TcpClient = _Client
            If _Connecte AndAlso Client IsNot Nothing Then
                Dim Octets As Byte() = Encoding.UTF8.GetBytes(Texte)
                Client.GetStream.Write(Octets, 0, Octets.Length)
            End If
        Catch ex As Exception
            TraceApp.Ecrire(TraceLevel.Warning, ex)
        End Try
    End Sub

    Public Function ObtenirBuffer() As String
        SyncLock _Buffer
            Return _Buffer.ToString
        End SyncLock
    End Function

    Public Sub SupprimerBuffer(Index As Integer, Longueur As Integer)
        SyncLock _Buffer
            _Buffer.Remove(Index, Longueur)
        End SyncLock
    End Sub

    Public Sub FermerConnexion()
        Dim Client As TcpClient
        SyncLock _Verrou
            Client = _Client
            _Client = Nothing
            _Connecte = False
        End SyncLock
        If Client IsNot Nothing Then Client.Close()
    End Sub

End Class
