' Draws each item as an optional image from the assigned ImageList followed by its text, both
' shifted right by the item's Retrait, and expects every entry in Items to be a BoxItem.ImageItem.
' All the drawing happens in OnDrawItem, which WinForms calls only when DrawMode is owner-drawn.
' ImageList may be left Nothing, in which case only text is drawn.
Option Explicit On
Option Strict On

Public Class ListBox
    Inherits System.Windows.Forms.ListBox

    Private _ImageList As ImageList
    Public Property ImageList As ImageList
        Get
            Return _ImageList
        End Get
        Set(value As ImageList)
            _ImageList = value
        End Set
    End Property

    Public Shadows Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        Me.DoubleBuffered = False 'm'insiper : False et System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer à false dans le constructeur

        ' Fixed row height in pixels; the image is centred inside it, so 12-pixel images in a
        ' 16-pixel row start (16 - 12) \ 2 = 2 pixels below the row top.
        Me.ItemHeight = 16
        Me._ImageList = Nothing
    End Sub

    Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
        Dim rectangleTexte As System.Drawing.Rectangle
        Dim boxItem As BoxItem.ImageItem
        Dim pinceau As System.Drawing.SolidBrush = Nothing
        Dim decalageTexte As Integer
        Dim mesFormat As System.Drawing.StringFormat = Nothing

        ' Drawn before the Try so the background and focus rectangle still appear when the index
        ' is -1 or the item cannot be drawn.
        e.DrawBackground()
        e.DrawFocusRectangle()
        Try
            If e.Index <> -1 Then
                ' Any item that is not a BoxItem.ImageItem throws here, and the empty Catch then
                ' leaves that row without image or text.
                boxItem = DirectCast(MyBase.Items(e.Index), BoxItem.ImageItem)
                If Me._ImageList IsNot Nothing AndAlso boxItem.IndexImage <> -1 Then
                    Me._ImageList.Draw(e.Graphics, e.Bounds.Left + boxItem.Retrait, e.Bounds.Top + ((e.Bounds.Height - Me._ImageList.ImageSize.Height) \ 2), boxItem.IndexImage)
                    ' The text starts after the image: with Left 0, Retrait 10 and a 16-pixel
                    ' image, the text rectangle starts at 26 and is 26 pixels narrower than the
                    ' row.
                    decalageTexte = Me._ImageList.ImageSize.Width
                Else
                    decalageTexte = 0
                End If

                pinceau = New System.Drawing.SolidBrush(e.ForeColor)
                rectangleTexte = New System.Drawing.Rectangle(e.Bounds.Left + decalageTexte + boxItem.Retrait, e.Bounds.Top, e.Bounds.Width - decalageTexte - boxItem.Retrait, e.Bounds.Height)

                mesFormat = New System.Drawing.StringFormat With {
                    .Alignment = StringAlignment.Near,
                    .LineAlignment = StringAlignment.Center, 'centré verticalement
                    .Trimming = StringTrimming.EllipsisCharacter, 'texte tronqué sous forme de ...
                    .FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit 'Pas de retour à la ligne ni affichage d'une partie du texte à moitié
                }
                e.Graphics.DrawString(boxItem.Valeur, e.Font, pinceau, rectangleTexte, mesFormat)
            End If
        Catch
        End Try
        ' Released outside the Try so the brush and format are freed even when drawing fails.
        If pinceau IsNot Nothing Then
            pinceau.Dispose()
        End If
        If mesFormat IsNot Nothing Then
            mesFormat.Dispose()
        End If
        MyBase.OnDrawItem(e)
    End Sub

End Class
