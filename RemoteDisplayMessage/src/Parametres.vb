Imports Syvivex.MyFunctions
Imports Syvivex.MyTrace

''' <summary>
''' Paramètres du programme, enregistrés dans Parametres.xml du répertoire des données.
''' </summary>
Public Class Parametres

    Public AdresseIP As String = "127.0.0.1"
    Public Port As Integer = 5000
    Public Langue As String = "fr"
    Public IdCourse As Guid = Guid.Empty
    Public RepertoireMessages As String = Fichier.ObtenirRepertoireData()
    Public FichierMessages As String = RepertoireMessages & "\Messages.txt"

    Private Shared Function ObtenirFichier() As String
        Return Fichier.ObtenirRepertoireData() & "\Parametres.xml"
    End Function

    ''' <summary>
    ''' Lit les paramètres enregistrés ; les valeurs par défaut si le fichier manque ou est illisible.
    ''' </summary>
    Public Shared Function Lire() As Parametres
        Dim Chemin As String = ObtenirFichier()
        Try
            If IO.File.Exists(Chemin) Then
                Return CType(SerialiserXml.Lire(Chemin, GetType(Parametres)), Parametres)
            End If
        Catch ex As Exception
            TraceApp.Ecrire(TraceLevel.Warning, ex)
        End Try

        Return New Parametres
    End Function

    Public Shared Sub Ecrire(Parametres As Parametres)
        SerialiserXml.Ecrire(ObtenirFichier, Parametres)
    End Sub

End Class
