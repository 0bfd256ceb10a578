' Uploads, downloads and tests remote paths through FtpWebRequest, running each operation on one
' background thread and reporting through two events. Each start method stores its file lists in
' shared fields, resets the cancel flag and starts a worker. The worker builds every request
' through CreerConnexion, lists the server directories involved first, then streams files in
' 2048-byte chunks. Uploads go to a '.tmp' name that is renamed over the target only when the run
' was not cancelled. FermerConnexion cancels by setting the shared flag that the workers poll
' after each chunk. FtpInfoFichier turns one line of a server listing into a full remote path and,
' for detailed listings, a size.
Imports System.Net
Imports Syvivex.MyTrace

Public Class FTP

    ''' <summary>
    ''' Worker of the latest started operation; each start method replaces it, so FermerConnexion
    ''' only acts on the most recent one.
    ''' </summary>
    Private _MonThreadFtp As Threading.Thread
    Private _Hote As String
    Private _Port As Integer
    Private _Utilisateur As String
    Private _MotPasse As String
    Private _TempsAttente As Integer
    Private _ModePassif As Boolean
    ''' <summary>
    ''' Parallel to _FichierDestination: entry i of both arrays forms one transfer, and the workers
    ''' index the destination array with every source index, so it must hold at least as many
    ''' entries.
    ''' </summary>
    Private _FichierSource As String()
    Private _FichierDestination As String()
    Private _RepertoireDistant As String
    Private _AfficherProgression As Boolean
    ''' <summary>
    ''' Set by FermerConnexion on the caller's thread and polled by the workers after each chunk and
    ''' each file; every start method resets it to False.
    ''' </summary>
    Private _AnnulerTransfert As Boolean
    ''' <summary>
    ''' True from a start call until the worker ends, or until FermerConnexion has had to abort it.
    ''' </summary>
    Private _ConnexionEnCours As Boolean
    Private Const TAILLE_BUFFER As Integer = 2048
    Private _MonNetworkCredential As NetworkCredential

    ''' <summary>
    ''' Raised on the worker thread with the percentage of all bytes in the batch, not of the
    ''' current file, and only when AfficherProgression is set.
    ''' </summary>
    Public Event TransfertProgression(Pourcentage As Integer)
    ''' <summary>
    ''' Raised once on the worker thread at the end of a run, with the last FTP status code, or -1
    ''' after an error, and for transfers one log line per server command. Not raised for a
    ''' cancelled transfer; TesterConnexion has no cancel check and raises it unless its thread is
    ''' aborted.
    ''' </summary>
    Public Event ResultatCommande(CodeRetour As Integer, ReponseServeur As String)

    Public ReadOnly Property Hote As String
        Get
            Return _Hote
        End Get
    End Property

    Public ReadOnly Property Port As Integer
        Get
            Return _Port
        End Get
    End Property

    Public ReadOnly Property Utilisateur As String
        Get
            Return _Utilisateur
        End Get
    End Property

    Public ReadOnly Property MotPasse As String
        Get
            Return _MotPasse
        End Get
    End Property

    Public ReadOnly Property TempsAttente As Integer
        Get
            Return _TempsAttente
        End Get
    End Property

    Public ReadOnly Property ModePassif As Boolean
        Get
            Return _ModePassif
        End Get
    End Property

    Public ReadOnly Property ConnexionEnCours As Boolean
        Get
            Return _ConnexionEnCours
        End Get
    End Property

    ''' <summary>
    ''' Read by the worker as it runs, so it must be set before the start call for the total size to
    ''' be gathered; while the total is zero no progress is raised.
    ''' </summary>
    Public Property AfficherProgression As Boolean
        Get
            Return _AfficherProgression
        End Get
        Set(value As Boolean)
            _AfficherProgression = value
        End Set
    End Property

    Sub New(Hote As String, Port As Integer, Utilisateur As String, MotPasse As String, TempsAttente As Integer, ModePassif As Boolean)
        _Hote = Hote
        _Port = Port
        _Utilisateur = Utilisateur
        _MotPasse = MotPasse
        _TempsAttente = TempsAttente
        _ModePassif = ModePassif
        ' This single credential object is assigned to every request that CreerConnexion builds.
        _MonNetworkCredential = New NetworkCredential(Utilisateur, MotPasse)
        _AnnulerTransfert = False
        _AfficherProgression = False
        _ConnexionEnCours = False
    End Sub

    Public Sub EnvoyerFichiers(FichierSource As String(), FichierDestination As String())
        _FichierSource = FichierSource
        _FichierDestination = FichierDestination
        ' Clearing the flag before starting lets a new run follow a cancelled one.
        _AnnulerTransfert = False
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadEnvoyerFichiers)
        _MonThreadFtp.Start()
    End Sub

    Public Sub EnvoyerFichiers(FichierSource As String, FichierDestination As String)
        ' Wraps the single paths in one-entry arrays so both overloads share the same worker.
        EnvoyerFichiers(New String() {FichierSource}, New String() {FichierDestination})
    End Sub

    Public Sub TelechargerFichiers(FichierSource As String(), FichierDestination As String())
        _FichierSource = FichierSource
        _FichierDestination = FichierDestination
        _AnnulerTransfert = False
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadTelechargerFichiers)
        _MonThreadFtp.Start()
    End Sub

    Public Sub TelechargerFichiers(FichierSource As String, FichierDestination As String)
        TelechargerFichiers(New String() {FichierSource}, New String() {FichierDestination})
    End Sub

    Public Sub TesterConnexion(RepertoireDistant As String)
        ' A path containing a dot is taken as a file path and cut after its last '/', so
        ' '/data/a.txt' tests '/data/'. A dotted path with no '/' becomes an empty path. A path
        ' without any dot is used unchanged as a directory.
        If RepertoireDistant.LastIndexOf("."c) = -1 Then
            _RepertoireDistant = RepertoireDistant
        Else
            _RepertoireDistant = RepertoireDistant.Substring(0, RepertoireDistant.LastIndexOf("/"c) + 1)
        End If
        _AnnulerTransfert = False
        _ConnexionEnCours = True
        _MonThreadFtp = New Threading.Thread(AddressOf ThreadTesterConnexion)
        _MonThreadFtp.Start()
    End Sub

    Private Function CreerConnexion(RepertoireFichier As String) As FtpWebRequest
        ' The remote path is appended straight after the port, so it must start with '/'.
        ' TempsAttente is in seconds: 30 becomes a 30000 ms timeout.
        Dim ftpRequest As FtpWebRequest = DirectCast(WebRequest.Create("ftp://" & _Hote & ":" & _Port.ToString & RepertoireFichier), FtpWebRequest)
        ftpRequest.Credentials = _MonNetworkCredential
        ftpRequest.Timeout = _TempsAttente * 1000
        ftpRequest.UsePassive = _ModePassif
        Return ftpRequest
    End Function

    ''' <summary>
    ''' Runs a request that needs no data stream, such as a delete or a rename, and returns its
    ''' status code. Any exception is traced and turned into -1 rather than thrown, so a failed
    ''' delete or rename does not stop the batch. OctetsTotal receives the response's content
    ''' length.
    ''' </summary>
    Private Function ExecuterCommande(ftpRequest As FtpWebRequest, Optional ByRef OctetsTotal As Long = 0) As Integer
        Dim retour As Integer
        Try
            Dim ftpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
            retour = ftpResponse.StatusCode
            OctetsTotal = ftpResponse.ContentLength
            ftpResponse.Close()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            retour = -1
        End Try
        Return retour
    End Function

    Private Sub ThreadEnvoyerFichiers()
        Dim retour As Integer
        Dim ftpRequest As FtpWebRequest = Nothing
        Dim ftpStream As System.IO.Stream
        Dim fs As System.IO.FileStream = Nothing
        Dim buffer(TAILLE_BUFFER - 1) As Byte
        Dim i, NbLu As Integer
        Dim TailleTransfert, TailleTotale As Long
        Dim FichierTempKo As String
        Dim ReponseServeur As New Text.StringBuilder
        Dim Repertoires As New HashSet(Of String)
        Dim FichiersServeur As New List(Of FtpInfoFichier)

        Try
            TailleTotale = 0
            TailleTransfert = 0
            Dim Chrono As Date = Date.MinValue
            Dim Pourcentage As Integer = 0
            Dim DerPourcentage As Integer = 0
            For i = 0 To _FichierSource.Length - 1
                ' The directory part keeps its trailing slash, and the HashSet keeps each distinct
                ' directory once, so a batch into one folder costs one listing.
                Repertoires.Add(_FichierDestination(i).Substring(0, _FichierDestination(i).LastIndexOf("/"c) + 1))
            Next
            For i = 0 To Repertoires.Count - 1
                ' A plain listing is enough here because only names are compared, to learn which
                ' targets and '.tmp' files already exist.
                FichiersServeur.AddRange(ListerFichiers(Repertoires(i), False))
            Next
            If _AfficherProgression Then
                ' All local file sizes are summed up front so that the percentage covers the whole
                ' batch.
                For i = 0 To _FichierSource.Length - 1
                    fs = New System.IO.FileStream(_FichierSource(i), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    TailleTotale += fs.Length
                    fs.Close()
                Next
            End If
            For i = 0 To _FichierSource.Length - 1
                FichierTempKo = _FichierDestination(i) & ".tmp" 'Fichier temporaire en Ko
                ' A '.tmp' left from an earlier run is deleted first, matched against the listing
                ' taken before the loop.
                If RechercheIndexFtpInfoFichier(FichiersServeur, FichierTempKo) <> -1 Then
                    'Supprime fichier temporaire en Ko sur Serveur
                    ftpRequest = CreerConnexion(FichierTempKo)
                    ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile
                    retour = ExecuterCommande(ftpRequest)
                    ReponseServeur.AppendLine("[" & retour & "] DeleteFile > " & FichierTempKo)
                End If

                'Début upload vers Serveur
                ftpRequest = CreerConnexion(FichierTempKo)
                ftpRequest.Method = WebRequestMethods.Ftp.UploadFile
                ' Bytes written to this request stream form the upload; the server's status is
                ' only read after the stream is closed.
                ftpStream = ftpRequest.GetRequestStream()
                fs = New System.IO.FileStream(_FichierSource(i), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                NbLu = fs.Read(buffer, 0, buffer.Length)
                While NbLu <> 0
                    'Envoi vers Serveur
                    ftpStream.Write(buffer, 0, NbLu)
                    TailleTransfert += NbLu
                    ' Cancel is checked after each written chunk, so the current upload stops with
                    ' a partial '.tmp' file; the rename below is then skipped and any existing
                    ' target stays untouched.
                    If _AnnulerTransfert Then Exit While
                    'Affiche progression
                    If _AfficherProgression AndAlso TailleTotale <> 0 Then
                        ' The division yields a Double that is rounded on assignment: 1024 of 4096
                        ' bytes gives 25. An event fires only when the value changes and at least
                        ' 500 ms have passed since the last one; Chrono starts at Date.MinValue,
                        ' so the first change fires at once.
                        Pourcentage = (TailleTransfert / TailleTotale) * 100
                        If Pourcentage <> DerPourcentage Then
                            If Date.Now.Subtract(Chrono).TotalMilliseconds >= 500 Then
                                Chrono = Date.Now
                                DerPourcentage = Pourcentage
                                RaiseEvent TransfertProgression(Pourcentage)
                            End If
                        End If
                    End If
                    NbLu = fs.Read(buffer, 0, buffer.Length)
                End While
                ftpStream.Close()
                fs.Close()

                'Fin upload vers Serveur
                Dim ftpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
                retour = ftpResponse.StatusCode
                ReponseServeur.AppendLine("[" & retour & "] UploadFile > " & FichierTempKo)
                ftpResponse.Close()

                If _AnnulerTransfert = False Then
                    ' The original is deleted before the rename, judged by the listing taken
                    ' before the loop.
                    If RechercheIndexFtpInfoFichier(FichiersServeur, _FichierDestination(i)) <> -1 Then
                        'Supprime fichier original sur Serveur
                        ftpRequest = CreerConnexion(_FichierDestination(i))
                        ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile
                        retour = ExecuterCommande(ftpRequest)
                        ReponseServeur.AppendLine("[" & retour & "] DeleteFile > " & _FichierDestination(i))
                    End If

                    'Renommage Fichier Temporaire sur Serveur
                    ftpRequest = CreerConnexion(FichierTempKo)
                    ftpRequest.Method = WebRequestMethods.Ftp.Rename
                    ' RenameTo gets only the file name, so the file is renamed inside the '.tmp'
                    ' file's own directory.
                    ftpRequest.RenameTo = System.IO.Path.GetFileName(_FichierDestination(i))
                    retour = ExecuterCommande(ftpRequest)
                    ReponseServeur.AppendLine("[" & retour & "] Rename > " & FichierTempKo)
                End If
                If _AnnulerTransfert Then Exit For
            Next
        Catch ex2 As Threading.ThreadAbortException
            _AnnulerTransfert = True
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            ' An error ends the batch; files already finished stay in place, and the event reports
            ' -1 with the log so far plus the message.
            retour = -1
            ReponseServeur.AppendLine(ex.Message)
            'Fermeture connexion à la fin du thread
        Finally
            ' Closes the local file when an exception left it open; after a normal run it is
            ' already closed and closing again has no effect.
            If fs IsNot Nothing Then fs.Close()
        End Try

        _ConnexionEnCours = False
        If Not _AnnulerTransfert Then
            RaiseEvent ResultatCommande(retour, ReponseServeur.ToString)
        End If
    End Sub

    Private Sub ThreadTelechargerFichiers()
        Dim retour As Integer
        Dim ftpResponse As FtpWebResponse
        Dim ftpStream As System.IO.Stream
        Dim fs As System.IO.FileStream = Nothing
        Dim buffer(TAILLE_BUFFER - 1) As Byte
        Dim i, IndexInfo, NbLu As Integer
        Dim TailleTransfert, TailleTotale As Long
        Dim ReponseServeur As New Text.StringBuilder
        Dim Repertoires As New HashSet(Of String)
        Dim FichiersServeur As New List(Of FtpInfoFichier)

        Try
            TailleTotale = 0
            TailleTransfert = 0
            Dim Chrono As Date = Date.MinValue
            Dim Pourcentage As Integer = 0
            Dim DerPourcentage As Integer = 0
            ' Server sizes serve only the progress percentage, so the detailed listing is skipped
            ' when progress is off.
            If _AfficherProgression Then
                For i = 0 To _FichierSource.Length - 1
                    Repertoires.Add(_FichierSource(i).Substring(0, _FichierSource(i).LastIndexOf("/"c) + 1))
                Next
                For i = 0 To Repertoires.Count - 1
                    FichiersServeur.AddRange(ListerFichiers(Repertoires(i), True))
                Next
                For i = 0 To _FichierSource.Length - 1
                    ' A source missing from the listing adds nothing to the total.
                    IndexInfo = RechercheIndexFtpInfoFichier(FichiersServeur, _FichierSource(i))
                    If IndexInfo <> -1 Then
                        TailleTotale += FichiersServeur(IndexInfo).Taille
                    End If
                Next
            End If
            For i = 0 To _FichierSource.Length - 1
                'Début download depuis Serveur
                Dim ftpRequest As FtpWebRequest = CreerConnexion(_FichierSource(i))
                ftpRequest.Method = WebRequestMethods.Ftp.DownloadFile
                ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
                ftpStream = ftpResponse.GetResponseStream()
                ' FileMode.Create replaces any local file of that name; after a cancel the partly
                ' written file is kept.
                fs = New System.IO.FileStream(_FichierDestination(i), System.IO.FileMode.Create)
                NbLu = ftpStream.Read(buffer, 0, buffer.Length)
                While NbLu <> 0
                    'Téléchargement depuis Serveur
                    fs.Write(buffer, 0, NbLu)
                    TailleTransfert += NbLu
                    If _AnnulerTransfert Then Exit While
                    'Affiche progression
                    If _AfficherProgression AndAlso TailleTotale <> 0 Then
                        Pourcentage = (TailleTransfert / TailleTotale) * 100
                        If Pourcentage <> DerPourcentage Then
                            If Date.Now.Subtract(Chrono).TotalMilliseconds >= 500 Then
                                Chrono = Date.Now
                                DerPourcentage = Pourcentage
                                RaiseEvent TransfertProgression(Pourcentage)
                            End If
                        End If
                    End If
                    NbLu = ftpStream.Read(buffer, 0, buffer.Length)
                End While

                'Fin download depuis Serveur
                retour = ftpResponse.StatusCode
                ReponseServeur.AppendLine("[" & retour & "] DownloadFile > " & _FichierSource(i))
                fs.Close()
                ftpStream.Close()
                ftpResponse.Close()
                If _AnnulerTransfert Then Exit For
            Next
        Catch ex2 As Threading.ThreadAbortException
            _AnnulerTransfert = True
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            retour = -1
            ReponseServeur.AppendLine(ex.Message)
            'Fermeture connexion à la fin du thread
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try

        _ConnexionEnCours = False
        If Not _AnnulerTransfert Then
            RaiseEvent ResultatCommande(retour, ReponseServeur.ToString)
        End If
    End Sub

    Private Sub ThreadTesterConnexion()
        Dim retour As Integer
        Dim reponseserveur As String
        Try
            ' The directory is listed only to obtain a status code; the listing data itself is
            ' never read.
            Dim ftpRequest As FtpWebRequest = CreerConnexion(_RepertoireDistant)
            ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory
            Dim ftpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
            retour = ftpResponse.StatusCode
            reponseserveur = ""
            ftpResponse.Close()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            retour = -1
            reponseserveur = ex.Message
            'Pas besoin de fermer le thread
        End Try
        _ConnexionEnCours = False
        RaiseEvent ResultatCommande(retour, reponseserveur)
    End Sub

    ''' <summary>
    ''' Sets the cancel flag and waits up to 2 s for the worker to stop at its next chunk. If it
    ''' has not stopped, it is aborted and then waited for without a time limit; the connection
    ''' is then no longer in progress.
    ''' </summary>
    Public Sub FermerConnexion()
        ' Does nothing when no operation has been started or when the worker has already ended.
        If _MonThreadFtp IsNot Nothing Then
            If _MonThreadFtp.IsAlive Then
                _AnnulerTransfert = True
                If _MonThreadFtp.Join(2000) = False Then
                    _MonThreadFtp.Abort()
                    _MonThreadFtp.Join()
                    _ConnexionEnCours = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one FtpInfoFichier per listing line, built with the directory passed in. Any error
    ''' is traced and yields an empty array, so callers treat an unreachable directory as empty.
    ''' </summary>
    Private Function ListerFichiers(RepertoireDistant As String, ModeDetail As Boolean) As FtpInfoFichier()
        Dim buffer(TAILLE_BUFFER - 1) As Byte
        Dim i, NbLu As Integer
        Dim ReponseServeur As New System.Text.StringBuilder
        Dim FichiersServeur As New List(Of FtpInfoFichier)
        Try
            Dim ftpRequest As FtpWebRequest = CreerConnexion(RepertoireDistant)
            If ModeDetail = False Then
                ftpRequest.Method = WebRequestMethods.Ftp.ListDirectory
            Else
                ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            End If

            Dim ftpResponse As FtpWebResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
            Dim StreamServeur As System.IO.Stream = ftpResponse.GetResponseStream()
            NbLu = StreamServeur.Read(buffer, 0, buffer.Length)
            While NbLu <> 0
                ' Each chunk is decoded separately with the system default encoding.
                ReponseServeur.Append(System.Text.Encoding.Default.GetString(buffer, 0, NbLu))
                If _AnnulerTransfert Then Exit While
                NbLu = StreamServeur.Read(buffer, 0, buffer.Length)
            End While
            StreamServeur.Close()
            ftpResponse.Close()
        Catch ex As Exception
            TraceApp.Ecrire(ex)
            Return FichiersServeur.ToArray
        End Try
        ' A cancelled listing returns no entries.
        If _AnnulerTransfert = False Then
            Dim Liste() As String = ReponseServeur.ToString.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            For i = 0 To Liste.Length - 1
                ' Lines ending in '.' are dropped, which removes the '.' and '..' entries that
                ' some servers list.
                If Liste(i).EndsWith(".") = False Then
                    FichiersServeur.Add(New FtpInfoFichier(RepertoireDistant, Liste(i)))
                End If
            Next
        End If
        Return FichiersServeur.ToArray
    End Function

    ''' <summary>
    ''' Linear, ordinal and case-sensitive match on the full remote path; returns -1 when absent.
    ''' </summary>
    Private Function RechercheIndexFtpInfoFichier(InfoFichiers As List(Of FtpInfoFichier), FichierComplet As String) As Integer
        For i = 0 To InfoFichiers.Count - 1
            If String.CompareOrdinal(FichierComplet, InfoFichiers(i).FichierComplet) = 0 Then Return i
        Next
        Return -1
    End Function

End Class

Public Class FtpInfoFichier

    Private _NomFichier As String
    Private _Repertoire As String
    Private _FichierComplet As String
    Private _Taille As Long

    Public ReadOnly Property NomFichier As String
        Get
            Return _NomFichier
        End Get
    End Property

    Public ReadOnly Property Repertoire As String
        Get
            Return _Repertoire
        End Get
    End Property

    Public ReadOnly Property FichierComplet As String
        Get
            Return _FichierComplet
        End Get
    End Property

    Public ReadOnly Property Taille As Long
        Get
            Return _Taille
        End Get
    End Property

    Public Sub New(RepertoireDistant As String, ReponseServeur As String)
        ' A line with more than 8 space- or tab-separated fields is read as a Unix-style detailed
        ' line, 'perms links owner group size month day time name': field 4 is the size and field
        ' 8 the name. Otherwise the first field is the name and the size stays 0; a size that
        ' fails to parse also leaves 0.
        Dim Details() As String = ReponseServeur.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
        If Details.Length > 8 Then      'Mode détaillé
            Long.TryParse(Details(4), _Taille)
            _NomFichier = Details(8)
        Else                            'Mode liste
            _NomFichier = Details(0)
        End If
        ' The directory always ends in '/', so '/data' and 'a.txt' give '/data/a.txt', the form
        ' that RechercheIndexFtpInfoFichier compares against.
        If Not RepertoireDistant.EndsWith("/") Then
            _Repertoire = RepertoireDistant & "/"
        Else
            _Repertoire = RepertoireDistant
        End If
        _FichierComplet = _Repertoire & _NomFichier
    End Sub

End Class
