' Shows a bitmap that can be zoomed from 5% to 1000% and dragged around inside a scrollable area.
' The Zoom setter, the Image setter and OnLayout all call CalculerTailleDefilement, which sizes
' AutoScrollMinSize to the scaled image, and then they invalidate. OnPaint builds a
' scale-and-translate matrix from the same factor and the scroll position, and centres the image
' on any axis where it is smaller than the client area. Mouse-down, mouse-move and mouse-up share
' the click point and the starting scroll position to drag the view, and Ctrl plus the wheel zooms
' around the cursor.
Imports System.ComponentModel, System.Drawing.Drawing2D, System.Windows.Forms

Public Class PictureBox
    Inherits ScrollableControl

    ''' <summary>
    ''' Raised by the Zoom setter only when the clamped factor differs from the previous one.
    ''' </summary>
    Public Delegate Sub ZoomChangeEventHandler(ByVal sender As Object)

    Public Event ZoomChange As ZoomChangeEventHandler

    Private _DpiX As Single
    Private _DpiY As Single

    Private _BorderStyle As BorderStyle
    Private _InterpolationMode As InterpolationMode

    ''' <summary>
    ''' Client point of the mouse-down that started a drag; Point.Empty means no drag is in
    ''' progress.
    ''' </summary>
    Private _CoordonneesClic As Point
    ''' <summary>
    ''' AutoScrollPosition at mouse-down, which is negative when scrolled, as the getter returns it.
    ''' </summary>
    Private _AutoScrollPositionClic As Point

    Private _Image As Bitmap
    ''' <summary>
    ''' Scale factor where 1 means 100%, clamped to 0.05 through 10.
    ''' </summary>
    Private _Zoom As Single

    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
            Me.Invalidate()
        End Set
    End Property

    <Browsable(False)>
    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Property Image As Bitmap
        Get
            Return _Image
        End Get
        Set(value As Bitmap)
            _Image = value
            ' The bitmap gets the screen DPI so that at factor 1 each image pixel is drawn as one
            ' screen pixel, because the drawing call sizes images by their resolution.
            If _Image IsNot Nothing Then _Image.SetResolution(_DpiX, _DpiY)
            CalculerTailleDefilement()
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a whole percentage. Setting 2000 stores 10 and reads back 1000, and setting 0
    ''' stores 0.05 and reads back 5.
    ''' </summary>
    Public Property Zoom As Integer
        Get
            Return _Zoom * 100
        End Get
        Set(value As Integer)
            Dim AncienZoom As Single = _Zoom
            _Zoom = value / 100
            If _Zoom > 10 Then
                _Zoom = 10
            ElseIf _Zoom < 0.05 Then
                _Zoom = 0.05
            End If
            CalculerTailleDefilement()
            Me.Invalidate()
            If AncienZoom <> _Zoom Then RaiseEvent ZoomChange(Me)
        End Set
    End Property

    Public Property BorderStyle As BorderStyle
        Get
            Return _BorderStyle
        End Get
        Set(value As BorderStyle)
            _BorderStyle = value
            ' CreateParams is read only when the window is created, so the handle must be rebuilt
            ' before a new border appears.
            Me.RecreateHandle()
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' FixedSingle adds a window-style bit and Fixed3D adds an extended-style bit; None
            ' changes neither.
            Select Case _BorderStyle
                Case BorderStyle.FixedSingle
                    cp.Style = cp.Style Or &H800000
                Case BorderStyle.Fixed3D
                    cp.ExStyle = cp.ExStyle Or &H20000
            End Select
            Return cp
        End Get
    End Property

    Public Property InterpolationMode As InterpolationMode
        Get
            Return _InterpolationMode
        End Get
        Set(value As InterpolationMode)
            _InterpolationMode = value
            Me.Invalidate()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        DoubleBuffered = True
        AutoScroll = True
        BorderStyle = BorderStyle.FixedSingle
        _CoordonneesClic = Point.Empty
        _Image = Nothing
        Dim p As Graphics = CreateGraphics()
        _DpiX = p.DpiX
        _DpiY = p.DpiY
        p.Dispose()
        ' Set last, through the property, so the scroll size is computed with a factor of 1.
        Zoom = 100
    End Sub

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        CalculerTailleDefilement()
        Me.Invalidate()
        MyBase.OnLayout(levent)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Me.Focus()
        _AutoScrollPositionClic = AutoScrollPosition
        _CoordonneesClic = e.Location
        Me.Cursor = Cursors.SizeAll
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        _CoordonneesClic = Point.Empty
        Me.Cursor = Cursors.Default
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If _CoordonneesClic <> Point.Empty Then
            Dim p As Point = e.Location
            ' The new offset is the scroll at mouse-down, made positive, minus the distance the
            ' mouse moved. Scrolled 50 px and dragged 20 px right gives 50 - 20 = 30, so the image
            ' follows the cursor.
            p.X = -_AutoScrollPositionClic.X - (p.X - _CoordonneesClic.X)
            p.Y = -_AutoScrollPositionClic.Y - (p.Y - _CoordonneesClic.Y)
            AutoScrollPosition = p
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        If Control.ModifierKeys = Keys.Control Then
            Dim p As Point = e.Location
            ' The cursor is first converted to unscaled image coordinates. With scroll 0 and
            ' factor 1, cursor x 300 gives image x 300.
            p.X = (-AutoScrollPosition.X + p.X) / _Zoom
            p.Y = (-AutoScrollPosition.Y + p.Y) / _Zoom
            If e.Delta > 0 Then ZoomAvant() Else ZoomArriere()
            ' That image point is scaled by the new factor and centred in the view. At 1.25 with a
            ' client width of 400, 375 - 200 = 175 becomes the scroll offset.
            p.X = p.X * _Zoom - Me.ClientSize.Width / 2
            p.Y = p.Y * _Zoom - Me.ClientSize.Height / 2
            AutoScrollPosition = p
        Else
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            e.Graphics.Clear(BackColor)
            e.Graphics.InterpolationMode = _InterpolationMode
            Dim Matrice As New Matrix()
            Matrice.Scale(_Zoom, _Zoom)
            ' On an axis where the zoomed image is smaller than the client area, it is centred: a
            ' client width of 400 and an image width of 100 at factor 2 give (400 - 200) / 2 =
            ' 100. Otherwise the offset is the scroll position.
            Dim DecalageX As Single = If(_Image IsNot Nothing AndAlso AutoScrollMinSize.Width < Me.ClientSize.Width, (Me.ClientSize.Width - (_Image.Width * _Zoom)) / 2, AutoScrollPosition.X)
            Dim DecalageY As Single = If(_Image IsNot Nothing AndAlso AutoScrollMinSize.Height < Me.ClientSize.Height, (Me.ClientSize.Height - (_Image.Height * _Zoom)) / 2, AutoScrollPosition.Y)
            ' Matrix operations prepend by default, so points are translated first and scaled
            ' afterwards. Dividing by the factor makes the offset come out in client pixels: at
            ' factor 2 an offset of 100 becomes a translation of 50, which scales back to 100.
            Matrice.Translate(DecalageX / _Zoom, DecalageY / _Zoom)
            e.Graphics.Transform = Matrice
            If _Image IsNot Nothing Then e.Graphics.DrawImageUnscaled(_Image, 0, 0)
            Matrice.Dispose()
        Catch ex As Exception
        End Try
        MyBase.OnPaint(e)
    End Sub

    Private Sub CalculerTailleDefilement()
        Dim TailleDefilement As Size = Size.Empty
        If _Image IsNot Nothing Then
            TailleDefilement.Width = _Image.Width * _Zoom
            TailleDefilement.Height = _Image.Height * _Zoom
        End If
        AutoScrollMinSize = TailleDefilement
    End Sub

    Public Sub ZoomAvant()
        ' Steps by 5 below 25 and by 25 from 25 up, so 20 goes to 25 and 25 goes to 50. The setter
        ' caps the result at 1000.
        If Zoom < 25 Then
            Zoom += 5
        Else
            Zoom += 25
        End If
    End Sub

    Public Sub ZoomArriere()
        ' Mirrors ZoomAvant: from 25 down the step is 5, so 50 goes to 25 and 25 goes to 20. 5
        ' minus 5 gives 0, which the setter raises back to 5.
        If Zoom <= 25 Then
            Zoom -= 5
        Else
            Zoom -= 25
        End If
    End Sub

    ''' <summary>
    ''' Maps a client point back to image coordinates by inverting the same scale-then-translate
    ''' matrix that OnPaint uses, so the offsets are given in unscaled units. The result is rounded
    ''' to whole pixels.
    ''' </summary>
    Private Function ObtenirCoordonnees(ByVal Coordonnee As Point, ByVal Zoom As Single, ByVal OffsetX As Single, ByVal OffsetY As Single) As Point
        Dim Coordonnees As PointF() = New PointF() {Coordonnee}
        Dim Matrice As New Matrix()
        Matrice.Scale(Zoom, Zoom)
        Matrice.Translate(OffsetX, OffsetY)
        Matrice.Invert()
        Matrice.TransformPoints(Coordonnees)
        Return Point.Round(Coordonnees(0))
    End Function

End Class
