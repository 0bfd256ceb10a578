' Turns a TextBox into a fixed-length hex byte editor. The bytes live in _Valeur, and
' AfficherTexte always rebuilds the shown text from them as two-digit hex pairs, with spaces
' between them and optional line breaks every OctetsParLigne bytes. Exactly one byte, at _Index,
' is highlighted by SelectionnerChamps: keys and clicks move it, and hex digits typed in
' OnKeyPress are built up in _Nombre and written back through CalculerValeur. The mouse and focus
' handlers reselect the byte and hide the caret, so free text selection does not persist. Setters
' that change the layout re-measure the cell width with MesurerLargeurCaracteres before redrawing.
Imports System.ComponentModel
Imports System.Globalization
Imports Syvivex.MyFunctions

Public Class ByteTextBox : Inherits TextBox
   ''' <summary>
   ''' _Valeur holds the bytes, _Index the selected byte, and _Nombre the value being typed into it.
   ''' </summary>
   Dim _Valeur() As Byte = Nothing
   Dim _Index As Integer = 0
   Dim _Nombre As Integer = 0
   Dim _TailleOctet As SizeF
   ''' <summary>
   ''' When True, the next hex digit starts a fresh value instead of shifting into the current one.
   ''' </summary>
   Dim _ResetNombreSaisie As Boolean = False
   ''' <summary>
   ''' 0 means no line breaks, so everything is shown on one line.
   ''' </summary>
   Dim _OctetsParLigne As Integer = 0
   Dim _TotalOctets As Integer = 0
   Dim _TaillePolice As Single
   Dim _LectureSeule As Boolean = False
   Public Property OctetsParLigne() As Integer
      Get
         Return _OctetsParLigne
      End Get
      Set(ByVal Value As Integer)
         _OctetsParLigne = Value
         MesurerLargeurCaracteres()
         AfficherTexte()
      End Set
   End Property
   ''' <summary>
   ''' ReDim Preserve keeps the existing leading bytes: growing pads the array with zeros and
   ''' shrinking truncates it, while 0 drops the array altogether.
   ''' </summary>
   Public Property TotalOctets() As Integer
      Get
         Return _TotalOctets
      End Get
      Set(ByVal value As Integer)
         _TotalOctets = value
         _Index = 0
         If _TotalOctets = 0 Then
            _Valeur = Nothing
         Else
            ReDim Preserve _Valeur(_TotalOctets - 1)
         End If
         MesurerLargeurCaracteres()
         AfficherTexte()
      End Set
   End Property
   ''' <summary>
   ''' The getter returns a new copy of TotalOctets bytes, whereas the setter stores the caller's
   ''' array itself.
   ''' </summary>
   <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
   Public Property Value() As Byte()
      Get
         If _TotalOctets = 0 Then
            Return Nothing
         Else
            Dim Temp(_TotalOctets - 1) As Byte
            Array.Copy(_Valeur, Temp, Temp.Length)
            Return Temp
         End If
      End Get
      Set(ByVal value As Byte())
         _Valeur = value
         _Index = 0
         If _Valeur IsNot Nothing Then _TotalOctets = _Valeur.Length Else _TotalOctets = 0
         MesurerLargeurCaracteres()
         AfficherTexte()
      End Set
   End Property
   ''' <summary>
   ''' Splits the value on hyphens and spaces and parses each token as hex. A token that fails to
   ''' parse stores 0, because TryParse outputs 0 on failure, so "0A-ff zz" gives 0A FF 00. The text
   ''' is then redisplayed in normalised form.
   ''' </summary>
   <Browsable(False)>
   Public Overrides Property Text() As String
      Get
         Return MyBase.Text
      End Get
      Set(ByVal Value As String)
         _Index = 0
         If Value <> "" Then
            Dim TabDesc As String() = Value.Split(New Char() {"-"c, " "c})
            If TabDesc.Length Then
               ReDim _Valeur(TabDesc.Length - 1)
               _TotalOctets = _Valeur.Length
               Dim Nombre As Byte
               For i As Integer = 0 To TabDesc.Length - 1
                  Byte.TryParse(TabDesc(i), Globalization.NumberStyles.HexNumber, CultureInfo.InvariantCulture, Nombre)
                  _Valeur(i) = Nombre
               Next
            Else
               _Valeur = Nothing
               _TotalOctets = 0
            End If
         Else
            _Valeur = Nothing
            _TotalOctets = 0
         End If
         MesurerLargeurCaracteres()
         AfficherTexte()
      End Set
   End Property
   ''' <summary>
   ''' The font is always the generic monospace family, so every "00 " cell has the single width
   ''' that MesurerLargeurCaracteres measures.
   ''' </summary>
   Public Property TaillePolice() As Single
      Get
         Return _TaillePolice
      End Get
      Set(ByVal Value As Single)
         _TaillePolice = Value
         MyBase.Font = New Font(FontFamily.GenericMonospace, _TaillePolice, FontStyle.Regular)
         MesurerLargeurCaracteres()
         AfficherTexte()
      End Set
   End Property
   ''' <summary>
   ''' The setter does nothing; the font can only change through TaillePolice.
   ''' </summary>
   <Browsable(False)>
   Public Overrides Property Font() As Font
      Get
         Return MyBase.Font
      End Get
      Set(ByVal Value As Font)
      End Set
   End Property
   ''' <summary>
   ''' Always reports and keeps the default arrow cursor.
   ''' </summary>
   <Browsable(False)>
   Public Overrides Property Cursor As Cursor
      Get
         Return Cursors.Default
      End Get
      Set(ByVal Value As Cursor)
      End Set
   End Property
   ''' <summary>
   ''' The base ReadOnly is kept False; the stored flag is instead checked by the key and mouse
   ''' handlers, which block editing themselves.
   ''' </summary>
   Public Shadows Property [ReadOnly]() As Boolean
      Get
         Return _LectureSeule
      End Get
      Set(ByVal Value As Boolean)
         MyBase.ReadOnly = False
         _LectureSeule = Value
      End Set
   End Property

#Region "Public function"
   Sub New()      'Constructeur
      MyBase.New()
      MyBase.Cursor = Cursors.Default
      TaillePolice = 10
   End Sub
   ''' <summary>
   ''' Zeroes every byte but keeps the length.
   ''' </summary>
   Sub RemiseZero()
      If _TotalOctets Then
         For i As Integer = 0 To _Valeur.Length - 1
            _Valeur(i) = 0
         Next
      End If
      AfficherTexte()
   End Sub
#End Region

#Region "Private function"
   ''' <summary>
   ''' Writes the typed value into the selected byte and redraws; digit composition keeps it within
   ''' 0 to 255.
   ''' </summary>
   Private Sub CalculerValeur() 'Nouvelle valeur
      If _TotalOctets Then
         _Valeur(_Index) = _Nombre
         AfficherTexte()
      End If
   End Sub
   Private Sub AfficherTexte()
      If _TotalOctets Then
         ' BitConverter gives pairs such as "0A-FF". Turning the hyphens into spaces makes each
         ' byte three characters wide, which is what SelectionnerChamps and
         ' MesurerLargeurCaracteres rely on.
         Dim Txt As New Text.StringBuilder(BitConverter.ToString(_Valeur))
         Txt.Replace("-"c, " "c)
         If _OctetsParLigne Then
            ' Line breaks replace the space after every OctetsParLigne-th byte, first at index 3N
            ' - 1. vbNewLine is two characters, so each replacement pushes later separators one
            ' place right, hence the extra 1, and the end is read again as the text grows. With
            ' N = 2, "00 11 22 33 44" breaks at index 5, then at 12.
            Dim i As Integer = _OctetsParLigne * 3 - 1
            While i < Txt.Length
               Txt.Replace(" ", vbNewLine, i, 1)
               i += _OctetsParLigne * 3 + 1
            End While
         End If
         ' Writes to the base Text, so the parsing override is bypassed.
         MyBase.Text = Txt.ToString
      Else
         MyBase.Text = ""
      End If
      SelectionnerChamps()
   End Sub
   ''' <summary>
   ''' Measures "00 ", including its trailing space, as one byte cell, then sets the minimum width
   ''' to the cell width times the bytes per line (or times all the bytes), plus room for a vertical
   ''' scroll bar when the box is Multiline. For example, a cell of 20.5 with 8 bytes per line and a
   ''' 17-pixel scroll bar gives Ceiling(164 + 20) = 184.
   ''' </summary>
   Private Sub MesurerLargeurCaracteres()
      Dim GraphicsControl As Graphics = CreateGraphics()
      GraphicsControl.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
      Dim StringFormat As StringFormat = New StringFormat(StringFormat.GenericTypographic)
      StringFormat.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
      _TailleOctet = GraphicsControl.MeasureString("00 ", Me.Font, Me.Width, StringFormat)
      Dim SizeOffset As Integer
      If Not Multiline Then SizeOffset = 0 Else SizeOffset = SystemInformation.VerticalScrollBarWidth + 3
      If _OctetsParLigne Then
         SizeOffset = CInt(Math.Ceiling(_TailleOctet.Width * _OctetsParLigne + SizeOffset))
      Else
         SizeOffset = CInt(Math.Ceiling(_TailleOctet.Width * _TotalOctets + SizeOffset))
      End If
      Me.MinimumSize = New Size(SizeOffset, 0)
      GraphicsControl.Dispose()
      StringFormat.Dispose()
   End Sub
   ''' <summary>
   ''' Wraps _Index around, so -1 becomes the last byte and a value past the end becomes 0. It
   ''' reloads _Nombre from the selected byte and selects its two digits. Each earlier line break
   ''' adds one character, because vbNewLine replaced a single space; with 2 bytes per line, index 3
   ''' starts at 9 + 1 = 10.
   ''' </summary>
   Private Sub SelectionnerChamps()
      If _TotalOctets Then
         If _Index < 0 Then
            _Index = _Valeur.Length - 1
         ElseIf _Index > _Valeur.Length - 1 Then
            _Index = 0
         End If
         _Nombre = _Valeur(_Index)
         If _OctetsParLigne Then
            Me.Select(_Index * 3 + CInt(Math.Floor(_Index \ _OctetsParLigne)), 2)
         Else
            Me.Select(_Index * 3, 2)
         End If
      Else
         Me.Select(0, 0)
      End If
   End Sub
#End Region

#Region "Surcharge des fonctions"
   ''' <summary>
   ''' Gaining focus starts fresh digit entry on the selected byte.
   ''' </summary>
   Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
      _ResetNombreSaisie = True
      SelectionnerChamps()
      API.HideCaret(Handle)
      MyBase.OnGotFocus(e)
   End Sub
   ''' <summary>
   ''' While a button is held, reselecting on every move keeps a drag from widening the selection.
   ''' </summary>
   Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      If MouseButtons Then
         SelectionnerChamps()
         API.HideCaret(Handle)
      End If
      MyBase.OnMouseMove(e)
   End Sub
   Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      If Not _LectureSeule AndAlso _TotalOctets Then
         Dim TmpIndex As Integer = _Index
         Dim X As Integer = CInt(Math.Floor(e.X / _TailleOctet.Width))
         Dim Y = GetLineFromCharIndex(GetCharIndexFromPosition(e.Location))
         _Index = X + Y * _OctetsParLigne
         SelectionnerChamps()
         ' Clicking the byte that is already selected carries on the current digit entry.
         If TmpIndex <> _Index Then _ResetNombreSaisie = True
      End If
      API.HideCaret(Handle)
      MyBase.OnMouseDown(e)
   End Sub
   Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
      SelectionnerChamps()
      API.HideCaret(Handle)
      MyBase.OnMouseUp(mevent)
   End Sub
   Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
      If e.Control Then
         ' With no bytes there is nothing to copy: SetText refuses an empty string.
         If e.KeyCode = Keys.C AndAlso Text <> "" Then
            Clipboard.SetText(Text, TextDataFormat.Text)
         ElseIf e.KeyCode = Keys.V AndAlso Not _LectureSeule AndAlso Clipboard.ContainsText(TextDataFormat.Text) Then
            ' Line breaks, as a copy with OctetsParLigne holds them, separate bytes like spaces.
            Dim Txt As String = Clipboard.GetText(TextDataFormat.Text).Replace(vbNewLine, " ")
            ' A paste is applied only when it has the same number of tokens as the current byte
            ' count; it goes through the parsing Text setter, which also resets the selection to
            ' the first byte.
            If _Valeur IsNot Nothing AndAlso Txt.Split(New Char() {"-"c, " "c}).Length = _Valeur.Length Then
               Text = Txt
            End If
         End If
         ' Copy and paste act on the whole text here, so these keys go no further.
         If e.KeyCode = Keys.C OrElse e.KeyCode = Keys.V Then
            e.Handled = True
            e.SuppressKeyPress = True
            Return
         End If
      End If
      If Not _LectureSeule Then
         If _TotalOctets Then
            ' Hex digit keys pass on to OnKeyPress; AndAlso binds tighter than OrElse, so each
            ' range is tested as a pair.
            If e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9 OrElse e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9 OrElse e.KeyCode >= Keys.A AndAlso e.KeyCode <= Keys.F Then
               e.Handled = False
            Else
               If e.KeyCode = Keys.Up Then
                  ' Up and Down move by a whole line only when there is more than one line's worth
                  ' of bytes; a result past either end wraps in SelectionnerChamps.
                  If _TotalOctets > _OctetsParLigne Then
                     _Index -= _OctetsParLigne
                     SelectionnerChamps()
                     _ResetNombreSaisie = True
                  End If
               ElseIf e.KeyCode = Keys.Down Then
                  If _TotalOctets > _OctetsParLigne Then
                     _Index += _OctetsParLigne
                     SelectionnerChamps()
                     _ResetNombreSaisie = True
                  End If
               ElseIf e.KeyCode = Keys.Delete Then
                  _Nombre = 0
                  CalculerValeur()
               ElseIf e.KeyCode = Keys.Back Then
                  _Nombre = 0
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
               ' Every other key is suppressed, so the text can never be edited directly.
               e.Handled = True
               e.SuppressKeyPress = True
            End If
         Else
            e.Handled = True
            e.SuppressKeyPress = True
         End If
      Else
         ' Read-only: every key is swallowed too.
         e.Handled = True
         e.SuppressKeyPress = True
      End If
      MyBase.OnKeyDown(e)
   End Sub
   ''' <summary>
   ''' Uppercases the character and accepts it only if it parses as a single hex digit. After a
   ''' reset the digit becomes the whole value; otherwise the low nibble is shifted up and the new
   ''' digit is added: A then 5 gives &amp;HA5, and a further 3 gives &amp;H53. The selection does
   ''' not advance by itself.
   ''' </summary>
   Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
      If Not _LectureSeule Then
         e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
         Dim Nombre As Integer
         If Integer.TryParse(e.KeyChar, Globalization.NumberStyles.HexNumber, CultureInfo.InvariantCulture, Nombre) Then
            If _ResetNombreSaisie Then
               _Nombre = Nombre
            Else
               _Nombre = (_Nombre And &HF) << 4 Or Nombre
            End If
            _ResetNombreSaisie = False
            CalculerValeur()
         End If
      End If
      ' Always marked as handled, so the base TextBox never inserts the typed character.
      e.Handled = True
      MyBase.OnKeyPress(e)
   End Sub
#End Region

End Class
