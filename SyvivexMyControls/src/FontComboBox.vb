' Owner-drawn drop-down list of the installed font families that offer a Regular style. Each entry
' is drawn in its own face or, when UtiliserPoliceControl is True, in the control's font.
' ChargerPolices fills the items from the constructor and again on every UtiliserPoliceControl
' assignment, and each reload moves the selection to the first family. OnDrawItem scales each
' entry's font so the text height fills the item bounds. The open flag kept by OnDropDown and
' OnDropDownClosed lets WndProc drop wheel messages while the list is closed.
Imports System.Drawing.Drawing2D

Public Class FontComboBox
    Inherits System.Windows.Forms.ComboBox

#Region "Variables provées"
    ''' <summary>
    ''' _MenuDeroule is True only while the list is open; _UtiliserPoliceControl chooses which face
    ''' OnDrawItem uses.
    ''' </summary>
    Private _MenuDeroule As Boolean = False,
            _UtiliserPoliceControl As Boolean = False
#End Region
#Region "Propriétes caché"
    Public Overloads Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid: reads always report OwnerDrawFixed and assignments are
    ''' ignored, so OnDrawItem keeps painting every item.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Overloads Property DrawMode As DrawMode
        Get
            Return DrawMode.OwnerDrawFixed
        End Get
        Set(value As DrawMode)

        End Set
    End Property
    ''' <summary>
    ''' Reads always report DropDownList and assignments are ignored, so only listed families can be
    ''' picked.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Overloads Property DropDownStyle As ComboBoxStyle
        Get
            Return ComboBoxStyle.DropDownList
        End Get
        Set(value As ComboBoxStyle)

        End Set
    End Property
#End Region
#Region "Proprietés public"
    Public Property UtiliserPoliceControl As Boolean
        Get
            Return _UtiliserPoliceControl
        End Get
        Set(value As Boolean)
            _UtiliserPoliceControl = value
            ' The reload produces the same family names; its visible effect is that the selection
            ' returns to index 0.
            ChargerPolices()
        End Set
    End Property
#End Region
#Region "Constructeur"
    ''' <summary>
    ''' Creer une nouvelle instance d'un FontComboBox
    ''' </summary>
    Public Sub New()
        ' Owner drawing and the list style are set on the base before the items are loaded.
        MyBase.DoubleBuffered = False
        MyBase.DrawMode = DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        ChargerPolices()
    End Sub
#End Region
#Region "Méthodes privés"
    ''' <summary>
    ''' Charge les polices installé sur le systeme
    ''' </summary>
    Private Sub ChargerPolices()
        Dim Polices As List(Of String) = New List(Of String)()
        Items.Clear()
        For Each ff As FontFamily In FontFamily.Families
            ' Families without a Regular style are skipped, since OnDrawItem always creates a
            ' Regular font.
            If ff.IsStyleAvailable(FontStyle.Regular) Then Polices.Add(ff.Name)
        Next
        Items.AddRange(Polices.ToArray)
        SelectedIndex = 0
    End Sub
#End Region
#Region "Evenements heritées"
    ''' <summary>
    ''' Lorsque le controle a besoin d'être dessiné
    ''' </summary>
    ''' <param name="e">L'evenement</param>
    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        Dim nomPolice As String,
            zfont As Font = Nothing,
            maBrush As SolidBrush = Nothing,
            textHeight As Single,
            maZoneDeTexte As StringFormat = Nothing

        e.DrawBackground()
        e.DrawFocusRectangle()
        ' Any exception while creating fonts or drawing is swallowed, and the item keeps just its
        ' background.
        Try
            If e.Index <> -1 Then
                maBrush = New SolidBrush(Me.ForeColor)
                nomPolice = Me.Items(e.Index).ToString
                If Not _UtiliserPoliceControl Then
                    zfont = New Font(nomPolice, Me.Font.Size, FontStyle.Regular)
                Else
                    zfont = New Font(Me.Font.Name, Me.Font.Size, FontStyle.Regular)
                End If
                ' Text is measured at the control's font size, then the font is rebuilt at Size x
                ' Bounds.Height / measured height. For example, size 9 measuring 18 high in a
                ' 15-pixel item gives 9 x 15 / 18 = 7.5.
                textHeight = e.Graphics.MeasureString(nomPolice, zfont).Height
                ' The measuring font is released before the variable is reused; Finally disposes
                ' only the second font.
                zfont.Dispose()
                If Not _UtiliserPoliceControl Then
                    zfont = New Font(nomPolice, Me.Font.Size * e.Bounds.Height / textHeight, FontStyle.Regular)
                Else
                    zfont = New Font(Me.Font.Name, Me.Font.Size * e.Bounds.Height / textHeight, FontStyle.Regular)
                End If
                maZoneDeTexte = New StringFormat()
                maZoneDeTexte.Alignment = StringAlignment.Near
                maZoneDeTexte.LineAlignment = StringAlignment.Center
                maZoneDeTexte.Trimming = StringTrimming.EllipsisCharacter
                maZoneDeTexte.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit
                ' The brush uses the control's ForeColor in every state, selected or not.
                e.Graphics.DrawString(nomPolice, zfont, maBrush, e.Bounds, maZoneDeTexte)
            End If
        Catch

        Finally
            If maBrush IsNot Nothing Then maBrush.Dispose()
            If zfont IsNot Nothing Then zfont.Dispose()
            If maZoneDeTexte IsNot Nothing Then maZoneDeTexte.Dispose()
        End Try
        MyBase.OnDrawItem(e)
    End Sub
    ''' <summary>
    ''' Lorsque le menu se deroule
    ''' </summary>
    ''' <param name="e">L'evenement</param>
    Protected Overrides Sub OnDropDown(e As EventArgs)
        _MenuDeroule = True
        MyBase.OnDropDown(e)
    End Sub
    ''' <summary>
    '''  Lorque le menu ce ferme
    ''' </summary>
    ''' <param name="e">L'evenement</param>
    Protected Overrides Sub OnDropDownClosed(e As EventArgs)
        _MenuDeroule = False
        MyBase.OnDropDownClosed(e)
    End Sub
    ''' <summary>
    ''' Lorsqu'un message windows arrive
    ''' </summary>
    ''' <param name="m">Le message</param>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' &H20A, the mouse-wheel message, reaches the base only while the list is open, so
        ' scrolling over the closed control does not change the selected font.
        If m.Msg <> &H20A OrElse _MenuDeroule Then
            MyBase.WndProc(m)
        End If
    End Sub
#End Region
End Class
