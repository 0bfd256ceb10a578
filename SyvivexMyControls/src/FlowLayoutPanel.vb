' A FlowLayoutPanel that can fill its background with a two-colour linear gradient and draw a
' border set through window creation styles. Colour and gradient setters repaint at once;
' BorderStyle recreates the window handle so CreateParams is read again with the new style.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class FlowLayoutPanel : Inherits System.Windows.Forms.FlowLayoutPanel

#Region "Constructeur"
    Public Sub New()
        MyBase.New()
        MyBase.DoubleBuffered = False
    End Sub
#End Region

#Region "Champs privés"
    Private _Couleur1 As Color = Color.Gainsboro
    Private _Couleur2 As Color = Color.Silver
    Private _UtiliserDegrade As Boolean = False
    Private _Degrade As LinearGradientMode = LinearGradientMode.Vertical
    Private _BorderStyle As BorderStyle
#End Region

#Region "Propriétés publiques"
    ''' <summary>
    ''' Exposes the protected base DoubleBuffered as a public property; the constructor starts it
    ''' off.
    ''' </summary>
    Public Shadows Property DoubleBuffered As Boolean
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
        Get
            Return MyBase.DoubleBuffered
        End Get
    End Property

    Public Property Couleur1 As Color
        Set(value As Color)
            _Couleur1 = value
            Invalidate()
        End Set
        Get
            Return _Couleur1
        End Get
    End Property

    Public Property Couleur2 As Color
        Set(value As Color)
            _Couleur2 = value
            Invalidate()
        End Set
        Get
            Return _Couleur2
        End Get
    End Property

    Public Property UtiliserDegrade As Boolean
        Set(value As Boolean)
            _UtiliserDegrade = value
            Invalidate()
        End Set
        Get
            Return _UtiliserDegrade
        End Get
    End Property

    Public Property Degrade As LinearGradientMode
        Set(value As LinearGradientMode)
            _Degrade = value
            Invalidate()
        End Set
        Get
            Return _Degrade
        End Get
    End Property

    Public Shadows Property BorderStyle As BorderStyle
        Set(value As BorderStyle)
            _BorderStyle = value
            ' Border bits live in the window styles, which take effect only when the handle is
            ' created, hence RecreateHandle.
            RecreateHandle()
            Invalidate()
        End Set
        Get
            Return _BorderStyle
        End Get
    End Property
#End Region

#Region "Propriétés protégées"
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' FixedSingle adds a bit to Style and Fixed3D one to ExStyle; None leaves both as the
            ' base built them.
            Select Case _BorderStyle
                Case BorderStyle.FixedSingle
                    cp.Style = cp.Style Or &H800000
                Case BorderStyle.Fixed3D
                    cp.ExStyle = cp.ExStyle Or &H20000
            End Select
            Return cp
        End Get
    End Property
#End Region

#Region "Méthodes protégées"
    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        ' The size check avoids building a LinearGradientBrush on a zero-width or zero-height
        ' rectangle, which it rejects; otherwise, or with the gradient off, the background is a
        ' plain BackColor fill and the base background painting is skipped.
        If _UtiliserDegrade AndAlso Width > 1 AndAlso Height > 1 Then
            Dim rect As New Rectangle(0, 0, Width, Height)
            Dim dBrush As New LinearGradientBrush(rect, _Couleur1, _Couleur2, _Degrade)
            pevent.Graphics.FillRectangle(dBrush, rect)
            dBrush.Dispose()
        Else
            pevent.Graphics.Clear(BackColor)
        End If
    End Sub
#End Region

End Class
