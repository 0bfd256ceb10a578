Imports System.Drawing
Imports System.Drawing.Text

Imports Syvivex.MyFunctions

''' <summary>
''' Spin box editing a TimeSpan through the editable fields of Format. Each FormatChamps keeps its
''' own number and range. The value is always rebuilt from all fields, so they must be reloaded
''' whenever _Valeur is set from outside.
''' </summary>
Public Class TimeSpanControl
	Inherits DomainUpDown

#Region " Events "

	'Evènement lorsque la valeur du contrôle change
	Public Event ValueChanged(sender As Object, e As EventArgs)

#End Region

#Region " Champs "

	Private _Format As String		  'Format de saisie
	Private _FormatChamps As New List(Of FormatChamps)	'Tableau contenant la configuration de chaque champs éditable
	Private _Index As Integer			'Index du champs en cours d'édition
	Private _Valeur As TimeSpan			'La valeur
	Private _LargeurCaracteres As Single()		'Tableau contenant la largeur (en pixels) de chaque caractère du contrôle

	Private _ResetNombreSaisie As Boolean			'=True: un clique a eu lieu => Réinitialiser le Nombre lors de la 1ère saisie
	Private _LectureSeule As Boolean				'Valeur de la propriété ReadOnly

#End Region

#Region " Propriétés de classe "

	'Traduit la propriété
	Public Shadows Property DoubleBuffered() As Boolean
		Get
			Return MyBase.DoubleBuffered
		End Get
		Set(value As Boolean)
			MyBase.DoubleBuffered = value
		End Set
	End Property

	'Cache la propriété InterceptArrowKeys
	<ComponentModel.Browsable(False)> _
	Public Shadows Property InterceptArrowKeys() As Boolean
		Get
			Return MyBase.InterceptArrowKeys
		End Get
		Set(value As Boolean)
		End Set
	End Property

	'Cache la propriété Items
	<ComponentModel.Browsable(False)> _
	Public Shadows Property Items() As DomainUpDown.DomainUpDownItemCollection
		Get
			Return MyBase.Items
		End Get
		Set(value As DomainUpDown.DomainUpDownItemCollection)
		End Set
	End Property

	'Cache la propriété Text
	<ComponentModel.Browsable(False)> _
	Public Overrides Property Text() As String
		Get
			Return MyBase.Text
		End Get
		Set(value As String)
		End Set
	End Property

	'Obtient ou fixe la valeur de la propriété Format et valide la modification de Format
	Public Property Format() As String
		Get
			Return _Format
		End Get
		Set(value As String)
			' The order matters: fields are parsed from the format, filled from the current value,
			' then the text is drawn and a field selected. A changed format may leave _Index out
			' of range until SelectionnerChamps wraps it.
			_Format = value
			InitialiserFormatChamps()
			CalculerFormatChamps()
			AfficherTexte()
			SelectionnerChamps()
		End Set
	End Property

	Public Shadows Property [ReadOnly]() As Boolean
		Get
			Return _LectureSeule
		End Get
		Set(value As Boolean)
			MyBase.ReadOnly = False		'On désactive la lecture seule car c'est 'juste' la zone de saisie dans la base qui est visée et non le contrôle
			_LectureSeule = value
		End Set
	End Property

	'Obtient ou fixe la valeur du contrôle
	<ComponentModel.Browsable(False), _
	 ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property Value() As TimeSpan
		Get
			Return _Valeur
		End Get
		Set(value As TimeSpan)
			If (value < TimeSpan.Zero) Then		'Empêche l'affectation <0 dans la propriété Value par programmation
				_Valeur = TimeSpan.Zero
			Else
				_Valeur = value
			End If
			' Without this, the next edit would rebuild the value from the field numbers of the
			' previous value.
			CalculerFormatChamps()	'Re-déterminer l'affichage de chaque champs en premier lieu
			AfficherTexte()			'Affiche le texte dans la zone de saisie
			SelectionnerChamps()	'Sélectionne les champs éditable dans la zone de saisie
		End Set
	End Property

#End Region

#Region " Constructeur "

	Public Sub New()

		'Réglage par défaut de la classe de base
		MyBase.DoubleBuffered = False			'Il faut plequer l'affichage du contrôle
		MyBase.InterceptArrowKeys = False		'Plus besoin d'intercepter les clavier nativement car l'évènement KeyDown est appelé
		Controls.Item(1).Cursor = Cursors.Default	'La vue en curseur de type IBeam pose quelques difficultés à calculer la position du pointeur de la souris sur les caractères

		_Valeur = TimeSpan.Zero
		_Index = 0			'Index du champs à saisir
		_ResetNombreSaisie = False	'Réinit le nombre saisie pour la prochaîne saisie
		_LectureSeule = False		'Mode saisie par défaut

		' Set last, because the setter reads _Valeur and _Index. The default gives four fields: h
		' at 0 and m at 5 (2 characters each), s at 10 (2 characters) and f at 15 (3 characters).
		Format = "hh : mm : ss . fff"

		AddHandler Controls.Item(1).MouseMove, AddressOf ZoneSaisie_MouseMove		'Car le DomainUpDown (Controls.Item(1)) catch les messages et les envoie au parent et non au contrôle (sender)

	End Sub

#End Region

#Region "Méthodes privées"

	'Initialise le tableau avec les parties du format qui sont éditables
	Private Sub InitialiserFormatChamps()

		Dim DebutChamps As Integer = -1
		Dim I As Integer
		Dim FormatC As Char			'Format courant
		Dim EstChamps As Boolean
		Dim TailleChamps As Integer = 0
		'Réinitialise le tableau
		_FormatChamps.Clear()
		' A field is a run of h, m, s or f characters. Its type is the first letter and its length
		' the run length, so "hm" makes one two-character h field. Any other unescaped character
		' ends the run, and a run reaching the end of the format is closed at the last character.
		For I = 0 To _Format.Length - 1
			EstChamps = False			'Réinit de la validation en tant que champs éditable
			' A character preceded by a backslash neither starts, extends nor ends a field.
			If (I = 0 OrElse _Format(I - 1) <> "\"c) Then						'Est-ce un caractère échappé
				If (_Format(I) = "h"c OrElse _Format(I) = "m"c OrElse _Format(I) = "s"c OrElse _Format(I) = "f"c) Then
					TailleChamps += 1									'Mise à jour de la longeur du champs
					If (DebutChamps = -1) Then
						FormatC = _Format(I)	'Fixe la nature du champs courant
						DebutChamps = I			'Fixe la position du début du champs
					End If
				Else
					EstChamps = True			'Valide la saisie
				End If
			End If
			'Ajoute le conposant à la liste si un champ ou le dernier caractère est atteint
			If (EstChamps OrElse I = _Format.Length - 1) Then
				If (DebutChamps <> -1) Then _FormatChamps.Add(New FormatChamps(FormatC, DebutChamps, TailleChamps))
				'Réinit des paramètres
				DebutChamps = -1
				TailleChamps = 0
			End If
		Next

	End Sub

	'Calculer la valeur des Nombres
	Private Sub CalculerFormatChamps()

		Dim I As Integer

		For I = 0 To _FormatChamps.Count - 1

			If (_FormatChamps(I).Format = "h"c) Then
				'Hour
				_FormatChamps(I).Nombre = Math.Floor(_Valeur.TotalHours)
				_FormatChamps(I).NombreMin = 0
				' 999 \ 10^(3-Taille) gives 9, 99 or 999 for a field of 1, 2 or 3 characters.
				_FormatChamps(I).NombreMax = 999 \ CInt(10 ^ (3 - _FormatChamps(I).Taille))		'Trick pour donner la valeur max du nombre
			ElseIf (_FormatChamps(I).Format = "m"c) Then
				'Minute
				If (I <> 0) Then
					_FormatChamps(I).Nombre = Math.Floor(_Valeur.Minutes)
					_FormatChamps(I).NombreMin = 0
					_FormatChamps(I).NombreMax = 59
				Else
					_FormatChamps(I).Nombre = Math.Floor(_Valeur.TotalMinutes)
					_FormatChamps(I).NombreMin = 0
					_FormatChamps(I).NombreMax = 99
				End If
			ElseIf (_FormatChamps(I).Format = "s"c) Then
				'Second
				If (I <> 0) Then
					_FormatChamps(I).Nombre = Math.Floor(_Valeur.Seconds)
					_FormatChamps(I).NombreMin = 0
					_FormatChamps(I).NombreMax = 59
				Else
					_FormatChamps(I).Nombre = Math.Floor(_Valeur.TotalSeconds)
					_FormatChamps(I).NombreMin = 0
					_FormatChamps(I).NombreMax = 99
				End If
			ElseIf (_FormatChamps(I).Format = "f"c) Then
				'Fraction de seconde
				_FormatChamps(I).Nombre = (_Valeur.Ticks Mod 10000000) \ CInt(10 ^ (7 - _FormatChamps(I).Taille))
				_FormatChamps(I).NombreMin = 0
				' The fraction is the ticks inside the current second (10,000,000 per second)
				' scaled to Taille digits. For example, 1,234,567 ticks give 123 for three digits.
				' The maximum is 999 for three digits and 99 for two.
				_FormatChamps(I).NombreMax = 9999 \ CInt(10 ^ (4 - _FormatChamps(I).Taille))
			End If

		Next

	End Sub

	'Calculer la valeur des Nombres
	Private Sub CalculerValeur()

		Dim I As Integer
		Dim NbTicks As Integer

		' TimeSpan is a value type, so this is a real copy of the old value for the comparison at
		' the end.
		Dim TempValeur As TimeSpan = _Valeur		'Réinitialise la valeur temporaire
		' The value is rebuilt from zero, field by field, from every field number.
		_Valeur = TimeSpan.Zero

		For I = 0 To _FormatChamps.Count - 1

			'Recycle le nombre
			If (_FormatChamps(I).Nombre < _FormatChamps(I).NombreMin) Then
				' Out-of-range numbers wrap without carrying. For example, minutes at 60 become 0
				' and leave the hours unchanged, and 0 minus one becomes 59.
				_FormatChamps(I).Nombre = _FormatChamps(I).NombreMax
			ElseIf (_FormatChamps(I).Nombre > _FormatChamps(I).NombreMax) Then
				_FormatChamps(I).Nombre = _FormatChamps(I).NombreMin
			End If
			If (_FormatChamps(I).Format = "h"c) Then
				' Each field adds the difference between its number and the component already
				' present, so that component ends equal to the field. For example, h=1 and m=30
				' give 1:30:00.
				_Valeur = _Valeur.Add(TimeSpan.FromHours(_FormatChamps(I).Nombre - _Valeur.Hours))
			ElseIf (_FormatChamps(I).Format = "m"c) Then
				_Valeur = _Valeur.Add(TimeSpan.FromMinutes(_FormatChamps(I).Nombre - _Valeur.Minutes))
			ElseIf (_FormatChamps(I).Format = "s"c) Then
				_Valeur = _Valeur.Add(TimeSpan.FromSeconds(_FormatChamps(I).Nombre - _Valeur.Seconds))
			ElseIf (_FormatChamps(I).Format = "f"c) Then
				' Converts the field number back to ticks. For example, 123 with three digits
				' gives 1,230,000 ticks, which is 0.123 s.
				NbTicks = _FormatChamps(I).Nombre * 10 ^ (7 - _FormatChamps(I).Taille)
				_Valeur = _Valeur.Add(TimeSpan.FromTicks(NbTicks - _Valeur.Ticks Mod 10000000))
			End If

		Next

		AfficherTexte()			'Affiche le texte dans la zone de saisie
		SelectionnerChamps()	'Sélectionne les champs éditable dans la zone de saisie

		'Déclenche l'événement ValueChanged s'il y a eu un changement
		If (_Valeur <> TempValeur) Then RaiseEvent ValueChanged(Me, New EventArgs())

	End Sub

	'Affiche le texte du contrôle
	Private Sub AfficherTexte()

		MyBase.Text = MyFunctions.Conversion.TimeSpanVersString(_Valeur, _Format)
		MesurerLargeurCaracteres()

	End Sub

	'Mesure la largeur des caractère pour l'utilisation de la méthode private MouseMove
	Private Sub MesurerLargeurCaracteres()

		'Déclaration des variables
		Dim Indice As Integer
		Dim Grf As Graphics
		Dim Mode As StringFormat

		ReDim _LargeurCaracteres(MyBase.Text.Length - 1)	'Prépare le tableau de stockage des largeurs

		Grf = CreateGraphics()			'Crée un objet graphique avec un 'entourage' = HWND = Me
		Grf.TextRenderingHint = TextRenderingHint.AntiAlias

		Mode = New StringFormat(StringFormat.GenericTypographic)
		Mode.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

		For Indice = 0 To _LargeurCaracteres.Length - 1
			_LargeurCaracteres(Indice) = Grf.MeasureString(MyBase.Text.Substring(0, Indice + 1), Font, Width, Mode).Width
		Next

		Grf.Dispose()
		Mode.Dispose()

	End Sub

	'Sélectionne les champs à éditer
	Private Sub SelectionnerChamps()

		If Not (_LectureSeule) Then

			If (_Index < 0) Then
				' The index wraps over however many fields the format has. With no field nothing
				' is selected.
				_Index = _FormatChamps.Count - 1
			ElseIf (_Index > _FormatChamps.Count - 1) Then
				_Index = 0
			End If

			If (_FormatChamps.Count <> 0) Then
				' IndexDebut is a position in the format string, so this relies on the displayed
				' text keeping each field at its format position and width.
				Me.Select(_FormatChamps(_Index).IndexDebut, _FormatChamps(_Index).Taille)	'Met à jour la sélection
			End If

		Else
			Me.Select(0, 0)	'Si le contrôle est en ReadOnly, supprime la sélection dans la zone de saisie
		End If

	End Sub

#End Region

#Region " Méthodes surchargées (Override) "

	Protected Overrides Sub OnGotFocus(e As EventArgs)
		_ResetNombreSaisie = True	'Réinitialise le nombre saisie car le focus doit être obtenu par saisie à la souris

		API.HideCaret(Controls(1).Handle)	'Vire la caret suplémentaire qui pose problème
		MyBase.OnGotFocus(e)
	End Sub

	Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)

		If Not (_LectureSeule) Then

			'Modifie la valeur du champs en fonction de l'état du bouton de la souris.
			If (e.Delta > 0) Then
				_FormatChamps(_Index).Nombre += 1
			Else
				_FormatChamps(_Index).Nombre -= 1
			End If

			'Mise à jour de la valeur par le Nombre
			CalculerValeur()

		End If

		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
		' No MyBase call: the base would step the field again through UpButton and DownButton.

	End Sub

	''' <summary>
	''' Mouse moves over the child at index 1 arrive here, not in OnMouseMove. While a button is
	''' held, re-selecting keeps a drag from selecting across fields.
	''' </summary>
	Private Sub ZoneSaisie_MouseMove(sender As Object, e As MouseEventArgs)

		'Sélection du champ où se trouve la caret
		If (Not (MouseButtons = MouseButtons.None)) Then		        'Lorsqu'un bouton est appuyé sur la souris, => Sélection
			SelectionnerChamps()
			API.HideCaret(Controls(1).Handle)	'Vire la caret suplémentaire qui pose problème
		End If

	End Sub

	Protected Overrides Sub OnMouseMove(e As MouseEventArgs)

		'Sélection du champ où se trouve la caret
		If (Not (MouseButtons = MouseButtons.None)) Then		        'Lorsqu'un bouton est appuyé sur la souris, => Sélection
			SelectionnerChamps()
			API.HideCaret(Controls(1).Handle)	'Vire la caret suplémentaire qui pose problème
		End If

		MyBase.OnMouseMove(e)

	End Sub

	Protected Overrides Sub OnMouseDown(e As MouseEventArgs)

		If Not (_LectureSeule) Then

			Dim IndiceCar As Integer = 0	'Designe le caratère à qui l'on a cliqué
			Dim IndiceMemoire As Integer = _Index

			'Détermine le caractère où l'on a cliqué
			While (IndiceCar < _LargeurCaracteres.Length AndAlso e.X > _LargeurCaracteres(IndiceCar))
				IndiceCar += 1
			End While
			'Détermine le Nombre auquel appartient le caractère cliqué
			Dim Indice As Integer = 0
			' Field i owns characters up to IndexDebut+Taille, its digits and the one after them.
			' With the default format, a click on character 3 (the colon) selects the minutes
			' field.
			While Indice < _FormatChamps.Count AndAlso IndiceCar > _FormatChamps(Indice).IndexDebut + _FormatChamps(Indice).Taille
				Indice += 1
			End While
			'Affecte l'Index sur le Nombre cliqué
			_Index = Indice

			'Réinitialise le nombre saisie si le Nombre sélectionné change
			If (IndiceMemoire <> _Index) Then _ResetNombreSaisie = True

			'Sélectionne le Nombre précédemmenet cliqué
			SelectionnerChamps()

		End If

		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
		MyBase.OnMouseDown(e)

	End Sub

	Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
		' Re-applies the whole-field selection whatever the mouse left selected in the text.
		SelectionnerChamps()
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
		MyBase.OnMouseUp(mevent)
	End Sub

	Protected Overrides Sub OnKeyDown(e As KeyEventArgs)

		If Not (_LectureSeule) Then

			If ((e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9)) Then
				e.Handled = False	'Aux chiffres, l'appel à la méthode OnKeyPress est réalisée car la propriété Handled = False
			Else

				If (e.KeyCode = Keys.Up) Then
					_FormatChamps(_Index).Nombre += 1					'Aux flèches (haute, basse), on joue sur une valeur absolue
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Down) Then
					_FormatChamps(_Index).Nombre -= 1
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Delete) Then
					_FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Back) Then
					_FormatChamps(_Index).Nombre = _FormatChamps(_Index).NombreMin
					CalculerValeur()
					' Back resets the field to its minimum, then moves left. The reset flag makes
					' the next digit start a new number.
					_Index -= 1						'Par retour arrière, on recule le champs courant à éditer
					SelectionnerChamps()
					_ResetNombreSaisie = True
				ElseIf (e.KeyCode = Keys.Left) Then
					_Index -= 1						'Aux flèches (gauche, droite), recule ou avance le champs courant à éditer
					SelectionnerChamps()
					_ResetNombreSaisie = True
				ElseIf (e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Space) Then
					_Index += 1
					SelectionnerChamps()
					_ResetNombreSaisie = True
				End If

				' Every other key is consumed here so the base edit box never changes the text
				' itself.
				e.Handled = True	'Empêche tous autres traitements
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

		If Not (_LectureSeule) Then

			'Traite 'en direct' la valeur du Nombre à la pression des touches du clavier
			Dim NombreTouche As Integer
			' Digits shift in from the right within Taille characters. For example, in a two-digit
			' minutes field, 4 then 7 gives 47, while 6 then 8 gives 68, over 59, so the field
			' restarts at 8. A one-digit field keeps only the last digit typed.
			If Integer.TryParse(e.KeyChar, NombreTouche) Then

				'Le nombre courant est modifié en prenant en compte la transformation 'vers la gauche' + le nombre tapé.
				With _FormatChamps(_Index)

					.Nombre = (.Nombre Mod CInt(10 ^ (.Taille - 1))) * 10 + NombreTouche
					'Détection du dépassement du nombre par la saisie => réinitialisation si nécessaire
					If (_ResetNombreSaisie OrElse .Nombre > .NombreMax) Then .Nombre = NombreTouche

					_ResetNombreSaisie = False

				End With

				CalculerValeur()

			End If

		End If
		e.Handled = True

		MyBase.OnKeyPress(e)

	End Sub

	'Gère 'le click' sur les flèches haute et basse des Nombres
	Public Overrides Sub UpButton()
		If Not (_LectureSeule) Then
			_FormatChamps(_Index).Nombre += 1
			CalculerValeur()
		End If
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
	End Sub

	Public Overrides Sub DownButton()
		If Not (_LectureSeule) Then
			_FormatChamps(_Index).Nombre -= 1
			CalculerValeur()
		End If
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
	End Sub

#End Region

#Region " Classes privées "

	''' <summary>
	''' An editable field of the format: its type letter, its start and length in the format string,
	''' and its current number with the range used for wrapping.
	''' </summary>
	Private Class FormatChamps

		'Définition des champs de la class
		Public Format As Char			'Format
		Public IndexDebut As Integer	'Index de début du champs dans le format
		Public Taille As Integer		'Longueur du format éditable
		Public Nombre As Integer		'Nombre
		Public NombreMin As Integer		'NombreMin
		Public NombreMax As Integer		'NombreMax

		Public Sub New(Format As Char, IndexDebut As Integer, Taille As Integer)
			Me.Format = Format
			Me.IndexDebut = IndexDebut
			Me.Taille = Taille
			Me.Nombre = 0
			Me.NombreMin = 0
			Me.NombreMax = 0
		End Sub

	End Class

#End Region

End Class
