' Stand-in (stubs/ServeurAffichage) for the remote race display that RemoteDisplayMessage talks
' to over TCP. Usage: mono ServeurAffichage.exe [port] (default 5000). It listens on 127.0.0.1,
' accepts several clients, prints each frame it receives with its client, and for each race GUID
' typed on its standard input sends "$5;<guid>" + CR LF to every client.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module ServeurAffichage

    Private ReadOnly Clients As New List(Of TcpClient)

    Sub Main(Arguments As String())
        Dim Port As Integer = If(Arguments.Length > 0, CInt(Arguments(0)), 5000)
        Dim Ecoute As New TcpListener(IPAddress.Loopback, Port)
        Ecoute.Start()
        Console.WriteLine("Écoute sur 127.0.0.1:" & Port)

        Dim Accepter As New Thread(Sub() AccepterClients(Ecoute))
        Accepter.IsBackground = True
        Accepter.Start()

        ' Chaque ligne lue est l'identifiant d'une nouvelle course.
        Dim Ligne As String = Console.ReadLine
        While Ligne IsNot Nothing
            Dim IdCourse As Guid
            If Guid.TryParse(Ligne.Trim, IdCourse) Then
                Envoyer("$5;" & IdCourse.ToString & vbCrLf)
            Else
                Console.WriteLine("GUID attendu : " & Ligne)
            End If
            Ligne = Console.ReadLine
        End While
    End Sub

    Private Sub AccepterClients(Ecoute As TcpListener)
        While True
            Dim Client As TcpClient = Ecoute.AcceptTcpClient
            SyncLock Clients
                Clients.Add(Client)
            End SyncLock
            Console.WriteLine("Client connecté : " & Client.Client.RemoteEndPoint.ToString)
            Dim Lire As New Thread(Sub() LireTrames(Client))
            Lire.IsBackground = True
            Lire.Start()
        End While
    End Sub

    Private Sub LireTrames(Client As TcpClient)
        Dim Nom As String = Client.Client.RemoteEndPoint.ToString
        Try
            Using Lecteur As New IO.StreamReader(Client.GetStream, Encoding.UTF8)
                ' Les trames finissent par CR LF.
                Dim Trame As String = Lecteur.ReadLine
                While Trame IsNot Nothing
                    Console.WriteLine(Nom & " : " & Trame)
                    Trame = Lecteur.ReadLine
                End While
            End Using
        Catch ex As Exception
        End Try
        SyncLock Clients
            Clients.Remove(Client)
        End SyncLock
        Client.Close()
        Console.WriteLine("Client déconnecté : " & Nom)
    End Sub

    Private Sub Envoyer(Trame As String)
        Dim Octets As Byte() = Encoding.UTF8.GetBytes(Trame)
        SyncLock Clients
            For Each Client As TcpClient In Clients
                Try
                    Client.GetStream.Write(Octets, 0, Octets.Length)
                Catch ex As Exception
                End Try
            Next
            Console.WriteLine("Envoyé à " & Clients.Count & " client(s) : " & Trame.TrimEnd)
        End SyncLock
    End Sub

End Module
