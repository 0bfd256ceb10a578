' Panel whose background is either a linear gradient between two colours or a flat BackColor, and
' whose border is applied through the window creation parameters rather than the base BorderStyle.
' Each property setter stores its value and invalidates, so the next OnPaintBackground uses it.
' The BorderStyle setter also recreates the handle, which makes CreateParams run again with the
' new border bits.
Option Explicit On
Option Strict On

Public Class Panel
    Inherits System.Windows.Forms.Panel

    Private _Couleur1 As System.Drawing.Color
    Private _Couleur2 As System.Drawing.Color
    Private _UtiliserDegrade As Boolean
    Private _Degrade As System.Drawing.Drawing2D.LinearGradientMode
    ''' <summary>
    ''' Starts at BorderStyle.None, the enum's zero value, so no border style bit is added until the
    ''' property is set.
    ''' </summary>
    Private _BorderStyle As BorderStyle

    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = False   'm'insiper -> False
        Me._Couleur1 = System.Drawing.Color.Gainsboro
        Me._Couleur2 = System.Drawing.Color.Silver
        Me._UtiliserDegrade = False
        Me._Degrade = System.Drawing.Drawing2D.LinearGradientMode.Vertical
    End Sub


    Public Shadows Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Property Couleur1() As System.Drawing.Color
        Get
            Return Me._Couleur1
        End Get
        Set(Value As System.Drawing.Color)
            Me._Couleur1 = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property Couleur2() As System.Drawing.Color
        Get
            Return Me._Couleur2
        End Get
        Set(Value As System.Drawing.Color)
            Me._Couleur2 = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property UtiliserDegrade() As Boolean
        Get
            Return Me._UtiliserDegrade
        End Get
        Set(value As Boolean)
            Me._UtiliserDegrade = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Degrade() As System.Drawing.Drawing2D.LinearGradientMode
        Get
            Return Me._Degrade
        End Get
        Set(Value As System.Drawing.Drawing2D.LinearGradientMode)
            Me._Degrade = Value
            Me.Invalidate()
        End Set
    End Property

    Public Shadows Property BorderStyle() As BorderStyle
        Get
            Return Me._BorderStyle
        End Get
        Set(value As BorderStyle)
            Me._BorderStyle = value
            ' Window styles are read only when the handle is created, so without recreating it a
            ' new border would not show.
            MyBase.RecreateHandle()
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Const WS_BORDER As Integer = 8388608
            Const WS_EX_STATICEDGE As Integer = 131072
            Dim Params As System.Windows.Forms.CreateParams = MyBase.CreateParams

            ' None adds nothing; FixedSingle adds a thin border to Style, Fixed3D a static edge to
            ' ExStyle.
            Select Case Me._BorderStyle
                Case BorderStyle.FixedSingle
                    Params.Style = Params.Style Or WS_BORDER
                Case BorderStyle.Fixed3D
                    Params.ExStyle = Params.ExStyle Or WS_EX_STATICEDGE
            End Select
            Return Params
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        Dim mesClientRectangle As System.Drawing.Rectangle
        Dim mesBrush As System.Drawing.Drawing2D.LinearGradientBrush
        ' A LinearGradientBrush rejects an empty rectangle, so a zero-sized panel falls back to a
        ' flat fill.
        If Me._UtiliserDegrade AndAlso Me.Width > 1 AndAlso Me.Height > 1 Then
            ' Built from Width and Height rather than the client size, so with a border the client
            ' area shows only the inner part of the gradient.
            mesClientRectangle = New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height)
            mesBrush = New System.Drawing.Drawing2D.LinearGradientBrush(mesClientRectangle, Me._Couleur1, Me._Couleur2, Me._Degrade)
            pevent.Graphics.FillRectangle(mesBrush, mesClientRectangle)
            mesBrush.Dispose()
        Else
            ' Used when the gradient is off or the panel is 1 pixel or less in either direction.
            pevent.Graphics.Clear(Me.BackColor)
        End If
    End Sub

End Class
