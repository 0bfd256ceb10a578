' Turns a standard WinForms button into one that paints itself as a gradient-filled outline with
' optionally rounded corners, an optional image at the left and the text. OnPaint chooses the
' gradient colours by state: the selection pair when Selection is set, otherwise the hover pair
' while the mouse is over the control, otherwise the normal pair. The outline comes from
' ObtenirRectangleArrondi, driven by Arrondi and Rayon, and the image and text areas come from
' ObtenirRectangleImageTexte. Each appearance setter calls Invalidate so that a change is
' repainted. ButtonTemplateEventArgs carries a file name together with a Load or Save action.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Event data pairing a file name with whether that file is to be loaded or saved.
''' </summary>
Public Class ButtonTemplateEventArgs : Inherits EventArgs
   Public File As String
   Public Action As EnumAction
   Public Enum EnumAction
      Load
      Save
   End Enum
   Public Sub New(ByVal File As String, ByVal Action As EnumAction)
      Me.File = File
      Me.Action = Action
   End Sub
End Class

Public Class Button : Inherits Windows.Forms.Button
   ''' <summary>
   ''' Three colour pairs, each being a gradient start and end: normal, selected and mouse-over.
   ''' </summary>
   Private _Couleur1 As Color = SystemColors.GradientInactiveCaption
   Private _Couleur2 As Color = SystemColors.InactiveCaption
   Private _CouleurSelection1 As Color = SystemColors.GradientActiveCaption
   Private _CouleurSelection2 As Color = SystemColors.ActiveCaption
   Private _CouleurSouris1 As Color = SystemColors.GradientActiveCaption
   Private _CouleurSouris2 As Color = SystemColors.InactiveCaption
   Private _Degrade As LinearGradientMode = LinearGradientMode.Vertical
   Private _Selection As Boolean = False
   ''' <summary>
   ''' True between OnMouseEnter and OnMouseLeave; OnPaint uses it to pick the hover colours.
   ''' </summary>
   Private _CaptureSouris As Boolean = False
   ''' <summary>
   ''' Rayon is both the side of the square each corner arc is drawn in and the horizontal padding:
   ''' half of it insets the image and the text, so 15 gives a 7-pixel inset.
   ''' </summary>
   Private _Rayon As Integer = 15
   Private _Arrondi As EnumArrondi = EnumArrondi.Tous
   ''' <summary>
   ''' Kept for the control's lifetime and reused on every paint; only the TextAlign setter changes
   ''' its alignment.
   ''' </summary>
   Private _StringFormat As New StringFormat()
   Private Const MARGE_IMAGE As Integer = 4

   ''' <summary>
   ''' Flags can be combined with Or; Tous is 1 + 2 + 4 + 8 = 15, meaning all four corners are
   ''' rounded.
   ''' </summary>
   <Flags()>
   Public Enum EnumArrondi
      Aucun = 0
      HautGauche = 1
      HautDroite = 2
      BasGauche = 4
      BasDroite = 8
      Tous = 15
   End Enum

   Public Property Couleur1 As Color
      Set(ByVal value As Color)
         _Couleur1 = value
         Invalidate()
      End Set
      Get
         Return _Couleur1
      End Get
   End Property
   Public Property Couleur2 As Color
      Set(ByVal value As Color)
         _Couleur2 = value
         Invalidate()
      End Set
      Get
         Return _Couleur2
      End Get
   End Property
   Public Property CouleurSouris1 As Color
      Set(ByVal value As Color)
         _CouleurSouris1 = value
         Invalidate()
      End Set
      Get
         Return _CouleurSouris1
      End Get
   End Property
   Public Property CouleurSouris2 As Color
      Set(ByVal value As Color)
         _CouleurSouris2 = value
         Invalidate()
      End Set
      Get
         Return _CouleurSouris2
      End Get
   End Property
   Public Property CouleurSelection1 As Color
      Set(ByVal value As Color)
         _CouleurSelection1 = value
         Invalidate()
      End Set
      Get
         Return _CouleurSelection1
      End Get
   End Property
   Public Property CouleurSelection2 As Color
      Set(ByVal value As Color)
         _CouleurSelection2 = value
         Invalidate()
      End Set
      Get
         Return _CouleurSelection2
      End Get
   End Property
   Public Property Degrade As LinearGradientMode
      Set(ByVal value As LinearGradientMode)
         _Degrade = value
         Invalidate()
      End Set
      Get
         Return _Degrade
      End Get
   End Property
   ''' <summary>
   ''' Hidden from the Properties window and set from code; in OnPaint it takes priority over the
   ''' hover colours.
   ''' </summary>
   <Browsable(False)>
   Public Property Selection As Boolean
      Set(ByVal value As Boolean)
         _Selection = value
         Invalidate()
      End Set
      Get
         Return _Selection
      End Get
   End Property
   Public Property Rayon As Integer
      Set(ByVal value As Integer)
         _Rayon = value
         Invalidate()
      End Set
      Get
         Return _Rayon
      End Get
   End Property
   Public Property Arrondi As EnumArrondi
      Set(ByVal value As EnumArrondi)
         _Arrondi = value
         Invalidate()
      End Set
      Get
         Return _Arrondi
      End Get
   End Property
   ''' <summary>
   ''' Maps each of the nine ContentAlignment values to a horizontal Alignment and a vertical
   ''' LineAlignment, where Near is left or top and Far is right or bottom; MiddleRight, for
   ''' example, gives Far and Center.
   ''' </summary>
   Public Overrides Property TextAlign As ContentAlignment
      Get
         Return MyBase.TextAlign
      End Get
      Set(ByVal value As ContentAlignment)
         MyBase.TextAlign = value
         Select Case MyBase.TextAlign
            Case ContentAlignment.TopLeft
               _StringFormat.Alignment = StringAlignment.Near
               _StringFormat.LineAlignment = StringAlignment.Near

            Case ContentAlignment.TopCenter
               _StringFormat.Alignment = StringAlignment.Center
               _StringFormat.LineAlignment = StringAlignment.Near

            Case ContentAlignment.TopRight
               _StringFormat.Alignment = StringAlignment.Far
               _StringFormat.LineAlignment = StringAlignment.Near

            Case ContentAlignment.MiddleLeft
               _StringFormat.Alignment = StringAlignment.Near
               _StringFormat.LineAlignment = StringAlignment.Center

            Case ContentAlignment.MiddleCenter
               _StringFormat.Alignment = StringAlignment.Center
               _StringFormat.LineAlignment = StringAlignment.Center

            Case ContentAlignment.MiddleRight
               _StringFormat.Alignment = StringAlignment.Far
               _StringFormat.LineAlignment = StringAlignment.Center

            Case ContentAlignment.BottomLeft
               _StringFormat.Alignment = StringAlignment.Near
               _StringFormat.LineAlignment = StringAlignment.Far

            Case ContentAlignment.BottomCenter
               _StringFormat.Alignment = StringAlignment.Center
               _StringFormat.LineAlignment = StringAlignment.Far

            Case ContentAlignment.BottomRight
               _StringFormat.Alignment = StringAlignment.Far
               _StringFormat.LineAlignment = StringAlignment.Far
         End Select
         Invalidate()
      End Set
   End Property
   ''' <summary>
   ''' Re-declared so the base class's protected DoubleBuffered flag can be read and set from
   ''' outside; the constructor turns it off.
   ''' </summary>
   Public Overloads Property DoubleBuffered As Boolean
      Get
         Return MyBase.DoubleBuffered
      End Get
      Set(ByVal value As Boolean)
         MyBase.DoubleBuffered = value
      End Set
   End Property
   Sub New()
      MyBase.New()
      MyBase.DoubleBuffered = False
      ' Text that does not fit its rectangle is cut at a character boundary.
      _StringFormat.Trimming = StringTrimming.Character
      ' Builds the string format for the default alignment, which the designer does not write.
      TextAlign = MyBase.TextAlign
   End Sub
   ''' <summary>
   ''' Draws everything on each paint: fill, grey outline, image, then text, each on top of the one
   ''' before.
   ''' </summary>
   Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
      Dim Brosse As LinearGradientBrush = Nothing
      Dim Brush As Brush = Nothing
      e.Graphics.Clear(Color.Transparent)
      e.Graphics.SmoothingMode = SmoothingMode.HighQuality
      e.Graphics.InterpolationMode = InterpolationMode.High
      ' A LinearGradientBrush cannot be built on an empty rectangle, so nothing is drawn until the
      ' client area is at least 2 by 2 pixels.
      If ClientRectangle.Width > 1 Then
         If ClientRectangle.Height > 1 Then
            ' Selection wins over hover, and hover wins over the normal colours.
            If _Selection Then
               Brosse = New LinearGradientBrush(ClientRectangle, _CouleurSelection1, _CouleurSelection2, _Degrade)
            ElseIf _CaptureSouris Then
               Brosse = New LinearGradientBrush(ClientRectangle, _CouleurSouris1, _CouleurSouris2, _Degrade)
            Else
               Brosse = New LinearGradientBrush(ClientRectangle, _Couleur1, _Couleur2, _Degrade)
            End If
            Dim RectangleArrondi As Drawing2D.GraphicsPath = ObtenirRectangleArrondi()
            e.Graphics.FillPath(Brosse, RectangleArrondi)
            e.Graphics.DrawPath(Pens.Gray, RectangleArrondi)
            Dim RectangleImage As Rectangle
            Dim RectangleTexte As Rectangle
            ObtenirRectangleImageTexte(RectangleImage, RectangleTexte)
            ' Rectangle.Empty is the signal from ObtenirRectangleImageTexte that there is no
            ' image.
            If RectangleImage <> Rectangle.Empty Then
               e.Graphics.DrawImage(Image, RectangleImage)
            End If
            If Text <> "" Then
               Brush = New SolidBrush(ForeColor)
               e.Graphics.DrawString(Text, Font, Brush, RectangleTexte, _StringFormat)
            End If
            ' Both brushes and the path are created on every paint and released here.
            If Brosse IsNot Nothing Then Brosse.Dispose()
            If Brush IsNot Nothing Then Brush.Dispose()
            RectangleArrondi.Dispose()
         End If
      End If
   End Sub
   ''' <summary>
   ''' Traces the outline clockwise from the top-left corner. A rounded corner adds a 90-degree arc
   ''' inside a Rayon-by-Rayon square, with start angles of 180, 270, 0 and 90 for the four corners
   ''' in turn. A square corner instead adds a line from the corner point along the next side, and
   ''' GraphicsPath joins consecutive segments of a figure. Right and Bottom are reduced by 1 so
   ''' that the outline stays on the last visible pixel row and column.
   ''' </summary>
   Private Function ObtenirRectangleArrondi() As Drawing2D.GraphicsPath
      Dim Chemin As New Drawing2D.GraphicsPath

      If (_Arrondi And EnumArrondi.HautGauche) = EnumArrondi.HautGauche Then
         Chemin.AddArc(ClientRectangle.Left, ClientRectangle.Top, _Rayon, _Rayon, 180, 90)
      Else
         Chemin.AddLine(ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Right - 1 - _Rayon, ClientRectangle.Top)
      End If

      If (_Arrondi And EnumArrondi.HautDroite) = EnumArrondi.HautDroite Then
         Chemin.AddArc(ClientRectangle.Right - 1 - _Rayon, ClientRectangle.Top, _Rayon, _Rayon, 270, 90)
      Else
         Chemin.AddLine(ClientRectangle.Right - 1, ClientRectangle.Top, ClientRectangle.Right - 1, ClientRectangle.Bottom - 1 - _Rayon)
      End If

      If (_Arrondi And EnumArrondi.BasDroite) = EnumArrondi.BasDroite Then
         Chemin.AddArc(ClientRectangle.Right - 1 - _Rayon, ClientRectangle.Bottom - 1 - _Rayon, _Rayon, _Rayon, 0, 90)
      Else
         Chemin.AddLine(ClientRectangle.Right - 1, ClientRectangle.Bottom - 1, ClientRectangle.Left + _Rayon, ClientRectangle.Bottom - 1)
      End If

      If (_Arrondi And EnumArrondi.BasGauche) = EnumArrondi.BasGauche Then
         Chemin.AddArc(ClientRectangle.Left, ClientRectangle.Bottom - 1 - _Rayon, _Rayon, _Rayon, 90, 90)
      Else
         Chemin.AddLine(ClientRectangle.Left, ClientRectangle.Bottom - 1, ClientRectangle.Left, ClientRectangle.Top + _Rayon)
      End If

      ' Closes the figure with the closing segment from the last corner back to the start.
      Chemin.CloseFigure()
      Return Chemin
   End Function
   ''' <summary>
   ''' Returns both rectangles through ByRef. The image keeps its own size when it fits within the
   ''' width minus Rayon and the height minus two margins; otherwise it is shrunk to a square of the
   ''' smaller of those two sizes. For example, a 100x30 button with Rayon 15 and a 16x16 image
   ''' gives limits of 85 by 22, so the image sits at x 7, y (30 - 16) \ 2 = 7, and the text runs
   ''' from x 27 to x 93.
   ''' </summary>
   Private Sub ObtenirRectangleImageTexte(ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle)
      If Image IsNot Nothing Then
         Dim Largeur As Integer = ClientRectangle.Width - _Rayon
         Dim Hauteur As Integer = ClientRectangle.Height - (MARGE_IMAGE * 2)
         If Largeur > Image.Width AndAlso Hauteur > Image.Height Then
            'On backe l'image au centre conservant sa taille
            RectangleImage = New Rectangle(ClientRectangle.X + _Rayon \ 2, (ClientRectangle.Height - Image.Height) \ 2, Image.Width, Image.Height)
         ElseIf Largeur > Hauteur Then
            'l'image est bcp plus large que haut, on affiche un carré à l'extreme gauche
            RectangleImage = New Rectangle(ClientRectangle.X + _Rayon \ 2, MARGE_IMAGE, Hauteur, Hauteur)
         Else
            'l'image est bcp plus haute que large, on affiche un carré au centre
            RectangleImage = New Rectangle(ClientRectangle.X + _Rayon \ 2, (ClientRectangle.Height - Largeur) \ 2, Largeur, Largeur)
         End If
         ' The text starts one margin to the right of the image and stops Rayon \ 2 before the
         ' right edge.
         RectangleTexte = Rectangle.FromLTRB(RectangleImage.Right + MARGE_IMAGE, ClientRectangle.Top, ClientRectangle.Right - _Rayon \ 2, ClientRectangle.Height)
      Else
         RectangleImage = Rectangle.Empty
         RectangleTexte = Rectangle.FromLTRB(ClientRectangle.X + _Rayon \ 2, ClientRectangle.Top, ClientRectangle.Right - _Rayon \ 2, ClientRectangle.Height)
      End If
      ' Moves the text area down 2 pixels, whether or not there is an image.
      RectangleTexte.Offset(0, 2)
   End Sub
   Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
      MyBase.OnMouseEnter(e)
      _CaptureSouris = True
   End Sub
   Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      MyBase.OnMouseLeave(e)
      _CaptureSouris = False
   End Sub
End Class
