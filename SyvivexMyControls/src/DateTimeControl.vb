' A spin-box control that edits a DateTime field by field: a custom format string is split into
' runs of date/time pattern letters, each run becoming a field with its current number and allowed
' range. Digits, arrow keys, the mouse wheel and the spin buttons change the selected field's
' number; CalculerValeur wraps it into range, writes every field back into the DateTime,
' re-renders the text and raises ValueChanged when the value moved. Rendering also measures
' cumulative character widths, which mouse clicks use to find the field under the pointer.
' Read-only mode is enforced here through _LectureSeule rather than by the base class.
Imports System.ComponentModel
Imports System.Math
Imports Syvivex.MyFunctions.API
Imports System.Drawing.Drawing2D

Public Class DateTimeControl : Inherits DomainUpDown
#Region "Constructeur"
    Public Sub New()
        MyBase.New()
        MyBase.DoubleBuffered = False
        ' With base arrow handling off, Up and Down reach OnKeyDown, which steps fields instead of
        ' cycling Items; the shadowed InterceptArrowKeys ignores later writes so it stays off.
        MyBase.InterceptArrowKeys = False
        ' The child at index 1 gets an arrow cursor; its handle is also the one whose caret is
        ' hidden after each interaction.
        Controls(1).Cursor = Cursors.Default

        _Valeur = DateTime.Now
        _Index = 0
        _ResetNombreSaisie = False
        ' Format is set last because its setter parses fields and immediately renders _Valeur,
        ' which must already hold a date.
        Format = "dd / MM / yyyy    HH : mm : ss . fff"
    End Sub
#End Region

#Region "Champs privés"
    Private _Format As String
    Private _FormatChamps As New List(Of FormatChamps)
    ''' <summary>
    ''' Position in _FormatChamps of the selected field; it may briefly go to -1 or Count, which
    ''' SelectionnerChamps wraps round.
    ''' </summary>
    Private _Index As Integer
    Private _Valeur As DateTime
    ''' <summary>
    ''' _LargeurCaracteres(i) is the rendered width of the first i+1 characters, used to map a click
    ''' X to a character.
    ''' </summary>
    Private _LargeurCaracteres() As Single
    ''' <summary>
    ''' When True, the next digit typed replaces the field instead of being appended to it; set on
    ''' focus and whenever the selected field changes.
    ''' </summary>
    Private _ResetNombreSaisie As Boolean
    Private _LectureSeule As Boolean
#End Region

#Region "Evènements publics"
    Public Event ValueChanged(sender As Object, e As EventArgs)
#End Region

#Region "Classes privées"
    ''' <summary>
    ''' One field of the format: Format is its pattern letter, IndexDebut and Taille its character
    ''' span, Nombre its current number, and NombreMin to NombreMax the inclusive range
    ''' CalculerValeur wraps it into.
    ''' </summary>
    Private Class FormatChamps
        Public Sub New(Format As Char, IndexDebut As Integer, Taille As Integer)
            Me.Format = Format
            Me.IndexDebut = IndexDebut
            Me.Taille = Taille
            Nombre = 0
            NombreMin = 0
            NombreMax = 0
        End Sub

        Public Format As Char
        Public IndexDebut As Integer
        Public Taille As Integer
        Public Nombre As Integer
        Public NombreMin As Integer
        Public NombreMax As Integer
    End Class
#End Region

#Region "Propriétés publiques"
    Public Shadows Property DoubleBuffered As Boolean
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
        Get
            Return MyBase.DoubleBuffered
        End Get
    End Property

    <Browsable(False)>
    Public Shadows Property InterceptArrowKeys As Boolean
        Get
            Return MyBase.InterceptArrowKeys
        End Get
        Set(value As Boolean)
            'L'utilisation des flêches haut / bas est forcée par DateTimeControl
        End Set
    End Property

    <Browsable(False)>
    Public Overloads Property Items As DomainUpDownItemCollection
        Get
            Return MyBase.Items
        End Get
        Set(value As DomainUpDownItemCollection)
            'Propriété non utilisée par DateTimeControl
        End Set
    End Property

    ''' <summary>
    ''' A value written here lasts only until the next AfficherTexte, which overwrites it with
    ''' _Valeur formatted.
    ''' </summary>
    <Browsable(False)>
    Public Overloads Overrides Property Text As String
        Set(value As String)
            'Le texte est calculé par DateTimeControl, inutile de lui indiquer
            MyBase.Text = value
        End Set
        Get
            Return MyBase.Text
        End Get
    End Property

    Public Overloads Property Format As String
        Set(value As String)
            _Format = value

            ' Order matters: numbers need the new field list, and selection needs the new text and
            ' its measured widths.
            InitialiserFormatChamps()
            CalculerFormatChamps()
            AfficherTexte()
            SelectionnerChamps()
        End Set
        Get
            Return _Format
        End Get
    End Property

    <Browsable(False)>
    Public Overloads Property Value As DateTime
        Set(value As DateTime)
            ' Setting Value re-renders but does not raise ValueChanged; only edits made through
            ' CalculerValeur do.
            _Valeur = value
            CalculerFormatChamps()
            AfficherTexte()
            SelectionnerChamps()
        End Set
        Get
            Return _Valeur
        End Get
    End Property

    Public Shadows Property [ReadOnly] As Boolean
        Set(value As Boolean)
            MyBase.ReadOnly = False 'Empecher la propriété de base de bloquer la saisie
            ' Every editing path checks _LectureSeule, so this flag alone decides whether the user
            ' can change the value.
            _LectureSeule = value
        End Set
        Get
            Return _LectureSeule
        End Get
    End Property


#End Region

#Region "Propriétés privées"
#End Region

#Region "Méthodes privées"
    Private Sub InitialiserFormatChamps()
        ' Scans for runs of d, M, y, H, m, s or f; any other unescaped character ends a run, and
        ' the string's end closes the last one. "dd / MM" yields ('d', 0, 2) and ('M', 5, 2).
        ' Adjacent letters of different kinds form one run named by its first letter, and a
        ' character right after a backslash neither counts nor ends a run. Spans are format
        ' positions reused as text positions, so each field must render to as many characters as
        ' it has letters.
        Dim Index As Integer = -1
        Dim Taille As Integer = 0
        Dim Champ As Boolean
        Dim Format As Char

        _FormatChamps.Clear()

        For i = 0 To _Format.Length - 1
            Champ = False
            If i = 0 OrElse _Format(i - 1) <> "\"c Then
                If _Format(i) = "d"c OrElse _Format(i) = "M"c OrElse _Format(i) = "y"c OrElse _Format(i) = "H"c OrElse _Format(i) = "m"c OrElse _Format(i) = "s"c OrElse _Format(i) = "f"c Then
                    Taille += 1
                    If Index = -1 Then
                        Format = _Format(i)
                        Index = i
                    End If
                Else
                    Champ = True
                End If
            End If

            If Champ OrElse i = _Format.Length - 1 Then
                If Index <> -1 Then
                    _FormatChamps.Add(New FormatChamps(Format, Index, Taille))
                End If
                Index = -1
                Taille = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads each field's number from _Valeur and sets its range; the day maximum follows the
    ''' current month, e.g. 29 for February 2024. For f, the fraction of the second in 100 ns ticks
    ''' (0 to 9,999,999) is cut to Taille digits: with fff, 1,234,567 \ 10,000 = 123, and the range
    ''' is 0 to 9999 \ 10 = 999.
    ''' </summary>
    Private Sub CalculerFormatChamps()
        For i = 0 To _FormatChamps.Count - 1
            If _FormatChamps(i).Format = "d"c Then
                _FormatChamps(i).Nombre = _Valeur.Day
                _FormatChamps(i).NombreMin = 1
                _FormatChamps(i).NombreMax = DateTime.DaysInMonth(_Valeur.Year, _Valeur.Month)
            ElseIf _FormatChamps(i).Format = "M"c Then
                _FormatChamps(i).Nombre = _Valeur.Month
                _FormatChamps(i).NombreMin = 1
                _FormatChamps(i).NombreMax = 12
            ElseIf _FormatChamps(i).Format = "y"c Then
                _FormatChamps(i).Nombre = _Valeur.Year
                _FormatChamps(i).NombreMin = 1
                _FormatChamps(i).NombreMax = 9999
            ElseIf _FormatChamps(i).Format = "H"c Then
                _FormatChamps(i).Nombre = _Valeur.Hour
                _FormatChamps(i).NombreMin = 0
                _FormatChamps(i).NombreMax = 23
            ElseIf _FormatChamps(i).Format = "m"c Then
                _FormatChamps(i).Nombre = _Valeur.Minute
                _FormatChamps(i).NombreMin = 0
                _FormatChamps(i).NombreMax = 59
            ElseIf _FormatChamps(i).Format = "s"c Then
                _FormatChamps(i).Nombre = _Valeur.Second
                _FormatChamps(i).NombreMin = 0
                _FormatChamps(i).NombreMax = 59
            ElseIf _FormatChamps(i).Format = "f"c Then
                _FormatChamps(i).Nombre = (_Valeur.TimeOfDay.Ticks Mod 10000000) \ CInt(System.Math.Pow(10, 7 - _FormatChamps(i).Taille))
                _FormatChamps(i).NombreMin = 0
                _FormatChamps(i).NombreMax = 9999 \ CInt(System.Math.Pow(10, 4 - _FormatChamps(i).Taille))
            End If
        Next
    End Sub

    Private Sub CalculerValeur()
        Dim OldValue As DateTime = _Valeur
        Dim Nombre As Integer

        For i = 0 To _FormatChamps.Count - 1
            ' Wraps each field without carrying into the next one, so minute 60 becomes 0 and -1
            ' becomes 59 while the hour stays; _Valeur is then shifted by the difference between
            ' the field and its current component.
            If _FormatChamps(i).Nombre < _FormatChamps(i).NombreMin Then
                _FormatChamps(i).Nombre = _FormatChamps(i).NombreMax
            ElseIf _FormatChamps(i).Nombre > _FormatChamps(i).NombreMax Then
                _FormatChamps(i).Nombre = _FormatChamps(i).NombreMin
            End If

            If _FormatChamps(i).Format = "d"c Then
                ' Fields apply in format order. AddMonths clamps the day, so 31 January with the
                ' month set to 2 gives 29 February 2024, and the month check below reloads all
                ' fields because the day range changed.
                _Valeur = _Valeur.AddDays(_FormatChamps(i).Nombre - _Valeur.Day)
            ElseIf _FormatChamps(i).Format = "M"c Then
                _Valeur = _Valeur.AddMonths(_FormatChamps(i).Nombre - _Valeur.Month)
            ElseIf _FormatChamps(i).Format = "y"c Then
                _Valeur = _Valeur.AddYears(_FormatChamps(i).Nombre - _Valeur.Year)
            ElseIf _FormatChamps(i).Format = "H"c Then
                _Valeur = _Valeur.AddHours(_FormatChamps(i).Nombre - _Valeur.Hour)
            ElseIf _FormatChamps(i).Format = "m"c Then
                _Valeur = _Valeur.AddMinutes(_FormatChamps(i).Nombre - _Valeur.Minute)
            ElseIf _FormatChamps(i).Format = "s"c Then
                _Valeur = _Valeur.AddSeconds(_FormatChamps(i).Nombre - _Valeur.Second)
            ElseIf _FormatChamps(i).Format = "f"c Then
                ' Turns the f digits back into ticks and replaces the current fraction of a
                ' second: with fff and 124, a fraction of 1,234,567 becomes 1,240,000, dropping
                ' the finer digits.
                Nombre = _FormatChamps(i).Nombre * System.Math.Pow(10, 7 - _FormatChamps(i).Taille)
                _Valeur = _Valeur.AddTicks(Nombre - (_Valeur.Ticks Mod 10000000))
            End If
        Next

        ' A new month or year changes the day maximum, so ranges and numbers are reloaded before
        ' rendering.
        If _Valeur.Month <> OldValue.Month OrElse _Valeur.Year <> OldValue.Year Then
            CalculerFormatChamps()
        End If
        AfficherTexte()
        SelectionnerChamps()
        If _Valeur <> OldValue Then
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If
    End Sub

    Private Sub AfficherTexte()
        MyBase.Text = _Valeur.ToString(_Format)
        MesurerLargeurCaracteres()
    End Sub

    Private Sub MesurerLargeurCaracteres()
        _LargeurCaracteres = New Single(MyBase.Text.Length - 1) {}

        Dim g As Graphics = CreateGraphics()
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        ' The typographic format with trailing spaces measured makes the separator spaces count
        ' toward each width; every width is a prefix measurement limited to the control's Width.
        Dim FormatTexte As StringFormat = New StringFormat(StringFormat.GenericTypographic)
        FormatTexte.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
        For i = 0 To _LargeurCaracteres.Length - 1
            _LargeurCaracteres(i) = g.MeasureString(MyBase.Text.Substring(0, i + 1), Font, Width, FormatTexte).Width
        Next
        g.Dispose()
        FormatTexte.Dispose()
    End Sub

    Private Sub SelectionnerChamps()
        If Not _LectureSeule Then
            ' Wrapping lets Left on the first field reach the last and Right on the last return to
            ' the first; with no fields nothing is selected.
            If _Index < 0 Then
                _Index = _FormatChamps.Count - 1
            ElseIf _Index > _FormatChamps.Count - 1 Then
                _Index = 0
            End If
            If _FormatChamps.Count <> 0 Then
                Me.Select(_FormatChamps(_Index).IndexDebut, _FormatChamps(_Index).Taille)
            End If
        Else
            Me.Select(0, 0) 'Faire disparaitre la sélection du texte
        End If
    End Sub
#End Region

#Region "Evènements souris"
    Protected Overrides Sub OnGotFocus(e As EventArgs)
        ' Resetting on focus makes the first digit typed replace the field rather than extend the
        ' old number.
        _ResetNombreSaisie = True
        HideCaret(Controls(1).Handle)
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        If Not _LectureSeule Then
            If e.Delta > 0 Then
                _FormatChamps(_Index).Nombre += 1
            Else
                _FormatChamps(_Index).Nombre -= 1
            End If
            CalculerValeur()
        End If
        HideCaret(Controls(1).Handle)
        ' No MyBase call: the base would step the field again through UpButton and DownButton.
    End Sub

    ''' <summary>
    ''' While any mouse button is held it re-applies the field selection, as OnMouseMove does, but
    ''' without calling the base.
    ''' </summary>
    Private Sub ZoneSaisie_MouseMove(sender As Object, e As MouseEventArgs)
        If MouseButtons <> Windows.Forms.MouseButtons.None Then
            SelectionnerChamps()
            HideCaret(Controls(1).Handle)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If MouseButtons <> Windows.Forms.MouseButtons.None Then
            SelectionnerChamps()
            HideCaret(Controls(1).Handle)
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Not _LectureSeule Then
            Dim OldIndex As Integer = _Index
            Dim Index As Integer = 0

            ' Finds the first character whose cumulative width reaches the click X, or the text
            ' length when the click lies beyond the end.
            While Index < _LargeurCaracteres.Length AndAlso e.X > _LargeurCaracteres(Index)
                Index += 1
            End While

            Dim IndexChamp As Integer = 0

            ' Picks the first field whose end, IndexDebut + Taille, is at or after that character,
            ' so a separator belongs to the field after it: with "dd / MM", character 2 selects
            ' the day and 3 the month. Past the last field IndexChamp equals Count, which
            ' SelectionnerChamps wraps to 0.
            While IndexChamp < _FormatChamps.Count AndAlso Index > _FormatChamps(IndexChamp).IndexDebut + _FormatChamps(IndexChamp).Taille
                IndexChamp += 1
            End While
            _Index = IndexChamp

            ' A click on the field already selected keeps digit entry going; only a change of
            ' field resets it.
            If OldIndex <> _Index Then
                _ResetNombreSaisie = True
            End If

            SelectionnerChamps()
        End If
        HideCaret(Controls(1).Handle)

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
        ' Replaces whatever selection the base click handling left with the whole current field.
        SelectionnerChamps()
        HideCaret(Controls(1).Handle)
        MyBase.OnMouseUp(mevent)
    End Sub
#End Region

#Region "Evènements clavier"
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If Not _LectureSeule Then
            ' Digits are neither handled nor suppressed, so OnKeyPress receives them as
            ' characters.
            If (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                e.Handled = False
            Else
                If e.KeyCode = Keys.Up Then
                    _FormatChamps(_Index).Nombre += 1
                    CalculerValeur()
                ElseIf e.KeyCode = Keys.Down Then
                    _FormatChamps(_Index).Nombre -= 1
                    CalculerValeur()
                ElseIf e.KeyCode = Keys.Delete Then
                    ' Delete sets the field to its minimum, e.g. day 1 or hour 0, and stays there;
                    ' Back does the same and then moves to the previous field.
                    _FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
                    CalculerValeur()
                ElseIf e.KeyCode = Keys.Back Then
                    _FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
                    CalculerValeur()
                    _Index -= 1
                    SelectionnerChamps()
                    _ResetNombreSaisie = True
                ElseIf e.KeyCode = Keys.Left Then
                    _Index -= 1
                    SelectionnerChamps()
                    _ResetNombreSaisie = True
                ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Space Then
                    _Index += 1
                    SelectionnerChamps()
                    _ResetNombreSaisie = True
                End If

                ' Every other key, listed or not, is consumed here, so the edit box never inserts
                ' or removes text and no KeyPress follows.
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        Else
            ' Read-only: every key is consumed, so the base edit box never changes the text.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        Dim Nombre As Integer
        ' A character that is not a digit is swallowed without changing the field.
        If Not _LectureSeule AndAlso Integer.TryParse(e.KeyChar, Nombre) Then
            Dim Champs As FormatChamps = _FormatChamps(_Index)
            ' Keeps the last Taille-1 digits and appends the new one: month 1 then 2 gives 12.
            ' Month 12 then 5 gives 25, over the maximum, so the digit alone is kept as 5; a reset
            ' likewise keeps the digit alone. A result below the minimum, such as day 0, is
            ' wrapped by CalculerValeur to the month's last day.
            Champs.Nombre = (Champs.Nombre Mod CInt(System.Math.Pow(10, Champs.Taille - 1))) * 10 + Nombre
            If _ResetNombreSaisie OrElse Champs.Nombre > Champs.NombreMax Then
                Champs.Nombre = Nombre
            End If
            _ResetNombreSaisie = False
            Champs = Nothing
            CalculerValeur()
        End If
        ' Always handled, so the base never inserts the typed character itself.
        e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub
#End Region

#Region "Méthodes publiques"
    ''' <summary>
    ''' Spin-button clicks step the selected field by one and wrap within its range without
    ''' carrying, like the Up and Down keys.
    ''' </summary>
    Public Overrides Sub UpButton()
        If Not _LectureSeule Then
            _FormatChamps(_Index).Nombre += 1
            CalculerValeur()
        End If
        HideCaret(Controls(1).Handle)
    End Sub

    Public Overrides Sub DownButton()
        If Not _LectureSeule Then
            _FormatChamps(_Index).Nombre -= 1
            CalculerValeur()
        End If
        HideCaret(Controls(1).Handle)
    End Sub
#End Region
End Class
