Imports System.IO

''' <summary>
''' Journal des erreurs de l'application : Trace.log dans le répertoire des données
''' (celui que nomme Fichier.ObtenirRepertoireData).
''' </summary>
Public Class TraceApp

    Private Shared ReadOnly _Verrou As New Object

    Public Shared Sub Ecrire(ex As Exception)
        Ecrire(TraceLevel.Error, ex)
    End Sub

    ''' <summary>
    ''' Ajoute une ligne datée (niveau, type, message, pile) ; ne lève jamais d'exception.
    ''' </summary>
    Public Shared Sub Ecrire(Niveau As TraceLevel, ex As Exception)
        Try
            Dim Repertoire As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" &
                    My.Application.Info.CompanyName & "\" &
                    My.Application.Info.AssemblyName
            Dim Ligne As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab &
                    Niveau.ToString & vbTab &
                    ex.GetType.FullName & vbTab &
                    ex.Message & vbTab &
                    (ex.StackTrace & "").Replace(vbCrLf, " ").Replace(vbLf, " ") & vbCrLf

            SyncLock _Verrou
                Directory.CreateDirectory(Repertoire)
                File.AppendAllText(Repertoire & "\Trace.log", Ligne, Text.Encoding.UTF8)
            End SyncLock
        Catch
            'Aucune action
        End Try
    End Sub

End Class
