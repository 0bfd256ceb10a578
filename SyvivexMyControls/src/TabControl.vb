' Draws its own rounded tabs, each filled with a colour chosen by index plus a white-to-colour
' gradient, with an optional ImageList icon and ellipsised text, and can hide the tab strip at run
' time. ObtenirRectangleOnglet shrinks each base tab rectangle, and both the image and text layout
' and the outline from ObtenirFormeOnglet are built on it. OnPaint uses these helpers for every
' tab, and OnSelecting reuses the outline to refuse clicks outside it. For the selected tab the
' outline extends around the page area, so the tab and its page are filled as one shape.
Imports System.ComponentModel, System.Drawing.Drawing2D, System.Windows.Forms

Public Class TabControl
    Inherits System.Windows.Forms.TabControl

    ''' <summary>
    ''' Diameter of the corner arcs; half of it is also the left and right inset for the image and
    ''' text.
    ''' </summary>
    Private _ArrondiOnglet As Integer
    ''' <summary>
    ''' Pixels removed from each side of every tab rectangle, which leaves a gap between
    ''' neighbouring tabs.
    ''' </summary>
    Private _EspacementOnglet As Integer

    Private _CouleurTexte As Color
    ''' <summary>
    ''' Colours by tab index for unselected tabs, where tabs beyond the list use
    ''' SystemColors.ControlLight. The selection list works the same way, falling back to
    ''' ActiveCaption.
    ''' </summary>
    Private _CouleursOnglets As List(Of Color)
    Private _CouleursOngletsSelection As List(Of Color)

    Private _MasquerOnglet As Boolean

    Private Const MARGE_IMAGE As Integer = 4

    ''' <summary>
    ''' Makes the protected base DoubleBuffered setting public; the constructor turns it off.
    ''' </summary>
    Public Overloads Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Property ArrondiOnglet As Integer
        Get
            Return _ArrondiOnglet
        End Get
        Set(value As Integer)
            _ArrondiOnglet = value
            Me.Invalidate()
        End Set
    End Property

    Public Property EspacementOnglet As Integer
        Get
            Return _EspacementOnglet
        End Get
        Set(value As Integer)
            _EspacementOnglet = value
            Me.Invalidate()
        End Set
    End Property

    Public Property CouleurTexte As Color
        Get
            Return _CouleurTexte
        End Get
        Set(value As Color)
            _CouleurTexte = value
        End Set
    End Property

    ''' <summary>
    ''' Content serialization lets the designer save the list's items, since the property has no
    ''' setter.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public ReadOnly Property CouleursOnglets As List(Of Color)
        Get
            Return _CouleursOnglets
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public ReadOnly Property CouleursOngletsSelection As List(Of Color)
        Get
            Return _CouleursOngletsSelection
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayRectangle As Rectangle
        Get
            Dim Rc As Rectangle = MyBase.DisplayRectangle
            ' With the strip shown, the page area loses one pixel on each side. With it hidden at
            ' run time, pages cover the whole control, tabs included, while the designer keeps the
            ' normal area so tabs stay clickable.
            If Not _MasquerOnglet Then
                Rc.Inflate(-1, -1)
            ElseIf Not DesignMode Then
                Rc = New Rectangle(0, 0, Width, Height)
            End If
            Return Rc
        End Get
    End Property

    Public Property MasquerOnglet As Boolean
        Get
            Return _MasquerOnglet
        End Get
        Set(value As Boolean)
            _MasquerOnglet = value
            ' The handle is recreated so that the change to DisplayRectangle takes effect.
            Me.RecreateHandle()
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Without UserPaint the base control draws its own tabs and OnPaint is never called.
        SetStyle(ControlStyles.UserPaint, True)
        MyBase.DoubleBuffered = False
        _ArrondiOnglet = 20
        _EspacementOnglet = 10
        _CouleurTexte = Color.Black
        _CouleursOnglets = New List(Of Color)
        _CouleursOngletsSelection = New List(Of Color)
        _MasquerOnglet = False
    End Sub


    ''' <summary>
    ''' Unselected tabs also lose 2 px at the top and bottom, so the selected tab stands taller.
    ''' With spacing 10, a 100 x 24 base rectangle becomes 80 x 24 when selected and 80 x 20
    ''' otherwise.
    ''' </summary>
    Private Function ObtenirRectangleOnglet(ByVal Index As Integer) As Rectangle
        Dim RectangleOnglet As Rectangle = GetTabRect(Index)
        If SelectedIndex = Index Then
            RectangleOnglet.Inflate(-_EspacementOnglet, 0)
        Else
            RectangleOnglet.Inflate(-_EspacementOnglet, -2)
        End If
        Return RectangleOnglet
    End Function

    Private Function ObtenirRectangleImageTexte(ByVal Index As Integer, ByRef RectangleImage As Rectangle, ByRef RectangleTexte As Rectangle) As Image
        Dim ImageW As Integer
        Dim ImageH As Integer
        Dim RectangleOnglet As Rectangle = ObtenirRectangleOnglet(Index)
        Dim Image As Image = Nothing
        ' An ImageIndex within range takes priority, and ImageKey is tried only when it does not
        ' apply.
        If ImageList IsNot Nothing Then
            If TabPages(Index).ImageIndex <> -1 AndAlso ImageList.Images.Count > TabPages(Index).ImageIndex Then
                Image = ImageList.Images(TabPages(Index).ImageIndex)
            ElseIf TabPages(Index).ImageKey <> "" AndAlso ImageList.Images.ContainsKey(TabPages(Index).ImageKey) Then
                Image = ImageList.Images(TabPages(Index).ImageKey)
            End If
        End If
        If Image IsNot Nothing Then
            ' The room for the image is the tab width minus the corner diameter, and the tab
            ' height minus a 4 px margin above and below.
            ImageW = RectangleOnglet.Width - _ArrondiOnglet
            ImageH = RectangleOnglet.Height - MARGE_IMAGE * 2
            ' An image that fits keeps its own size; otherwise it becomes a square sized by the
            ' smaller room. For a tab of 80 x 20 with corner 20 and a 16 x 16 image, the room is
            ' 60 x 12, which is too short, so the image becomes a 12 x 12 square at y 4.
            If ImageW > Image.Width AndAlso ImageH > Image.Height Then
                RectangleImage = New Rectangle(RectangleOnglet.X + _ArrondiOnglet \ 2, (RectangleOnglet.Height - Image.Height) \ 2, Image.Width, Image.Height)
            ElseIf ImageW > ImageH Then
                RectangleImage = New Rectangle(RectangleOnglet.X + _ArrondiOnglet \ 2, MARGE_IMAGE, ImageH, ImageH)
            Else
                RectangleImage = New Rectangle(RectangleOnglet.X + _ArrondiOnglet \ 2, (RectangleOnglet.Height - ImageW) \ 2, ImageW, ImageW)
            End If
            ' Text starts 4 px after the image and stops half a corner short of the tab's right
            ' edge.
            RectangleTexte = Rectangle.FromLTRB(RectangleImage.Right + MARGE_IMAGE, RectangleOnglet.Top, RectangleOnglet.Right - _ArrondiOnglet \ 2, RectangleOnglet.Bottom)
        Else
            RectangleImage = Rectangle.Empty
            RectangleTexte = Rectangle.FromLTRB(RectangleOnglet.X + _ArrondiOnglet \ 2, RectangleOnglet.Top, RectangleOnglet.Right - _ArrondiOnglet \ 2, RectangleOnglet.Bottom)
        End If
        RectangleTexte.Offset(0, 2)
        Return Image
    End Function

    ''' <summary>
    ''' The two arcs make the rounded top corners. For the selected tab, unless EnteteOnglet is set,
    ''' the path then follows the strip's bottom edge (ClientRectangle.Top + ItemSize.Height) to the
    ''' right side, goes down, across the bottom and back up, enclosing the page. Otherwise it
    ''' closes along the tab's own bottom.
    ''' </summary>
    Private Function ObtenirFormeOnglet(ByVal Index As Integer, Optional ByVal EnteteOnglet As Boolean = False) As GraphicsPath
        Dim GraphicsPathOnglet As New GraphicsPath
        Dim RectangleOnglet As Rectangle = ObtenirRectangleOnglet(Index)
        GraphicsPathOnglet.AddArc(RectangleOnglet.Left, RectangleOnglet.Top, _ArrondiOnglet, _ArrondiOnglet, 180, 90)
        GraphicsPathOnglet.AddArc(RectangleOnglet.Right - _ArrondiOnglet, RectangleOnglet.Top, _ArrondiOnglet, _ArrondiOnglet, 270, 90)
        If SelectedIndex = Index AndAlso EnteteOnglet = False Then
            GraphicsPathOnglet.AddLine(RectangleOnglet.Right, ClientRectangle.Top + ItemSize.Height, ClientRectangle.Right, ClientRectangle.Top + ItemSize.Height)
            GraphicsPathOnglet.AddLine(ClientRectangle.Right, ClientRectangle.Bottom, ClientRectangle.Left, ClientRectangle.Bottom)
            GraphicsPathOnglet.AddLine(ClientRectangle.Left - 1, ClientRectangle.Top + ItemSize.Height, RectangleOnglet.Left, ClientRectangle.Top + ItemSize.Height)
        Else
            GraphicsPathOnglet.AddLine(RectangleOnglet.Right, RectangleOnglet.Bottom, RectangleOnglet.Left, RectangleOnglet.Bottom)
        End If
        GraphicsPathOnglet.CloseFigure()
        Return GraphicsPathOnglet
    End Function

    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        ' Tab rectangles depend on the control's size, so every layout pass repaints.
        Me.Invalidate()
        MyBase.OnLayout(levent)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim Index As Integer
        Dim RectangleBord As Rectangle
        Dim RectangleImage As Rectangle = Nothing
        Dim RectangleTexte As Rectangle = Nothing
        Dim Brosse As SolidBrush = Nothing
        Dim GraphicsPathOnglet As GraphicsPath = Nothing
        Dim GraphicsPathOngletEntete As GraphicsPath = Nothing
        Dim Image As Image
        Dim Gradient As LinearGradientBrush = Nothing
        Dim Format As StringFormat = Nothing
        e.Graphics.SmoothingMode = SmoothingMode.HighQuality
        e.Graphics.InterpolationMode = InterpolationMode.High
        e.Graphics.Clear(SystemColors.Control)
        ' With no tabs only the cleared background remains.
        If TabCount = 0 Then Exit Sub
        For Index = 0 To TabCount - 1
            GraphicsPathOnglet = ObtenirFormeOnglet(Index)
            ' The selected tab gets a second, tab-only path so the gradient covers just its header
            ' and the page area keeps a solid fill. Other tabs use one path for both.
            If SelectedIndex <> Index Then GraphicsPathOngletEntete = GraphicsPathOnglet Else GraphicsPathOngletEntete = ObtenirFormeOnglet(Index, True)
            Image = ObtenirRectangleImageTexte(Index, RectangleImage, RectangleTexte)
            If TabPages(Index).Enabled Then
                If Index <> SelectedIndex Then
                    ' Disabled tabs are always ControlDark. Enabled tabs take the entry at their
                    ' index in the matching list, or a system colour when that list is too short.
                    If Index < _CouleursOnglets.Count Then Brosse = New SolidBrush(_CouleursOnglets(Index)) Else Brosse = New SolidBrush(SystemColors.ControlLight)
                Else
                    If Index < _CouleursOngletsSelection.Count Then Brosse = New SolidBrush(_CouleursOngletsSelection(Index)) Else Brosse = New SolidBrush(SystemColors.ActiveCaption)
                End If
            Else
                Brosse = New SolidBrush(SystemColors.ControlDark)
            End If
            e.Graphics.FillPath(Brosse, GraphicsPathOnglet)
            ' The gradient rectangle spans the header's bounds plus one pixel of height, so the
            ' path's bottom row lies inside the brush rectangle.
            RectangleBord = Rectangle.Round(GraphicsPathOngletEntete.GetBounds)
            RectangleBord.Height += 1
            ' Fades from white at the top to the fill colour at the bottom, over the solid fill
            ' already drawn.
            Gradient = New LinearGradientBrush(RectangleBord, Color.White, Brosse.Color, LinearGradientMode.Vertical)
            e.Graphics.FillPath(Gradient, GraphicsPathOngletEntete)
            ' The outline is drawn after both fills so it stays on top.
            e.Graphics.DrawPath(Pens.Gray, GraphicsPathOnglet)
            If RectangleImage <> Rectangle.Empty Then e.Graphics.DrawImage(Image, RectangleImage)
            If TabPages(Index).Text <> "" Then
                ' The fill brush is released and the variable is reused for the text colour, which
                ' is grey for disabled pages.
                Brosse.Dispose()
                If TabPages(Index).Enabled Then Brosse = New SolidBrush(_CouleurTexte) Else Brosse = New SolidBrush(SystemColors.GrayText)
                Format = New StringFormat()
                Format.Alignment = StringAlignment.Near
                Format.LineAlignment = StringAlignment.Center
                ' Text is left-aligned, centred vertically, shows only whole lines and ends with
                ' an ellipsis when it is too wide.
                Format.Trimming = StringTrimming.EllipsisCharacter
                Format.FormatFlags = StringFormatFlags.LineLimit
                e.Graphics.DrawString(TabPages(Index).Text, Font, Brosse, RectangleTexte, Format)
            End If
            ' Each tab's GDI+ objects are released before the next tab makes its own.
            Brosse.Dispose()
            GraphicsPathOnglet.Dispose()
            GraphicsPathOngletEntete.Dispose()
            Gradient.Dispose()
            If Format IsNot Nothing Then Format.Dispose()
        Next
    End Sub

    Protected Overrides Sub OnSelecting(ByVal e As System.Windows.Forms.TabControlCancelEventArgs)
        ' A disabled page is refused whether the change comes from the mouse, the keyboard or
        ' code.
        If e.TabPage.Enabled = False Then
            e.Cancel = True
        Else
            ' A click inside GetTabRect but outside the rounded outline (the spacing gaps and
            ' cut corners) is refused too. A change by keyboard or code, with no mouse button
            ' down, is not.
            Dim PositionCurseur As Point = PointToClient(Cursor.Position)
            For Index As Integer = 0 To TabCount - 1
                Using FormeOnglet As GraphicsPath = ObtenirFormeOnglet(Index)
                    If MouseButtons <> MouseButtons.None AndAlso GetTabRect(Index).Contains(PositionCurseur) AndAlso FormeOnglet.IsVisible(PositionCurseur) = False Then
                        e.Cancel = True
                        Exit For
                    End If
                End Using
            Next
        End If
        MyBase.OnSelecting(e)
        ' An accepted change repaints the control so the joined outline moves to the new tab.
        If e.Cancel = False Then Me.Invalidate()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        ' Each page gets DefaultFont explicitly, so a new control Font changes the tab text drawn
        ' by OnPaint but not the pages' contents.
        For Index As Integer = 0 To TabCount - 1
            TabPages(Index).Font = DefaultFont
        Next
        MyBase.OnFontChanged(e)
    End Sub

End Class
