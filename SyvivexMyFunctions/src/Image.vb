Imports System.Drawing.Imaging

Public Class Image

    ''' <summary>
    ''' Retourne une copie en niveaux de gris de l'image spécifiée.
    ''' </summary>
    ''' <param name="Source">Image à convertir.</param>
    Public Shared Function ConvertirNiveauGris(Source As System.Drawing.Image) As System.Drawing.Image
        Dim ImageGris As New Bitmap(Source.Width, Source.Height)
        ' Luminance : 0,3 R + 0,59 V + 0,11 B, la transparence est conservée.
        Dim Matrice As New ColorMatrix(New Single()() {
                New Single() {0.3F, 0.3F, 0.3F, 0, 0},
                New Single() {0.59F, 0.59F, 0.59F, 0, 0},
                New Single() {0.11F, 0.11F, 0.11F, 0, 0},
                New Single() {0, 0, 0, 1, 0},
                New Single() {0, 0, 0, 0, 1}})

        Using Attributs As New ImageAttributes, g As Graphics = Graphics.FromImage(ImageGris)
            Attributs.SetColorMatrix(Matrice)
            g.DrawImage(Source, New Rectangle(0, 0, Source.Width, Source.Height), 0, 0, Source.Width, Source.Height, GraphicsUnit.Pixel, Attributs)
        End Using

        Return ImageGris
    End Function

End Class
