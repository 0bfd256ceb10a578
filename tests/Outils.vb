Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Aides des tests : un seul fil d'interface pour toutes les fenêtres (les instances par défaut
''' de My.Forms sont propres à un fil), l'appel des membres privés et un afficheur TCP local.
''' </summary>
Public Module Outils

    Private ReadOnly _Actions As New Concurrent.BlockingCollection(Of Action)
    Private _FilUi As Thread

    ''' <summary>
    ''' Exécute l'action sur le fil d'interface et relance son exception.
    ''' </summary>
    Public Sub SurUi(Action As Action)
        SyncLock _Actions
            If _FilUi Is Nothing Then
                _FilUi = New Thread(Sub()
                                        For Each A In _Actions.GetConsumingEnumerable
                                            A()
                                        Next
                                    End Sub)
                _FilUi.IsBackground = True
                _FilUi.SetApartmentState(ApartmentState.STA)
                _FilUi.Start()
            End If
        End SyncLock
        Dim Erreur As Exception = Nothing
        Using Fini As New ManualResetEventSlim
            _Actions.Add(Sub()
                             Try
                                 Action()
                             Catch ex As Exception
                                 Erreur = ex
                             End Try
                             Fini.Set()
                         End Sub)
            If Not Fini.Wait(60000) Then Throw New TimeoutException("fil d'interface")
        End Using
        If Erreur IsNot Nothing Then Throw New Exception(Erreur.Message, Erreur)
    End Sub

    ''' <summary>
    ''' Traite les messages de la fenêtre jusqu'à ce que la condition soit vraie (10 s au plus).
    ''' </summary>
    Public Function Attendre(Condition As Func(Of Boolean), Optional Delai As Integer = 10000) As Boolean
        Dim Fin As Date = Date.Now.AddMilliseconds(Delai)
        While Not Condition()
            If Date.Now > Fin Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return True
    End Function

    Private ReadOnly _Reponses As New List(Of System.Windows.Forms.Timer)

    ''' <summary>
    ''' Agit sur la prochaine fenêtre de type T qui s'ouvre (pas une déjà ouverte).
    ''' </summary>
    Public Sub Repondre(Of T As Form)(Reponse As Action(Of T), Optional NomType As String = Nothing)
        Dim Deja = Application.OpenForms.Cast(Of Form).ToList
        Dim Minuterie As New System.Windows.Forms.Timer With {.Interval = 50}
        _Reponses.Add(Minuterie)
        AddHandler Minuterie.Tick, Sub()
                                       Dim Fenetre = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(F) F.Visible AndAlso Not Deja.Contains(F) AndAlso (NomType Is Nothing OrElse F.GetType.Name = NomType))
                                       If Fenetre IsNot Nothing Then
                                           _Reponses.Remove(Minuterie)
                                           Minuterie.Dispose()
                                           Reponse(Fenetre)
                                       End If
                                   End Sub
        Minuterie.Start()
    End Sub

    ''' <summary>
    ''' Abandonne les réponses qu'un test précédent n'a pas utilisées.
    ''' </summary>
    Public Sub OublierReponses()
        For Each Minuterie In _Reponses
            Minuterie.Dispose()
        Next
        _Reponses.Clear()
    End Sub

    ''' <summary>
    ''' Clique le bouton de la boîte de message ouverte dont le texte est donné.
    ''' </summary>
    Public Sub RepondreMessageBox(Bouton As String)
        Repondre(Of Form)(Sub(F) F.Controls.OfType(Of Button).First(Function(B) B.Text = Bouton).PerformClick(), "MessageBoxForm")
    End Sub

    Public Function Appeler(Objet As Object, Methode As String, ParamArray Arguments As Object()) As Object
        Dim Type As Type = Objet.GetType
        Dim Info As MethodInfo = Nothing
        While Info Is Nothing
            Info = Type.GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly) _
                       .FirstOrDefault(Function(M) M.Name = Methode AndAlso M.GetParameters.Length = Arguments.Length)
            Type = Type.BaseType
        End While
        Try
            Return Info.Invoke(Objet, Arguments)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Champ privé, ou champ WithEvents (que VB range sous "_" &amp; Nom).
    ''' </summary>
    Public Function Champ(Objet As Object, Nom As String) As Object
        Dim Type As Type = Objet.GetType
        Do
            Dim Info = If(Type.GetField(Nom, BindingFlags.Instance Or BindingFlags.NonPublic), Type.GetField("_" & Nom, BindingFlags.Instance Or BindingFlags.NonPublic))
            If Info IsNot Nothing Then Return Info.GetValue(Objet)
            Type = Type.BaseType
        Loop
    End Function

    Public Function NouveauRepertoire() As String
        Dim Repertoire As String = IO.Path.Combine(IO.Path.GetTempPath, "rdm-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Repertoire)
        Return Repertoire
    End Function

End Module

''' <summary>
''' Afficheur distant du test : un TcpListener sur 127.0.0.1, un port libre.
''' </summary>
Public Class Afficheur : Implements IDisposable

    Private ReadOnly _Ecoute As New TcpListener(IPAddress.Loopback, 0)
    Private _Client As TcpClient
    Private _Lecteur As IO.StreamReader

    Public Sub New()
        _Ecoute.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(_Ecoute.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Attend le client (en traitant les messages de l'interface si demandé).
    ''' </summary>
    Public Function Accepter(Optional Interface_ As Boolean = False) As TcpClient
        If _Client IsNot Nothing Then Return _Client
        Dim Tache = _Ecoute.AcceptTcpClientAsync
        If Interface_ Then Attendre(Function() Tache.IsCompleted) Else Tache.Wait(10000)
        If Not Tache.IsCompleted Then Throw New TimeoutException("aucun client")
        _Client = Tache.Result
        _Lecteur = New IO.StreamReader(_Client.GetStream, Text.Encoding.UTF8)
        Return _Client
    End Function

    ''' <summary>
    ''' Lit la prochaine trame (sans CR LF).
    ''' </summary>
    Public Function Lire(Optional Interface_ As Boolean = False) As String
        Dim Tache = _Lecteur.ReadLineAsync
        If Interface_ Then Attendre(Function() Tache.IsCompleted) Else Tache.Wait(10000)
        If Not Tache.IsCompleted Then Throw New TimeoutException("aucune trame")
        Return Tache.Result
    End Function

    Public Sub Envoyer(Texte As String)
        Dim Octets As Byte() = Text.Encoding.UTF8.GetBytes(Texte)
        _Client.GetStream.Write(Octets, 0, Octets.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Client IsNot Nothing Then _Client.Close()
        _Ecoute.Stop()
    End Sub

End Class
