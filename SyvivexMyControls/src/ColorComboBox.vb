' Owner-drawn drop-down list that offers a color palette and draws each entry as a swatch followed
' by its name. ChargerCouleurs builds the palette chosen by CouleursAfficher as ColorItem objects
' keyed by their ARGB integer, sorts them and binds them as the DataSource. It runs from the
' constructor and again on every CouleursAfficher assignment. Selection travels through
' SelectedValue: the Couleur setter writes an ARGB key into it, and OnSelectedValueChanged turns
' the selected key back into the _Couleur field the getter returns. The open/closed flag kept by
' OnDropDown and OnDropDownClosed decides in WndProc whether wheel messages reach the base combo
' box.
Imports System.Drawing.Drawing2D

Public Class ColorComboBox
    Inherits System.Windows.Forms.ComboBox

#Region "Variables provées"
    ''' <summary>
    ''' _MenuDeroule is True only between OnDropDown and OnDropDownClosed; _Couleur stays Black
    ''' until a selection change overwrites it.
    ''' </summary>
    Private _MenuDeroule As Boolean = False,
            _CouleursAfficher As EnumCouleursCharger = EnumCouleursCharger.CouleursWeb,
            _Couleur As Color = Color.Black
#End Region
#Region "Constantes"
    ''' <summary>
    ''' Swatch width and the gap around it, in pixels, used only by OnDrawItem.
    ''' </summary>
    Private Const LARGEUR_COULEUR As Integer = 28,
                  MARGES As Integer = 2
#End Region
#Region "Proprietes"
    Public Property CouleursAfficher As EnumCouleursCharger
        Get
            Return _CouleursAfficher
        End Get
        Set(value As EnumCouleursCharger)
            _CouleursAfficher = value
            ' Rebinding replaces the whole list, so the selection becomes whatever the new binding
            ' picks; the previous Couleur is not reapplied.
            ChargerCouleurs()
        End Set
    End Property
    Public Property Couleur As Color
        Get
            Return _Couleur
        End Get
        Set(value As Color)
            ' Before any item is bound, the assignment is dropped and _Couleur keeps its old
            ' value. Otherwise the key is the full 32-bit ARGB integer, and _Couleur only changes
            ' later through OnSelectedValueChanged.
            If Items.Count = 0 Then Exit Property
            Me.SelectedValue = value.ToArgb()
        End Set
    End Property
#End Region
#Region "Propriétes caché"
    ''' <summary>
    ''' Overloads re-exposes the inherited protected DoubleBuffered as a public property that passes
    ''' straight through to the base.
    ''' </summary>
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
    ''' ignored, so the owner drawing set in the constructor, which OnDrawItem depends on, cannot be
    ''' switched off.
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
    ''' Reads always report DropDownList and assignments are ignored, so the box stays non-editable
    ''' and only palette entries can be chosen.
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
#Region "Types"
    ''' <summary>
    ''' Palette choices: a fixed list of 16 named colors, every public static Color property, or a
    ''' 216-entry RGB cube.
    ''' </summary>
    Public Enum EnumCouleursCharger
        Couleurs16
        CouleursWeb
        CouleursVraie
    End Enum
#End Region
#Region "Constructeurs"
    ''' <summary>
    ''' Creer une nouvelle instance d'un ColorComboBox
    ''' </summary>
    Public Sub New()
        ' Owner drawing and the list style are set on the base before ChargerCouleurs binds items,
        ' so every item is painted by OnDrawItem.
        MyBase.DrawMode = DrawMode.OwnerDrawFixed
        MyBase.DropDownStyle = ComboBoxStyle.DropDownList
        ChargerCouleurs()
    End Sub
#End Region
#Region "Méthodes privés"
    Private Sub ChargerCouleurs()
        Dim lcouleurs As New List(Of BoxItem.ColorItem),
            propInfo As Reflection.PropertyInfo
        Select Case _CouleursAfficher
            Case EnumCouleursCharger.Couleurs16
                lcouleurs.Add(New BoxItem.ColorItem(Color.Cyan.ToArgb, Color.Cyan.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Green.ToArgb, Color.Green.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Navy.ToArgb, Color.Navy.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Silver.ToArgb, Color.Silver.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Black.ToArgb, Color.Black.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Gray.ToArgb, Color.Gray.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Olive.ToArgb, Color.Olive.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Teal.ToArgb, Color.Teal.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Blue.ToArgb, Color.Blue.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Lime.ToArgb, Color.Lime.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Purple.ToArgb, Color.Purple.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.White.ToArgb, Color.White.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Magenta.ToArgb, Color.Magenta.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Maroon.ToArgb, Color.Maroon.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Red.ToArgb, Color.Red.Name))
                lcouleurs.Add(New BoxItem.ColorItem(Color.Yellow.ToArgb, Color.Yellow.Name))
            Case EnumCouleursCharger.CouleursWeb
                ' Each public static property of Color is taken by name, and FromName resolves
                ' that name to its ARGB value, so Transparent is listed along with the other named
                ' colors.
                For Each propInfo In GetType(Color).GetProperties(Reflection.BindingFlags.[Static] Or Reflection.BindingFlags.Public)
                    lcouleurs.Add(New BoxItem.ColorItem(Color.FromName(propInfo.Name).ToArgb, propInfo.Name))
                Next
            Case EnumCouleursCharger.CouleursVraie
                ' Each channel steps through 0, 51, 102, 153, 204, 255, giving 6 x 6 x 6 = 216
                ' colors. The label is the channels in hex; for example r=51, g=0, b=255 gives
                ' "3300FF".
                For r As Integer = 0 To 255 Step 51
                    For g As Integer = 0 To 255 Step 51
                        For b As Integer = 0 To 255 Step 51
                            lcouleurs.Add(New BoxItem.ColorItem(Color.FromArgb(r, g, b).ToArgb, r.ToString("X2") & g.ToString("X2") & b.ToString("X2")))
                        Next
                    Next
                Next
        End Select
        ' The displayed order comes from ColorItem.Comparer, not from the order in which items
        ' were added above.
        lcouleurs.Sort(New BoxItem.ColorItem.Comparer)
        ' Unbinding first makes the member names apply to the new array rather than the old list.
        ' Id then becomes SelectedValue and Valeur the displayed text.
        DataSource = Nothing
        ValueMember = "Id"
        DisplayMember = "Valeur"
        DataSource = lcouleurs.ToArray
    End Sub
#End Region
#Region "Evenements hérités"
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim rectCouleur As Rectangle,
            colorDrawBrush As SolidBrush = Nothing,
            colorFormat As StringFormat = Nothing,
            ci As BoxItem.ColorItem

        ' Background and focus rectangle are drawn on every call, including Index -1, when there
        ' is no item to paint.
        e.DrawBackground()
        e.DrawFocusRectangle()
        ' Any exception while drawing is swallowed, and the item then shows only the background
        ' already painted.
        Try
            If e.Index <> -1 Then
                ci = CType(Me.Items(e.Index), BoxItem.ColorItem)
                colorDrawBrush = New SolidBrush(Color.FromArgb(ci.Id))
                ' The swatch is inset by MARGES on the left, top and bottom. For a 15-pixel item
                ' it is 28 x 11 at Left+2, Top+2.
                rectCouleur = New Rectangle(e.Bounds.Left + MARGES, e.Bounds.Top + MARGES, LARGEUR_COULEUR, e.Bounds.Height - MARGES * 2)
                e.Graphics.FillRectangle(colorDrawBrush, rectCouleur)
                e.Graphics.DrawRectangle(Pens.Black, rectCouleur)
                ' The swatch brush is released before the variable is reused for the text brush;
                ' Finally disposes only what the variable holds last.
                colorDrawBrush.Dispose()
                colorDrawBrush = New SolidBrush(e.ForeColor)

                ' The text area starts MARGES after the swatch, at Left+32. It uses e.ForeColor,
                ' so a selected row follows the highlight text color.
                rectCouleur = New Rectangle(rectCouleur.Right + MARGES, e.Bounds.Top, e.Bounds.Width - rectCouleur.Width - MARGES, e.Bounds.Height)
                colorFormat = New StringFormat()
                colorFormat.Alignment = StringAlignment.Near
                colorFormat.LineAlignment = StringAlignment.Center
                colorFormat.Trimming = StringTrimming.EllipsisCharacter
                colorFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit
                e.Graphics.DrawString(ci.Valeur, e.Font, colorDrawBrush, rectCouleur, colorFormat)
            End If
        Catch

        Finally
            If colorDrawBrush IsNot Nothing Then colorDrawBrush.Dispose()
            If colorFormat IsNot Nothing Then colorFormat.Dispose()
        End Try
        MyBase.OnDrawItem(e)
    End Sub
    Protected Overrides Sub OnSelectedValueChanged(ByVal e As System.EventArgs)
        ' SelectedValue is the Id of the bound ColorItem, an ARGB integer. When nothing is
        ' selected, _Couleur keeps its previous color.
        If SelectedValue IsNot Nothing Then _Couleur = Color.FromArgb(CInt(SelectedValue))
        MyBase.OnSelectedValueChanged(e)
    End Sub
    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        _MenuDeroule = True
        MyBase.OnDropDown(e)
    End Sub
    Protected Overrides Sub OnDropDownClosed(ByVal e As System.EventArgs)
        _MenuDeroule = False
        MyBase.OnDropDownClosed(e)
    End Sub
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' &H20A is the Windows mouse-wheel message. It is dropped while the list is closed, so
        ' scrolling over the closed control leaves the selection unchanged; while the list is open
        ' it passes through and scrolls the list.
        If m.Msg <> &H20A OrElse _MenuDeroule Then
            MyBase.WndProc(m)
        End If
    End Sub
#End Region
End Class
