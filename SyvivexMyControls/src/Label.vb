' Paints a label entirely by itself: an optional background gradient from Couleur1 to Couleur2,
' then Image at its natural size with the text directly to its right, the pair placed according to
' TextAlign. OnPaint shrinks the text box to the measured text, shifts both boxes for center and
' right alignments, then sets their vertical positions row by row, lining the text up against the
' image's height. AutoSize is pinned to False and ImageAlign is hidden, since placement follows
' TextAlign alone. ObtenirRectangleImageTexte computes a separate layout that fits the image
' inside fixed margins.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class Label
    Inherits System.Windows.Forms.Label


    'Ne fonctionne pas sous vista...
    Private _Couleur1 As Color
    Private _Couleur2 As Color
    Private _AppliquerDegrade As Boolean
    ''' <summary>
    ''' Passed as the mode of the LinearGradientBrush; the default Vertical runs from Couleur1 at
    ''' the top to Couleur2 at the bottom.
    ''' </summary>
    Private _Degrade As LinearGradientMode


    'On redéfinit la marge en pixel (max 6 pour un carré)
    'entre le bord de l'image et celui du texte
    Private Const MARGE_IMAGE As Integer = 3

    Public Shadows Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(ByVal value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    ''' <summary>
    ''' This setter and the next three each call Invalidate, so the control repaints with the new
    ''' value.
    ''' </summary>
    Public Property Couleur1() As Color
        Get
            Return _Couleur1
        End Get
        Set(ByVal value As Color)
            _Couleur1 = value
            Invalidate()
        End Set
    End Property

    Public Property Couleur2() As Color
        Get
            Return _Couleur2
        End Get
        Set(ByVal value As Color)
            _Couleur2 = value
            Invalidate()
        End Set
    End Property

    Public Property AppliquerDegrade() As Boolean
        Get
            Return _AppliquerDegrade
        End Get
        Set(ByVal value As Boolean)
            _AppliquerDegrade = value
            Invalidate()
        End Set
    End Property

    Public Property Degrade() As LinearGradientMode
        Get
            Return _Degrade
        End Get
        Set(ByVal value As LinearGradientMode)
            _Degrade = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' OnPaint places the image by TextAlign and never reads ImageAlign, so it is hidden from the
    ''' designer and the editor.
    ''' </summary>
    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Shadows Property ImageAlign() As System.Drawing.ContentAlignment
        Get
            Return MyBase.ImageAlign
        End Get
        Set(ByVal value As System.Drawing.ContentAlignment)
            MyBase.ImageAlign = value
        End Set
    End Property
    ''' <summary>
    ''' Drives both the StringFormat alignment and the box shifts in OnPaint.
    ''' </summary>
    Public Overrides Property TextAlign() As ContentAlignment
        Get
            Return MyBase.TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            MyBase.TextAlign = value
            Invalidate()
        End Set
    End Property

    <Browsable(False)> _
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            ' Any value, True included, stores False; the reason is given in OnPaint.
            MyBase.AutoSize = False
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        MyBase.DoubleBuffered = False
        ' Allows a Transparent BackColor.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.AutoSize = False
        _Couleur1 = Color.Gainsboro
        _Couleur2 = Color.Silver
        _AppliquerDegrade = False
        _Degrade = LinearGradientMode.Vertical
        Me.TextAlign = ContentAlignment.TopLeft
    End Sub

    ''' <summary>
    ''' Everything visible is drawn here; MyBase.OnPaint is never called, so the base label's own
    ''' text and image drawing does not run.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' In ne peut pas changer AutoSize. Quoi qu'il arrive il est faux.
        ' La raison est que OnPaint est modifié de proche en proche sans possibilité de contrôle.
        ' La recalculation de la taille oscille entre deux tailles sans jamais se stabiliser ou
        ' Sur deux modifications (alignement ou autre).On essaie de calculer la taille de façon à retrouver la même à chaque modification de proche en proche

        Dim DegradeLabel As LinearGradientBrush = Nothing
        Dim SolidBrush As SolidBrush = Nothing
        Dim RectangleImage As Rectangle
        Dim RectangleTexte As Rectangle
        Dim TailleTexte As SizeF
        Dim Decalage As Integer
        Dim DecalageV As Integer
        Dim FormatLabel As StringFormat


        ' A client area of one pixel or less in either direction paints nothing, not even the
        ' gradient.
        If ClientRectangle.Width <= 1 OrElse ClientRectangle.Height <= 1 Then Exit Sub

        If _AppliquerDegrade = True Then
            ' The brush spans the whole client area, so a partial repaint continues the same
            ' gradient. When AppliquerDegrade is False, nothing fills the background here.
            DegradeLabel = New LinearGradientBrush(ClientRectangle, _Couleur1, _Couleur2, _Degrade)
            e.Graphics.FillRectangle(DegradeLabel, e.ClipRectangle)
        End If

        If Me.Image IsNot Nothing Then
            ' The image keeps its natural size at the top-left; the text box starts right after it
            ' with no gap and takes the remaining width and the full height.
            RectangleImage = New Rectangle(0, 0, Image.Width, Image.Height)
            RectangleTexte = New Rectangle(Me.Image.Width, 0, ClientRectangle.Width - Me.Image.Width, ClientRectangle.Height)
        Else
            RectangleImage = Rectangle.Empty
            RectangleTexte = ClientRectangle
        End If

        FormatLabel = New StringFormat()
        ' Character trimming applies both to the measurement and to the drawing, which share this
        ' format.
        FormatLabel.Trimming = StringTrimming.Character

        'Taille Texte
        TailleTexte = e.Graphics.MeasureString(Me.Text, Me.Font, RectangleTexte.Size, FormatLabel)

        ' Il s'avère que Mesure Texte donne une taille de 1 de trop. Pas très aimable.
        ' Par contre ça doit alimenter la boucle pour sur la résolution de couper à moins 1
        ' pour pouvoir bénéficier de la mesure exacte du texte
        ' et pas du moins le plus petit possible
        If RectangleTexte.Width > TailleTexte.Width Then RectangleTexte.Width = TailleTexte.Width + 1
        ' With the width test above, the text box shrinks to the measured size plus one pixel:
        ' client 200 by 40, no image, text measuring 57.3 by 15.2 gives a box of 58 by 16 at the
        ' origin. A box already smaller than the measure is left as is.
        If RectangleTexte.Height > TailleTexte.Height Then RectangleTexte.Height = TailleTexte.Height + 1

        Select Case Me.TextAlign

            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                If Me.TextAlign = ContentAlignment.TopCenter Then
                    ' Example continuing 200 wide with a 58-wide text and no image: (200 - 0 - 58)
                    ' \ 2 is 71. A negative result, when image and text are wider than the client,
                    ' leaves both at the left.
                    Decalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                    If Decalage > 0 Then
                        RectangleImage.X += Decalage
                        RectangleTexte.X += Decalage
                    End If
                    FormatLabel.Alignment = StringAlignment.Center
                    FormatLabel.LineAlignment = StringAlignment.Near
                Else
                    If Me.TextAlign = ContentAlignment.TopRight Then
                        ' Right alignment takes the whole spare width: 200 - 58 gives 142, so the
                        ' text ends at the right edge.
                        Decalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                        If Decalage > 0 Then
                            RectangleImage.X += Decalage
                            RectangleTexte.X += Decalage
                        End If
                        FormatLabel.Alignment = StringAlignment.Far
                        FormatLabel.LineAlignment = StringAlignment.Near
                    Else
                        FormatLabel.Alignment = StringAlignment.Near
                        FormatLabel.LineAlignment = StringAlignment.Near
                    End If
                End If
                ' Top row: the image stays at the top, and when it is taller than the text, the
                ' text moves down by half the difference to centre on it: image 32 high and text
                ' 16 gives a text Y of 8. Otherwise the text stays at the top.
                DecalageV = (RectangleImage.Height - RectangleTexte.Height) \ 2
                If DecalageV > 0 Then
                    RectangleTexte.Y += DecalageV
                End If

            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                If Me.TextAlign = ContentAlignment.MiddleCenter Then
                    Decalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                    If Decalage > 0 Then
                        RectangleImage.X += Decalage
                        RectangleTexte.X += Decalage
                    End If
                    FormatLabel.Alignment = StringAlignment.Center
                    FormatLabel.LineAlignment = StringAlignment.Center
                Else
                    If Me.TextAlign = ContentAlignment.MiddleRight Then
                        Decalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                        If Decalage > 0 Then
                            RectangleImage.X += Decalage
                            RectangleTexte.X += Decalage
                        End If
                        FormatLabel.Alignment = StringAlignment.Far
                        FormatLabel.LineAlignment = StringAlignment.Center
                    Else
                        FormatLabel.Alignment = StringAlignment.Near
                        FormatLabel.LineAlignment = StringAlignment.Center
                    End If
                End If
                ' Middle row: image and text are each centred in the client height on their own,
                ' so they share a centre line: with height 40, an image of 32 sits at Y 4 and text
                ' of 16 at Y 12.
                DecalageV = (ClientRectangle.Height - RectangleImage.Height) \ 2
                If DecalageV > 0 Then
                    RectangleImage.Y += DecalageV
                End If
                DecalageV = (ClientRectangle.Height - RectangleTexte.Height) \ 2
                If DecalageV > 0 Then
                    RectangleTexte.Y += DecalageV
                End If

            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                If Me.TextAlign = ContentAlignment.BottomCenter Then
                    Decalage = (ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width) \ 2
                    If Decalage > 0 Then
                        RectangleImage.X += Decalage
                        RectangleTexte.X += Decalage
                    End If
                    FormatLabel.Alignment = StringAlignment.Center
                    FormatLabel.LineAlignment = StringAlignment.Far
                Else
                    If Me.TextAlign = ContentAlignment.BottomRight Then
                        Decalage = ClientRectangle.Width - RectangleImage.Width - RectangleTexte.Width
                        If Decalage > 0 Then
                            RectangleImage.X += Decalage
                            RectangleTexte.X += Decalage
                        End If
                        FormatLabel.Alignment = StringAlignment.Far
                        FormatLabel.LineAlignment = StringAlignment.Far
                    Else
                        FormatLabel.Alignment = StringAlignment.Near
                        FormatLabel.LineAlignment = StringAlignment.Far
                    End If
                End If
                ' Bottom row: both boxes are pushed to the bottom, then the text is raised to the
                ' image's centre: height 40, image 32 and text 16 give image Y 8 and text Y 24,
                ' then 24 - 8 = 16, so both centres are at 24.
                DecalageV = ClientRectangle.Height - RectangleImage.Height
                If DecalageV > 0 Then
                    RectangleImage.Y += DecalageV
                End If
                DecalageV = ClientRectangle.Height - RectangleTexte.Height
                If DecalageV > 0 Then
                    RectangleTexte.Y += DecalageV
                End If
                DecalageV = (RectangleImage.Height - RectangleTexte.Height) \ 2
                If DecalageV > 0 Then
                    RectangleTexte.Y -= DecalageV
                End If

        End Select


        If Me.Image IsNot Nothing AndAlso RectangleImage <> Rectangle.Empty Then
            e.Graphics.DrawImage(Me.Image, RectangleImage)
        End If

        ' Drawn in ForeColor inside the shrunk box, with the alignment chosen above applied within
        ' it.
        If Me.Text <> "" Then
            SolidBrush = New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, SolidBrush, RectangleTexte, FormatLabel)
        End If

        If DegradeLabel IsNot Nothing Then
            DegradeLabel.Dispose()
        End If
        If SolidBrush IsNot Nothing Then
            SolidBrush.Dispose()
        End If
        If FormatLabel IsNot Nothing Then
            FormatLabel.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Fills both boxes for a layout that keeps the image MARGE_IMAGE pixels inside the top and
    ''' bottom edges and leaves MARGE_IMAGE pixels between image and text.
    ''' </summary>
    Private Sub ObtenirRectangleImageTexte(ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle)
        Dim hImage, wImage As Integer

        If Me.Image IsNot Nothing Then
            wImage = ClientRectangle.Width
            hImage = ClientRectangle.Height - MARGE_IMAGE * 2

            ' Example: client 100 by 30 gives wImage 100 and hImage 24; a 16 by 16 image fits both
            ' and is kept at (0, 3), since (30 - 24) \ 2 always equals MARGE_IMAGE. A 40 by 40
            ' image does not fit, and as 100 is more than 24 it becomes a 24 by 24 square at (0,
            ' 3).
            If wImage > Me.Image.Width AndAlso hImage > Me.Image.Height Then
                RectangleImage = New Rectangle(ClientRectangle.X, (ClientRectangle.Height - hImage) \ 2, Image.Width, Image.Height)
            Else
                If wImage > hImage Then
                    RectangleImage = New Rectangle(ClientRectangle.X, MARGE_IMAGE, hImage, hImage)
                Else
                    ' Taken when the client is no wider than its reduced height; the image becomes
                    ' a square as wide as the client, centred vertically.
                    RectangleImage = New Rectangle(ClientRectangle.X, (ClientRectangle.Height - wImage) \ 2, wImage, wImage)
                End If
            End If
            ' Il faut que le rectangle définissant l'espace d'affichage du texte commençe à la droite du rectangle de l'image.
            RectangleTexte = Rectangle.FromLTRB(RectangleImage.Right + MARGE_IMAGE, ClientRectangle.Top, ClientRectangle.Right, ClientRectangle.Height)
        Else
            ' With no image the text box spans the whole client width; its bottom is
            ' ClientRectangle.Height in both branches.
            RectangleImage = Rectangle.Empty
            RectangleTexte = Rectangle.FromLTRB(ClientRectangle.X, ClientRectangle.Top, ClientRectangle.Right, ClientRectangle.Height)
        End If
        ' Every text box moves down 2 pixels and keeps its size: for the 16-pixel image above, the
        ' text box runs from (19, 2), 81 wide and 30 high.
        RectangleTexte.Offset(0, 2)
    End Sub

End Class
