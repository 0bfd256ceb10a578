Imports System.Diagnostics.FileVersionInfo
Imports System.IO
Imports System.Text
Imports Syvivex.MyTrace

Public Class Fichier

    ''' <summary>
    ''' Obtient l'emplacement du répertoire des données de l'application.
    ''' </summary>    
    Public Shared Function ObtenirRepertoireData() As String
        ' CommonApplicationData is shared by all users of the machine.
        Dim CheminRepertoire As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" &
                My.Application.Info.CompanyName & "\" &
                My.Application.Info.AssemblyName

        ' If creation fails, the error is traced and the path is still returned, so the folder may
        ' not exist.
        Try
            'Création du répertoire s'il n'existe pas
            If Not Directory.Exists(CheminRepertoire) Then
                Directory.CreateDirectory(CheminRepertoire)
            End If
        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return CheminRepertoire
    End Function

    ''' <summary>
    ''' Fais en sorte que le nom de fichier spécifié ne contienne aucune caractère réservés ou invalide.
    ''' </summary>
    ''' <param name="NomFichier">Nom de fichier où retrancher les caractères invalides.</param>
    ''' <returns>Nom de fichier valide ne contenant que des caractères autorisés.</returns>
    Public Shared Function ObtenirNomFichierValide(NomFichier As String) As String
        Dim i As Integer
        Dim CaracteresInvalides() As Char
        Dim sb As New StringBuilder(NomFichier)

        CaracteresInvalides = Path.GetInvalidFileNameChars

        'Parcour du nom de fichier dans l'ordre inverse
        For i = sb.Length - 1 To 0 Step -1
            'Parcour du tableau de caractères invalides
            If CaracteresInvalides.Contains(sb.Chars(i)) Then
                ' Replace swaps every copy of that character at once without changing the length,
                ' so the scan stays in bounds: "a:b?c" gives "a_b_c". A Nothing name gives an
                ' empty string.
                sb.Replace(sb.Chars(i), "_"c)
            End If
        Next

        Return sb.ToString
    End Function

#Region " Texte "

    ''' <summary>
    ''' Écrit un texte <see cref="String"/> spécifié dans un fichier en utilisant l'encodage de caractère spécifié.
    ''' </summary>
    ''' <param name="Fichier">Fichier texte à ouvrir pour ajouter la chaine.</param>
    ''' <param name="Texte">Chaine à ajouter à la suite du fichier texte spécifié.</param>
    ''' <param name="Encodage">Encodage de caractère à utiliser.</param>
    ''' <remarks>Si le fichier texte spécifié n'existe pas, il sera créé.</remarks>
    Public Shared Sub EcrireTexte(Fichier As String, Texte As String, Encodage As Encoding)
        Dim FileStr As FileStream = Nothing
        Dim SW As StreamWriter = Nothing

        ' Any exception is swallowed, so a failed write returns normally with nothing written.
        Try
            ' OpenOrCreate plus the seek below appends to the file. FileShare.Read lets readers
            ' such as LireTexte open the file meanwhile, while a second writer fails to open it.
            FileStr = New FileStream(Fichier, _
                    FileMode.OpenOrCreate, _
                    FileAccess.Write, _
                    FileShare.Read)

            ' The writer is made at the end of the file, so it emits the encoding's preamble
            ' only into a new, empty file.
            FileStr.Seek(0, SeekOrigin.End)
            SW = New StreamWriter(FileStr, Encodage)
            SW.Write(Texte)

        Catch ex As Exception
            'Aucune action
        Finally
            ' Closing SW also closes FileStr. FileStr is closed separately to cover a failure in
            ' the StreamWriter constructor.
            If SW IsNot Nothing Then
                SW.Close()
            End If
            If FileStr IsNot Nothing Then
                FileStr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lis le texte <see cref="String"/> contenu dans un fichier spécifié en utilisant l'encodage de caractère spécifié.
    ''' </summary>
    ''' <param name="Fichier">Fichier texte à lire.</param>
    ''' <param name="Encodage">Encodage de caractère à utiliser.</param>
    ''' <returns>Texte <see cref="String"/> du fichier.</returns>
    ''' <remarks>Si le fichier texte spécifié n'existe pas, une chaine vide est retournée.</remarks>
    Public Shared Function LireTexte(Fichier As String, Encodage As Encoding) As String
        Dim FileStr As FileStream = Nothing
        Dim SR As StreamReader = Nothing
        Dim Texte As String = ""

        ' Any exception gives an empty string, the same result as a missing file.
        Try
            If File.Exists(Fichier) Then
                ' FileShare.ReadWrite allows reading a file that is still open for writing, such
                ' as one held by EcrireTexte.
                FileStr = New FileStream(Fichier, _
                    FileMode.Open, _
                    FileAccess.Read, _
                    FileShare.ReadWrite)

                ' A byte order mark at the start of the file takes precedence over Encodage.
                SR = New StreamReader(FileStr, Encodage)

                Texte = SR.ReadToEnd
            End If

        Catch ex As Exception
            'Aucune action
        Finally
            If SR IsNot Nothing Then
                SR.Close()
            End If
            If FileStr IsNot Nothing Then
                FileStr.Close()
            End If
        End Try

        Return Texte
    End Function

#End Region

    ''' <summary>
    ''' Obtient la version d’un fichier de type <see cref="String"/>.
    ''' </summary>
    ''' <param name="Fichier">Fichier à obtenir la version.</param>
    ''' <param name="NombreNumero">Nombre de numéro de la version à retourner. 0 retourne la version complète.</param>
    ''' <returns>Version du fichier de type <see cref="String"/>.</returns>
    Public Shared Function ObtenirVersionFichier(Fichier As String, NombreNumero As Integer) As String
        Dim fvi As FileVersionInfo

        ' A missing file throws inside the Try; the error is traced and an empty string is
        ' returned.
        Try
            fvi = GetVersionInfo(Fichier)

            ' Example: version parts 2, 5, 13, 0 give "2", "2.5" and "2.5.13" for 1 to 3. Any
            ' other value, including 4 or a negative number, returns the stored FileVersion
            ' string, whose format may differ.
            Select Case NombreNumero
                Case 1
                    Return fvi.FileMajorPart.ToString

                Case 2
                    Return fvi.FileMajorPart.ToString &
                        "." & fvi.FileMinorPart.ToString

                Case 3
                    Return fvi.FileMajorPart.ToString &
                        "." & fvi.FileMinorPart.ToString &
                        "." & fvi.FileBuildPart.ToString

                Case Else
                    Return fvi.FileVersion
            End Select

        Catch ex As Exception
            TraceApp.Ecrire(ex)
        End Try

        Return ""
    End Function

#Region " Tri "

    ''' <summary>
    ''' Retourne un tableau de nom qui ont été trié par ordre alphabétique.
    ''' </summary>
    ''' <param name="Fichiers">Tableau de nom à trier.</param>
    ''' <param name="TriAscendant">Indique qu'elle tri est à effectuer du plus petit au plus grand si True; du plus grand au plus petit si False.</param>
    ''' <returns>Tableau de nom trié.</returns>
    Public Shared Function TrierFichiersParNom(Fichiers() As String, TriAscendant As Boolean) As String()
        Dim i As Integer
        Dim j As Integer
        Dim Transfert As String

        ' A Nothing array is returned as Nothing. An empty or one-item array is returned
        ' unchanged.
        If Fichiers IsNot Nothing Then
            'Trie
            For i = 0 To Fichiers.Length - 2
                For j = i + 1 To Fichiers.Length - 1
                    If String.Compare(Fichiers(i), Fichiers(j), True) > 0 Then
                        'Transfert
                        Transfert = Fichiers(i)
                        Fichiers(i) = Fichiers(j)
                        Fichiers(j) = Transfert
                    End If
                Next j
            Next i

            ' Descending order is the ascending result reversed, so names that differ only in case
            ' also come out reversed.
            If Not TriAscendant Then
                'Du plus grand au plus petit
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Retourne un tableau de nom qui ont été trié par ordre de date de création du fichier.
    ''' </summary>
    ''' <param name="Fichiers">Tableau de nom à trier.</param>
    ''' <param name="TriAscendant">Indique qu'elle tri est à effectuer de la plus petite date à la plus grande si True; de la plus grande date à la plus petite si Fasle.</param>
    ''' <returns>Tableau de nom trié.</returns>
    Public Shared Function TrierFichiersParDateCreation(Fichiers() As String, TriAscendant As Boolean) As String()
        Dim i As Integer
        Dim ArrayDateCreationFichier() As DateTime

        If Fichiers IsNot Nothing Then
            'Obtention des dates de création des fichiers
            ReDim ArrayDateCreationFichier(Fichiers.Length - 1)
            For i = 0 To Fichiers.Length - 1
                ' A missing file does not throw here. It gets the earliest file time and sorts
                ' first in ascending order.
                ArrayDateCreationFichier(i) = File.GetCreationTime(Fichiers(i))
            Next

            'Trie
            TrierDateFichier(Fichiers, ArrayDateCreationFichier)

            If Not TriAscendant Then
                'Du plus grand au plus petit
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Retourne un tableau de nom qui ont été trié par ordre de date de dernière modification du fichier.
    ''' </summary>
    ''' <param name="Fichiers">Tableau de nom à trier.</param>
    ''' <param name="TriAscendant">Indique qu'elle tri est à effectuer de la plus petite date à la plus grande si True; de la plus grande date à la plus petite si Fasle.</param>
    ''' <returns>Tableau de nom trié.</returns>
    Public Shared Function TrierFichiersParDateModification(Fichiers() As String, TriAscendant As Boolean) As String()
        Dim i As Integer
        Dim ArrayDateModificationFichier() As DateTime

        If Fichiers IsNot Nothing Then
            'Obtention des dates de dernière modification des fichiers
            ReDim ArrayDateModificationFichier(Fichiers.Length - 1)
            For i = 0 To Fichiers.Length - 1
                ArrayDateModificationFichier(i) = File.GetLastWriteTime(Fichiers(i))
            Next

            'Trie
            TrierDateFichier(Fichiers, ArrayDateModificationFichier)

            If Not TriAscendant Then
                'Du plus grand au plus petit
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Retourne un tableau de nom qui ont été trié par ordre de date du dernier accès du fichier.
    ''' </summary>
    ''' <param name="Fichiers">Tableau de nom à trier.</param>
    ''' <param name="TriAscendant">Indique qu'elle tri est à effectuer de la plus petite date à la plus grande si True; de la plus grande date à la plus petite si Fasle.</param>
    ''' <returns>Tableau de nom trié.</returns>
    Public Shared Function TrierFichiersParDateAcces(Fichiers() As String, TriAscendant As Boolean) As String()
        Dim i As Integer
        Dim ArrayDateAccesFichier() As DateTime

        If Fichiers IsNot Nothing Then
            'Obtention des dates d'accès des fichiers
            ReDim ArrayDateAccesFichier(Fichiers.Length - 1)
            For i = 0 To Fichiers.Length - 1
                ArrayDateAccesFichier(i) = File.GetLastAccessTime(Fichiers(i))
            Next

            'Trie
            TrierDateFichier(Fichiers, ArrayDateAccesFichier)

            If Not TriAscendant Then
                'Du plus grand au plus petit
                Array.Reverse(Fichiers)
            End If
        End If

        Return Fichiers
    End Function

    ''' <summary>
    ''' Trie un tableau de nom selon le tableau de date associé.
    ''' </summary>
    ''' <param name="Fichiers">Tableau de nom à trier.</param>
    ''' <param name="DatesFichiers">Tableau de date associé au nom du tableau.</param>
    Private Shared Sub TrierDateFichier(ByRef Fichiers() As String, ByRef DatesFichiers() As DateTime)
        Dim i As Integer
        Dim j As Integer
        Dim TransfertFichier As String
        Dim TransfertDate As DateTime

        'Trie
        For i = 0 To DatesFichiers.Length - 2
            For j = i + 1 To DatesFichiers.Length - 1
                If DateTime.Compare(DatesFichiers(i), DatesFichiers(j)) > 0 Then
                    'Transfert
                    TransfertFichier = Fichiers(i)
                    TransfertDate = DatesFichiers(i)
                    DatesFichiers(i) = DatesFichiers(j)
                    Fichiers(i) = Fichiers(j)
                    DatesFichiers(j) = TransfertDate
                    Fichiers(j) = TransfertFichier
                End If
            Next
        Next
    End Sub

#End Region

End Class
