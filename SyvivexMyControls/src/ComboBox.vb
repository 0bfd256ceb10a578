' Adds an owner-drawn item layout and an edit-box hint to the standard combo box. OnDrawItem draws
' each entry as an optional ImageList picture followed by its text, both shifted by the item's
' Retrait. The hint lives in Text itself: focus changes and hint setters all go through
' AfficherTexteInformation, which clears _AutoriserOnTextChanged around its writes so
' OnTextChanged can tell them from real edits. OnDropDown and OnDropDownClosed keep _MenuDeroule
' current for WndProc, and ChargerItems reloads the list while trying to keep a selection.
Imports System.ComponentModel


Public Class ComboBox
    Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Pictures for OnDrawItem, picked by each item's IndexImage; while it is Nothing, items are
    ''' drawn as text only.
    ''' </summary>
    Private _ImageList As ImageList
    ''' <summary>
    ''' True only between OnDropDown and OnDropDownClosed; WndProc reads it.
    ''' </summary>
    Private _MenuDeroule As Boolean
    Private _ActiverTexteInformation As Boolean
    ''' <summary>
    ''' True while Text holds the hint rather than user input, so a later focus change removes
    ''' exactly the hint and nothing typed.
    ''' </summary>
    Private _TexteInformationAffiche As Boolean
    Private _TexteInformation As String
    Private _CouleurTexteInformation As Color
    Private _CouleurTexte As Color
    'PB Textchanged du setting avec gestionnaire des texte d'information
    Private _AutoriserOnTextChanged As Boolean

    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            _ImageList = value
        End Set
    End Property

    Public Shadows Property DoubleBuffered() As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(ByVal value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    ''' <summary>
    ''' Each hint setter reapplies the hint straight away. No hint is shown unless the style is
    ''' DropDown.
    ''' </summary>
    Public Property ActiverTexteInformation() As Boolean
        Get
            Return _ActiverTexteInformation
        End Get
        Set(ByVal value As Boolean)
            _ActiverTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property
    ''' <summary>
    ''' While True, Text returns the hint string, not a value typed by the user.
    ''' </summary>
    Public ReadOnly Property TexteInformationAffiche() As Boolean
        Get
            Return _TexteInformationAffiche
        End Get
    End Property

    <DefaultValue("")> _
    Public Property TexteInformation() As String
        Get
            Return _TexteInformation
        End Get
        Set(ByVal value As String)
            _TexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property
    Public Property CouleurTexteInformation() As Color
        Get
            Return _CouleurTexteInformation
        End Get
        Set(ByVal value As Color)
            _CouleurTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property
    Public Property CouleurTexte() As Color
        Get
            Return _CouleurTexte
        End Get
        Set(ByVal value As Color)
            _CouleurTexte = value
            AfficherTexteInformation()
        End Set
    End Property

    ''' <summary>
    ''' With ItemHeight 16, a 16-pixel-high image is drawn at the item's top edge, since (16 - 16) /
    ''' 2 is 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.DoubleBuffered = False
        ItemHeight = 16
        _ImageList = Nothing
        _MenuDeroule = False
        _ActiverTexteInformation = False
        _TexteInformationAffiche = False
        _TexteInformation = ""
        _CouleurTexteInformation = Color.Gray
        _CouleurTexte = SystemColors.WindowText
        _AutoriserOnTextChanged = True
    End Sub

    ''' <summary>
    ''' Acts when the hint is enabled and the style is DropDown. Unfocused: shows the hint if Text
    ''' is empty or already holds it, and the hint is not empty. Focused: removes the hint and
    ''' restores CouleurTexte. Otherwise it only removes a hint still shown.
    ''' </summary>
    Private Sub AfficherTexteInformation()
        ' With this flag False, OnTextChanged neither clears _TexteInformationAffiche nor raises
        ' TextChanged, so the writes to Text below are not taken for input.
        _AutoriserOnTextChanged = False
        If _ActiverTexteInformation = True AndAlso Me.DropDownStyle = ComboBoxStyle.DropDown Then
            If Me.Focused = False Then
                'Pas sous contrôle, pas saisie.
                If (_TexteInformationAffiche = True OrElse Me.Text = "") AndAlso _TexteInformation <> "" Then
                    _TexteInformationAffiche = True
                    Me.Text = _TexteInformation
                    Me.ForeColor = _CouleurTexteInformation
                End If
            Else
                'Sous contrôle
                If _TexteInformationAffiche = True Then
                    _TexteInformationAffiche = False
                    Me.Text = ""
                    Me.ForeColor = _CouleurTexte
                End If
                ' Runs on every focused call, hint or not, so focusing selects whatever was typed.
                Me.SelectAll()
            End If
        ElseIf _TexteInformationAffiche = True Then
            _TexteInformationAffiche = False
            Me.Text = ""
            Me.ForeColor = _CouleurTexte
        End If
        _AutoriserOnTextChanged = True
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' Called before the base, so GotFocus handlers already see the hint removed; OnLostFocus
        ' follows the same order.
        AfficherTexteInformation()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        AfficherTexteInformation()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        If _AutoriserOnTextChanged = True Then
            ' Text set by code replaces a shown hint, so focusing the box keeps it.
            If _TexteInformationAffiche = True Then
                _TexteInformationAffiche = False
                Me.ForeColor = _CouleurTexte
            End If
            MyBase.OnTextChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim RectangleTexte As Rectangle

        Dim SolidBrush As SolidBrush = Nothing
        Dim Decalage As Integer
        Dim FormatTexte As StringFormat = Nothing

        ' Drawn even for index -1, when there is no item to show.
        e.DrawBackground()
        e.DrawFocusRectangle()

        Try
            If e.Index <> -1 Then
                ' Any exception in this block, including a failed cast, is swallowed, leaving only
                ' the background for that item.
                Dim BoxItem As BoxItem.ImageItem = CType(Me.Items(e.Index), BoxItem.ImageItem)

                If _ImageList IsNot Nothing AndAlso BoxItem.IndexImage <> -1 Then
                    ' Example: item height 16 and a 10-pixel-high image give a top of Bounds.Top +
                    ' 3. The image moves only by Retrait, while the text moves by Retrait plus the
                    ' image width.
                    _ImageList.Draw(e.Graphics, e.Bounds.Left + BoxItem.Retrait, _
                        e.Bounds.Top + (e.Bounds.Height - _ImageList.ImageSize.Height) / 2, BoxItem.IndexImage)
                    Decalage = _ImageList.ImageSize.Width
                Else

                    Decalage = 0
                End If

                SolidBrush = New SolidBrush(e.ForeColor)
                ' Example: Bounds.Left 0, width 120, image width 16 and Retrait 4 give a text box
                ' starting at x 20 and 100 pixels wide.
                RectangleTexte = New Rectangle(e.Bounds.Left + Decalage + BoxItem.Retrait, e.Bounds.Top, e.Bounds.Width - Decalage - BoxItem.Retrait, e.Bounds.Height)

                FormatTexte = New StringFormat()
                FormatTexte.Alignment = StringAlignment.Near
                FormatTexte.LineAlignment = StringAlignment.Center
                FormatTexte.Trimming = StringTrimming.EllipsisCharacter
                FormatTexte.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit

                e.Graphics.DrawString(BoxItem.Valeur, e.Font, SolidBrush, RectangleTexte, FormatTexte)
            End If
        Catch
        End Try

        ' Reached even when drawing failed, so the brush and format are released either way.
        If SolidBrush IsNot Nothing Then
            SolidBrush.Dispose()
        End If
        If FormatTexte IsNot Nothing Then
            FormatTexte.Dispose()
        End If

        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        _MenuDeroule = True
        MyBase.OnDropDown(e)
    End Sub

    Protected Overrides Sub OnDropDownClosed(ByVal e As System.EventArgs)
        _MenuDeroule = False
        MyBase.OnDropDownClosed(e)
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ' Takes focus while the list is open, before the base handles the key.
        If Me.DroppedDown = True Then Focus()
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Message 522 is dropped while the list is closed; every other message goes to the base.
        If m.Msg = 522 AndAlso _MenuDeroule = False Then
            Exit Sub
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' Example: current selection "B", new items A, B, C. ItemSelection "C" selects C; "Z" keeps B;
    ''' if B were also missing, index 0 is chosen. An empty array leaves the list cleared with
    ''' nothing selected.
    ''' </summary>
    Public Sub ChargerItems(ByVal Items As String(), ByVal ItemSelection As String)
        Dim ValeurParDefaut As String

        ' Read before Clear, which drops the selection.
        If Me.SelectedItem IsNot Nothing Then
            ValeurParDefaut = Me.SelectedItem.ToString()
        Else
            ValeurParDefaut = ""
        End If
        Me.Items.Clear()
        If Items.Length <> 0 Then
            Me.Items.AddRange(Items)
            If Me.Items.Contains(ItemSelection) Then
                Me.SelectedItem = ItemSelection
            ElseIf Me.Items.Contains(ValeurParDefaut) Then
                Me.SelectedItem = ValeurParDefaut
            ElseIf Me.Items.Count <> 0 Then
                Me.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
