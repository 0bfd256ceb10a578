Imports System.IO
Imports System.Xml.Serialization

Public Class SerialiserXml

    ''' <summary>
    ''' Lit un objet du type spécifié depuis un fichier XML.
    ''' </summary>
    Public Shared Function Lire(Fichier As String, Type As Type) As Object
        Using Flux As New FileStream(Fichier, FileMode.Open, FileAccess.Read, FileShare.Read)
            Return New XmlSerializer(Type).Deserialize(Flux)
        End Using
    End Function

    ''' <summary>
    ''' Écrit l'objet spécifié dans un fichier XML, remplacé s'il existe.
    ''' </summary>
    Public Shared Sub Ecrire(Fichier As String, Objet As Object)
        Using Flux As New FileStream(Fichier, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim Serialiseur As New XmlSerializer(Objet.GetType)
            Serialiseur.Serialize(Flux, Objet)
        End Using
    End Sub

End Class
