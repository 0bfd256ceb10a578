Public Class Ecran

    ''' <summary>
    ''' Assure la visibilité d'un objet <see cref="Form"/> spécifié sur un objet <see cref="Screen"/> spécifié.
    ''' </summary>
    ''' <param name="Ecran">Écran ou déplacer le formulaire spécifié.</param>
    ''' <param name="frm">Formulaire à déplacer dans les limites de l'écran spécifié.</param>
    ''' <param name="Centrer">Option permettant de centrer la forme sur l'écran. La dimension du formulaire est conservée.</param>
    ''' <remarks>Cette fonction ne modifie pas le paramètre <see cref="Form.StartPosition"/> du formulaire spécifié.</remarks>
    Public Shared Sub FormVisible(Ecran As Screen, frm As Form, Optional Centrer As Boolean = False)
        Dim Position As Rectangle

        ' Bounds are adjusted in a copy and applied once at the end, so the form moves only one
        ' time.
        Position = frm.Bounds

        'Déplacement dans l'écran
        If Position.X < Ecran.WorkingArea.X Then
            Position.X = Ecran.WorkingArea.X
        End If
        If Position.Y < Ecran.WorkingArea.Y Then
            Position.Y = Ecran.WorkingArea.Y
        End If

        ' To fit the right and bottom edges the form is moved back, and shrunk only where it is
        ' larger than the working area. A working area of 0 to 1920 with X 1800 and width 400
        ' gives X 1520; with width 2000 it gives X 0 and width 1920.
        If Position.Right > Ecran.WorkingArea.Right Then
            Position.X = Math.Max(Ecran.WorkingArea.X, Ecran.WorkingArea.Right - Position.Width)
            Position.Width = Ecran.WorkingArea.Right - Position.X
        End If
        If Position.Bottom > Ecran.WorkingArea.Bottom Then
            Position.Y = Math.Max(Ecran.WorkingArea.Y, Ecran.WorkingArea.Bottom - Position.Height)
            Position.Height = Ecran.WorkingArea.Bottom - Position.Y
        End If

        'Centrage
        If Centrer Then
            ' Centring keeps the size found above. With a 1920-wide area and an 800-wide form, X
            ' is 560.
            Position.X = Ecran.WorkingArea.X + (Ecran.WorkingArea.Width - Position.Width) \ 2
            Position.Y = Ecran.WorkingArea.Y + (Ecran.WorkingArea.Height - Position.Height) \ 2
        End If

        frm.Bounds = Position
    End Sub

End Class
