' A Panel that paints its own group title: an optional image scaled to at most 32 pixels, the text
' beside it, and a grey line from the text's end to the right. When disabled it draws the
' greyscale copy built whenever Image is set. Each paint turns the title's measured size into
' Padding, so child controls are laid out below and to the right of the title.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class GroupBox : Inherits Panel

#Region "Constructeur"
    Public Sub New()
        MyBase.DoubleBuffered = False
        _Image = Nothing
        _ImageGris = Nothing
        _Text = "GroupBox"
        _TextColor = Color.Black
        _TextFont = Font
    End Sub
#End Region

#Region "Champs privés"
    Private _Image As Image
    ''' <summary>
    ''' _ImageGris is rebuilt from _Image on every Image set, so the two stay matched.
    ''' </summary>
    Private _ImageGris As Image
    Private _Text As String
    Private _TextColor As Color
    Private _TextFont As Font
#End Region

#Region "Constantes privées"
    ''' <summary>
    ''' MARGES is subtracted from the title's left edge for the left padding; ESPACEMENT_TITRE
    ''' scales the text height into the top padding.
    ''' </summary>
    Private Const MARGES As Integer = 3
    Private Const ESPACEMENT_TITRE As Single = 1.5
#End Region

#Region "Propriétés publiques"
    Public Property Image As Image
        Set(value As Image)
            _Image = value
            If _Image IsNot Nothing Then
                _ImageGris = MyFunctions.Image.ConvertirNiveauGris(_Image)
            Else
                _ImageGris = Nothing
            End If
            Invalidate()
        End Set
        Get
            Return _Image
        End Get
    End Property

    ''' <summary>
    ''' Text is held in _Text, not the base Text, and only this control's own painting shows it.
    ''' </summary>
    <Browsable(True)>
    Public Overrides Property Text As String
        Set(value As String)
            _Text = value
            Invalidate()
        End Set
        Get
            Return _Text
        End Get
    End Property

    Public Property TextColor As Color
        Set(value As Color)
            ' Neither TextColor nor TextFont invalidates, so a change appears at the next repaint.
            _TextColor = value
        End Set
        Get
            Return _TextColor
        End Get
    End Property

    Public Property TextFont As Font
        Set(value As Font)
            _TextFont = value
        End Set
        Get
            Return _TextFont
        End Get
    End Property

    Public Shadows Property DoubleBuffered As Boolean
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
        Get
            Return MyBase.DoubleBuffered
        End Get
    End Property

#End Region

#Region "Méthodes protégées"
    ''' <summary>
    ''' Repainting after each layout redraws the title line, which runs to the right of the clipped
    ''' area, when the control is resized.
    ''' </summary>
    Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
        MyBase.OnLayout(levent)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim MesurePanneau As Rectangle
        Dim FormatString As StringFormat = Nothing
        Dim DesignBrush As SolidBrush = Nothing
        Dim Hauteur As Integer
        Dim Largeur As Integer
        Dim ImageAffichee As Image

        ' Any exception while drawing the title is swallowed; Finally still disposes the format
        ' and brush, and the base OnPaint runs afterwards.
        Try
            If Width > 1 AndAlso Height > 1 Then
                ' Afficher le texte de la Groupbox
                Dim Taille As SizeF = e.Graphics.MeasureString(_Text, _TextFont)
                Largeur = 0
                If Enabled Then
                    ImageAffichee = _Image
                Else
                    ImageAffichee = _ImageGris
                End If
                If ImageAffichee IsNot Nothing Then
                    ' Small images draw at natural size; larger ones shrink to 32 on the longer
                    ' side keeping the aspect ratio, so 64x48 draws at 32x24.
                    If ImageAffichee.Width <= 32 AndAlso ImageAffichee.Height <= 32 Then
                        e.Graphics.DrawImage(ImageAffichee, 0, 0, ImageAffichee.Width, ImageAffichee.Height)
                        Largeur = ImageAffichee.Width
                        Hauteur = ImageAffichee.Height
                    Else
                        If ImageAffichee.Width > ImageAffichee.Height Then
                            Largeur = 32
                            Hauteur = CType(ImageAffichee.Height / ImageAffichee.Width * 32, Integer)
                        Else
                            Hauteur = 32
                            Largeur = CType(ImageAffichee.Width / ImageAffichee.Height * 32, Integer)
                        End If
                        e.Graphics.DrawImage(ImageAffichee, 0, 0, Largeur, Hauteur)
                    End If
                End If

                ' The title height comes from the text alone, capped at 32, and replaces any
                ' height taken from the image.
                If Taille.Height <= 32 Then
                    Hauteur = Taille.Height
                Else
                    Hauteur = 32
                End If

                MesurePanneau = New Rectangle(Largeur, 0, CType(Math.Ceiling(Taille.Width), Integer), Hauteur)
                ' The left padding is the image width minus MARGES but at least 13, e.g. 29 with a
                ' 32-pixel image and 13 without; the top padding is 1.5 times the text height,
                ' e.g. 24 for 16.
                Padding = New Padding(Math.Max(MesurePanneau.Left - MARGES, 13), CInt(Taille.Height * ESPACEMENT_TITRE), 13, 0)

                FormatString = New StringFormat()
                FormatString.Alignment = StringAlignment.Near
                FormatString.LineAlignment = StringAlignment.Near
                FormatString.Trimming = StringTrimming.EllipsisCharacter
                FormatString.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit

                DesignBrush = New SolidBrush(_TextColor)
                e.Graphics.DrawString(_Text, _TextFont, DesignBrush, MesurePanneau, FormatString)

                ' The line sits at half the title height, running from the end of the text
                ' rectangle to the right of the clip rectangle.
                e.Graphics.DrawLine(Pens.DarkGray, MesurePanneau.Right, Hauteur \ 2, e.ClipRectangle.Right, Hauteur \ 2)
            End If
        Catch
        Finally
            If FormatString IsNot Nothing Then
                FormatString.Dispose()
            End If
            If DesignBrush IsNot Nothing Then
                DesignBrush.Dispose()
            End If
        End Try

        MyBase.OnPaint(e)
    End Sub
#End Region

End Class
