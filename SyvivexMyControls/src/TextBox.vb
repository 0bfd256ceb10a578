' Extends the text box with a placeholder, digit-only typing, its own read-only mode, and an
' AppendText that keeps the user's selection and scroll position. The placeholder is written into
' the real Text: _TexteInformationAffiche records that it is there, and _AutoriserOnTextChanged is
' cleared while AfficherTexteInformation swaps it in or out, so OnTextChanged neither takes the
' swap for user text nor raises TextChanged. Focus changes and the placeholder setters call
' AfficherTexteInformation. Read-only is enforced in OnKeyDown rather than through the base
' property.
Imports System.Runtime.InteropServices, System.Windows.Forms

Public Class TextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' When set, OnKeyPress drops typed characters other than digits and backspace.
    ''' </summary>
    Private _ActiverSaisieNumerique As Boolean
    Private _ActiverTexteInformation As Boolean
    Private _TexteInformationAffiche As Boolean
    Private _TexteInformation As String
    Private _CouleurTexteInformation As Color
    Private _CouleurTexte As Color
    ''' <summary>
    ''' Cleared only inside AfficherTexteInformation, while the placeholder is written or removed.
    ''' </summary>
    Private _AutoriserOnTextChanged As Boolean
    ''' <summary>
    ''' Read-only state kept separate from the base ReadOnly, which this class leaves False.
    ''' </summary>
    Private _LectureSeule As Boolean

    Private Const SB_VERT As Integer = &H1
    Private Const WM_VSCROLL As Integer = &H115
    Private Const SB_THUMBPOSITION As Integer = 4
    Private Const SB_BOTTOM As Integer = 7

    ''' <summary>
    ''' These user32 calls are used only by AppendText, to read, restore or force the vertical
    ''' scroll position.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetScrollPos", CharSet:=CharSet.Auto)>
    Private Shared Function GetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetScrollPos")>
    Private Shared Function SetScrollPos(ByVal hWnd As IntPtr, ByVal nBar As Integer, ByVal nPos As Integer, ByVal bRedraw As Boolean) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="PostMessageA")>
    Private Shared Function PostMessageA(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Boolean
    End Function

    Public Property ActiverTexteInformation As Boolean
        Get
            Return _ActiverTexteInformation
        End Get
        Set(value As Boolean)
            _ActiverTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    ''' <summary>
    ''' True while Text holds the placeholder rather than user text, so callers can check it before
    ''' reading Text.
    ''' </summary>
    Public ReadOnly Property TexteInformationAffiche As Boolean
        Get
            Return _TexteInformationAffiche
        End Get
    End Property

    Public Property TexteInformation As String
        Get
            Return _TexteInformation
        End Get
        Set(value As String)
            _TexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    Public Property CouleurTexteInformation As Color
        Get
            Return _CouleurTexteInformation
        End Get
        Set(value As Color)
            _CouleurTexteInformation = value
            AfficherTexteInformation()
        End Set
    End Property

    Public Property CouleurTexte As Color
        Get
            Return _CouleurTexte
        End Get
        Set(value As Color)
            _CouleurTexte = value
            AfficherTexteInformation()
        End Set
    End Property

    Public Property ActiverSaisieNumerique As Boolean
        Get
            Return _ActiverSaisieNumerique
        End Get
        Set(value As Boolean)
            _ActiverSaisieNumerique = value
        End Set
    End Property

    ''' <summary>
    ''' Hides the base ReadOnly: the base value is forced to False every time, and OnKeyDown checks
    ''' the flag instead, so typing is blocked but code can still set Text.
    ''' </summary>
    Public Overloads Property [ReadOnly] As Boolean
        Get
            Return _LectureSeule
        End Get
        Set(value As Boolean)
            MyBase.ReadOnly = False
            _LectureSeule = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        _ActiverTexteInformation = False
        _TexteInformationAffiche = False
        _TexteInformation = ""
        _CouleurTexteInformation = Color.Gray
        _CouleurTexte = SystemColors.WindowText
        _AutoriserOnTextChanged = True
        _ActiverSaisieNumerique = False
        _LectureSeule = False
    End Sub

    ''' <summary>
    ''' Unfocused and empty: show the placeholder in its colour. Focused: remove it and restore
    ''' CouleurTexte. Unless ActiverTexteInformation is set, it only removes a placeholder still
    ''' shown.
    ''' </summary>
    Private Sub AfficherTexteInformation()
        ' Cleared so the Text writes below skip OnTextChanged's placeholder handling and raise no
        ' TextChanged.
        _AutoriserOnTextChanged = False
        If _ActiverTexteInformation Then
            If Not Me.Focused Then
                ' Shown only over empty text with a non-empty placeholder; a shown one is applied
                ' again, so a new placeholder text or colour takes effect at once.
                If (_TexteInformationAffiche OrElse MyBase.Text = "") AndAlso _TexteInformation <> "" Then
                    _TexteInformationAffiche = True
                    MyBase.Text = _TexteInformation
                    Me.ForeColor = _CouleurTexteInformation
                End If
            Else
                If _TexteInformationAffiche Then
                    _TexteInformationAffiche = False
                    MyBase.Text = ""
                    Me.ForeColor = _CouleurTexte
                End If
                ' While the placeholder is enabled, gaining focus selects all text whether or not
                ' a placeholder was removed.
                Me.SelectAll()
            End If
        ElseIf _TexteInformationAffiche Then
            _TexteInformationAffiche = False
            MyBase.Text = ""
            Me.ForeColor = _CouleurTexte
        End If
        _AutoriserOnTextChanged = True
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Text set by code replaces a shown placeholder, so focusing the box keeps it.
        If _AutoriserOnTextChanged AndAlso _TexteInformationAffiche Then
            _TexteInformationAffiche = False
            Me.ForeColor = _CouleurTexte
        End If
        ' Subscribers see no TextChanged for placeholder swaps.
        If _AutoriserOnTextChanged Then MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        AfficherTexteInformation()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        AfficherTexteInformation()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        ' A click would otherwise drop the selection made when focus arrived.
        If _ActiverTexteInformation AndAlso Me.Focused Then Me.SelectAll()
        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control Then
            If e.KeyCode = Keys.A Then
                Me.SelectionStart = 0
                Me.SelectionLength = Me.Text.Length
            ElseIf e.KeyCode = Keys.C Then
                Me.Copy()
            ElseIf e.KeyCode = Keys.X Then
                ' In read-only mode Ctrl+X only copies and leaves the text in place.
                If _LectureSeule Then Me.Copy() Else Me.Cut()
            ElseIf e.KeyCode = Keys.V Then
                If Not _LectureSeule Then
                    MyBase.Paste()
                    ' Pasted text beyond MaxLength is cut off from the end.
                    If Me.Text.Length > Me.MaxLength Then Me.Text = Me.Text.Substring(0, Me.MaxLength)
                End If
            ElseIf e.KeyCode = Keys.Z Then
                If Not _LectureSeule Then Me.Undo()
            End If
        End If
        ' In read-only mode every key, including the shortcuts handled above, is stopped before
        ' the base control acts on it, and no KeyPress follows.
        If _LectureSeule Then
            e.SuppressKeyPress = True
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If _ActiverSaisieNumerique Then
            ' Every character outside 0-9 is discarded, control characters included, except
            ' backspace. Pasted text is not filtered here.
            If (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) AndAlso e.KeyChar <> ControlChars.Back Then
                e.Handled = True
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Public Overloads Sub AppendText(ByVal [Text] As String)
        Dim PositionDefilement As Integer
        Dim SelectionDebut As Integer
        Dim SelectionLongueur As Integer
        PositionDefilement = GetScrollPos(Me.Handle, SB_VERT)
        ' The base AppendText moves the caret to the end, so a non-empty selection is saved here
        ' and restored afterwards; an empty selection is not kept.
        If Me.SelectionLength <> 0 Then
            SelectionDebut = Me.SelectionStart
            SelectionLongueur = Me.SelectionLength
        Else
            SelectionDebut = 0
            SelectionLongueur = 0
        End If
        MyBase.AppendText([Text])
        If SelectionLongueur <> 0 Then
            Me.SelectionStart = SelectionDebut
            Me.SelectionLength = SelectionLongueur
        End If
        ' Past 60000 characters, the text up to the first CRLF at or after index 5000 is dropped,
        ' so the box starts on a line boundary. If there is no such CRLF, IndexOf returns -1 and
        ' only the first character is removed.
        If Me.Text.Length > 60000 Then
            Me.Text = Me.Text.Substring(Me.Text.IndexOf(vbCrLf, 5000) + 2)
        End If
        ' An unfocused box is scrolled to the bottom to show the new text, and a focused one is
        ' put back where the user was. The messages are posted, so they are handled after the
        ' current processing.
        If Not Me.Focused Then
            PostMessageA(Me.Handle, WM_VSCROLL, SB_BOTTOM, 0)
        Else
            SetScrollPos(Me.Handle, SB_VERT, PositionDefilement, True)
            ' SB_THUMBPOSITION goes in the low word and the position in the high word: position 12
            ' gives 4 + 12 * 65536 = 786436.
            PostMessageA(Me.Handle, WM_VSCROLL, SB_THUMBPOSITION + &H10000 * PositionDefilement, 0)
        End If
    End Sub

End Class
