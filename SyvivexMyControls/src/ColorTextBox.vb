' Hex color entry built from a Panel that hosts a borderless TextBox, with a color swatch painted
' to its left. Typing is limited to six uppercase hex digits. Every text change is parsed into
' _Couleur, repaints the swatch and raises ColorChanged, while the Color setter works the other
' way by writing the R, G and B digits into the box. OnLayout positions the swatch and the box,
' OnPaint draws the swatch, and the border comes from window styles added in CreateParams.
Imports System.ComponentModel
Imports System.Globalization

Public Class ColorTextBox
    Inherits Panel

#Region "Variables provées"
    Private WithEvents _txtCouleur As TextBox
    ''' <summary>
    ''' OnLayout computes _RectCouleur and OnPaint reads it; _BorderStyle only matters through
    ''' CreateParams.
    ''' </summary>
    Private _RectCouleur As Rectangle,
            _Couleur As Color,
            _BorderStyle As BorderStyle
#End Region
#Region "Constantes"
    ''' <summary>
    ''' Swatch width and the margin around it, in pixels.
    ''' </summary>
    Private Const LARGEUR_COULEUR As Integer = 28,
                  MARGES As Integer = 4
#End Region
#Region "Evenements"
    Public Event ColorChanged(sender As Object, e As EventArgs)
#End Region
#Region "Proprietes publiques"
    ''' <summary>
    ''' Shadows hides the Panel's own BorderStyle. The value takes effect only through CreateParams,
    ''' which is read when the handle is created, so the setter recreates the handle.
    ''' </summary>
    Public Shadows Property BorderStyle As BorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(value As BorderStyle)
            _BorderStyle = value
            RecreateHandle()
            Invalidate()
        End Set
    End Property
    Public Property Color As Color
        Get
            Return _Couleur
        End Get
        Set(ByVal value As Color)
            If _Couleur <> value Then
                _Couleur = value
                ' Only R, G and B are shown, so alpha is lost. When the digits differ,
                ' assigning them also runs _txtCouleur_TextChanged. That rebuilds _Couleur as
                ' opaque and raises ColorChanged before the event below.
                _txtCouleur.Text = _Couleur.R.ToString("X2") & _Couleur.G.ToString("X2") & _Couleur.B.ToString("X2")
                Invalidate()
                RaiseEvent ColorChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads return the inner box's hex digits. Assignments never change those digits and only
    ''' clear the panel's own text, so use Color to change the value.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return _txtCouleur.Text
        End Get
        Set(value As String)
            MyBase.Text = ""
        End Set
    End Property
    ''' <summary>
    ''' Retourne les peoriétéees de création
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cParams As CreateParams = MyBase.CreateParams
            ' FixedSingle adds a window style bit and Fixed3D an extended style bit, so Windows
            ' draws the border; None adds neither.
            Select Case _BorderStyle
                Case BorderStyle.FixedSingle
                    cParams.Style = cParams.Style Or 8388608
                Case BorderStyle.Fixed3D
                    cParams.ExStyle = cParams.ExStyle Or 131072
            End Select
            Return cParams
        End Get
    End Property
#End Region
#Region "Constructeur"
    ''' <summary>
    ''' Créer une nouvelle instance d'un ColorTextBox
    ''' </summary>
    Public Sub New()
        ' This assignment can trigger OnLayout before the inner box exists, which is why OnLayout
        ' checks _txtCouleur for Nothing.
        ClientSize = New Size(100, 21)
        _BorderStyle = BorderStyle.FixedSingle

        _txtCouleur = New TextBox()
        _txtCouleur.BorderStyle = BorderStyle.None
        _txtCouleur.MaxLength = 6
        Controls.Add(_txtCouleur)
        _Couleur = Color.Black
        ' Padding the empty text gives "000000". That runs _txtCouleur_TextChanged, which sets
        ' _Couleur to opaque black.
        _txtCouleur.Text = _txtCouleur.Text.PadRight(6, "0"c)
    End Sub
#End Region
#Region "Méthodes heritées"
    ''' <summary>
    ''' Lorsque la disposition est modifié
    ''' </summary>
    ''' <param name="levent">L'evenement</param>
    Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
        ' The swatch is inset 4 pixels. For a client area 21 pixels high it is 28 x 13 at (4, 4),
        ' with its right edge at 32.
        _RectCouleur = New Rectangle(MARGES, MARGES, LARGEUR_COULEUR, ClientSize.Height - MARGES * 2)
        If _txtCouleur IsNot Nothing Then
            ' The width uses the box's current X before the box is moved. The first pass therefore
            ' uses the full client width, and later passes subtract 36, for example 100 - 36 = 64.
            _txtCouleur.Size = New Size(ClientSize.Width - _txtCouleur.Location.X, ClientSize.Height)
            ' The box sits 4 pixels right of the swatch, at X 36, and is centered vertically on
            ' its own height.
            _txtCouleur.Location = New Point(_RectCouleur.Right + MARGES, (ClientSize.Height - _txtCouleur.Height) \ 2)
        End If
        MyBase.OnLayout(levent)
    End Sub
    ''' <summary>
    ''' Lorsque le control est dessiné
    ''' </summary>
    ''' <param name="e">L'evenement</param>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim cBrush As SolidBrush
        ' Clearing with the text box's back color makes the panel and the box look like one field.
        e.Graphics.Clear(_txtCouleur.BackColor)
        cBrush = New SolidBrush(_Couleur)
        e.Graphics.FillRectangle(cBrush, _RectCouleur)
        e.Graphics.DrawRectangle(Pens.Black, _RectCouleur)
        cBrush.Dispose()

        MyBase.OnPaint(e)
    End Sub
#End Region
#Region "Evenements uproc"
    Private Sub _txtCouleur_KeyDown(sender As Object, e As KeyEventArgs) Handles _txtCouleur.KeyDown
        ' The control characters these key combinations produce are rejected in
        ' _txtCouleur_KeyPress, so the actions are carried out here explicitly.
        If Not e.Control Then Exit Sub
        If e.KeyCode = Keys.A Then
            _txtCouleur.SelectionStart = 0
            ' Text is the overridden property, so this is the length of the inner box's digits.
            _txtCouleur.SelectionLength = Text.Length
        ElseIf e.KeyCode = Keys.C Then
            _txtCouleur.Copy()
        ElseIf e.KeyCode = Keys.X Then
            _txtCouleur.Cut()
        ElseIf e.KeyCode = Keys.V Then
            _txtCouleur.Paste()
        ElseIf e.KeyCode = Keys.Z Then
            _txtCouleur.Undo()
        End If
    End Sub
    Private Sub _txtCouleur_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _txtCouleur.KeyPress
        ' Input is uppercased first, so "a" is accepted as "A". Anything other than 0-9, A-F or
        ' Backspace is swallowed, but pasted text does not pass through this filter.
        e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
        If (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) AndAlso (e.KeyChar < "A"c OrElse e.KeyChar > "F"c) AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If
    End Sub
    Private Sub _txtCouleur_TextChanged(sender As Object, e As EventArgs) Handles _txtCouleur.TextChanged
        Dim iCouleur As Integer,
            R As Integer,
            G As Integer,
            B As Integer
        ' Short input is padded on the right, so "F" reads as "F00000", giving R=240, G=0, B=0.
        ' Text that is not hex leaves _Couleur unchanged, yet the swatch still repaints and
        ' ColorChanged is still raised.
        If Int32.TryParse(_txtCouleur.Text.PadRight(6, "0"c), NumberStyles.HexNumber, CultureInfo.InvariantCulture, iCouleur) Then
            R = (iCouleur >> 16) And &HFF
            G = (iCouleur >> 8) And &HFF
            B = iCouleur And &HFF
            _Couleur = Color.FromArgb(R, G, B)
        End If
        Invalidate()
        RaiseEvent ColorChanged(Me, New EventArgs())
    End Sub
    Private Sub _txtCouleur_Validating(sender As Object, e As CancelEventArgs) Handles _txtCouleur.Validating
        ' When the box loses focus, the text itself is padded to six digits, so it matches what
        ' TextChanged already parsed.
        _txtCouleur.Text = _txtCouleur.Text.PadRight(6, "0"c)
    End Sub
#End Region
End Class
