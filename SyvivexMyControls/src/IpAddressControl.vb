Imports System.Net
Imports System.Drawing
Imports System.Drawing.Text

Imports Syvivex.MyFunctions

''' <summary>
''' Spin box editing an IPv4 address as four byte fields shown as "ddd . ddd . ddd . ddd". _Index
''' picks the field and _Nombre holds its number while editing. Every change is written back to
''' _Valeur and redisplayed.
''' </summary>
Public Class IpAddressControl
	Inherits DomainUpDown

#Region " Events "

	'Evènement lorsque la valeur du contrôle change
	Public Event ValueChanged(sender As Object, e As EventArgs)

#End Region

#Region " Champs "

	Private _Valeur As Byte()		'La valeur
	Private _Index As Integer		'Index du champs en cours d'édition
	Private _Nombre As Integer		'Nombre saisie

	Private _LargeurCaracteres As Single()		'Tableau contenant la largeur (en pixels) de chaque caractère du contrôle

	Private _ResetNombreSaisie As Boolean		'=True: un clique a eu lieu => Réinitialiser le Nombre lors de la 1ère saisie
	Private _LectureSeule As Boolean			'Valeur de la propriété ReadOnly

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

	'Fixe InterceptArrowKeys à False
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
			' Text is only written internally through MyBase.Text. The setter discards outside
			' assignments, so the display always follows _Valeur.
			Return MyBase.Text
		End Get
		Set(value As String)
		End Set
	End Property

	''' <summary>
	''' Only this flag gates editing. The selection is cleared at the next SelectionnerChamps call,
	''' not when the flag is set.
	''' </summary>
	Public Shadows Property [ReadOnly]() As Boolean
		Get
			Return _LectureSeule
		End Get
		Set(value As Boolean)
			MyBase.ReadOnly = False		'On désactive la lecture seule car c'est 'juste' la zone de saisie dans la base qui est visée et non le contrôle
			_LectureSeule = value
		End Set
	End Property

	'Obtient ou fixe l'adresse Ip du contrôle
	<ComponentModel.Browsable(False), _
	ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
	Public Property Value() As IPAddress
		Get
			Return New IPAddress(_Valeur)
		End Get
		Set(value As IPAddress)
			' Only bytes 0 to 3 are displayed and edited, so the value is expected to be IPv4.
			_Valeur = value.GetAddressBytes		'On stocke l'adresse dans les champs
			' Text comes before selection because the selection indexes into the new text.
			AfficherTexte()				'Affiche le texte dans la zone de saisie
			SelectionnerChamps()		'Sélectionne les champs éditable dans la zone de saisie
		End Set
	End Property

#End Region

#Region " Constructeur "

	Public Sub New()

		_Valeur = {0, 0, 0, 0}

		'Réglage par défaut de la classe de base
		MyBase.DoubleBuffered = False			'Il faut plequer l'affichage du contrôle
		MyBase.InterceptArrowKeys = False		'Plus besoin d'intercepter les clavier nativement car l'évènement KeyDown est appelé
		Controls.Item(1).Cursor = Cursors.Default	'La vue en curseur de type IBeam pose quelques difficultés à calculer la position du pointeur de la souris sur les caractères

		_Index = 0					'Index sur les 4 champs à saisir
		_Nombre = 0					'Valeur du nombre saisie à l'index indiqué
		_ResetNombreSaisie = False	'Réinit le nombre saisie pour la prochaîne saisie

		AfficherTexte()		'Affiche le texte du contrôle

		_LectureSeule = False		'Mode saisie par défaut

		AddHandler Controls.Item(1).MouseMove, AddressOf ZoneSaisie_MouseMove		'Car le DomainUpDown (Controls.Item(1)) catch les messages et les envoie au parent et non au contrôle (sender)

	End Sub

#End Region

#Region " Méthodes privées "

	'Calculer la valeur des Nombres
	Private Sub CalculerValeur()

		Dim TempValeur As Byte() = _Valeur.Clone		'Copie de la valeur avant modification

		'Recycle le nombre
		If _Nombre < 0 Then
			' Wrap-around: 0 minus one gives 255 and 255 plus one gives 0, which keeps the byte
			' assignment below in range.
			_Nombre = 255
		ElseIf _Nombre > 255 Then
			_Nombre = 0
		End If

		'Mise à jour de la valeur par le Nombre
		_Valeur(_Index) = _Nombre			'La modification de Nombre  impact sur l'octet concerné

		AfficherTexte()			'Affiche le texte dans la zone de saisie
		SelectionnerChamps()	'Sélectionne les champs éditable dans la zone de saisie

		'Déclenche l'événement ValueChanged s'il y a eu un changement
		If (Not (_Valeur.SequenceEqual(TempValeur))) Then RaiseEvent ValueChanged(Me, New EventArgs())

	End Sub

	'Affiche le texte du contrôle
	Private Sub AfficherTexte()

		MyBase.Text = String.Format("{0:D3} . {1:D3} . {2:D3} . {3:D3}", _Valeur(0), _Valeur(1), _Valeur(2), _Valeur(3))
		MesurerLargeurCaracteres()

	End Sub

	'Mesure la largeur des caractère pour l'utilisation de la méthode private MouseMove
	Private Sub MesurerLargeurCaracteres()

		'Déclaration des variables
		Dim Indice As Integer
		Dim Grf As Graphics
		Dim Mode As StringFormat

		ReDim _LargeurCaracteres(MyBase.Text.Length - 1)	'Prépare le tableau de stockage des largeurs

		Grf = Me.CreateGraphics()			'Crée un objet graphique avec un 'entourage' = HWND = Me
		Grf.TextRenderingHint = TextRenderingHint.AntiAlias

		Mode = New StringFormat(StringFormat.GenericTypographic)
		' MeasureTrailingSpaces makes a prefix ending in a space wider than the one before it.
		' Without it the spaces around the dots would measure as zero width.
		Mode.FormatFlags = StringFormatFlags.MeasureTrailingSpaces

		For Indice = 0 To _LargeurCaracteres.Length - 1
			' Entry i is the width of the first i+1 characters, that is the right edge of
			' character i, which OnMouseDown compares with the click X.
			_LargeurCaracteres(Indice) = Grf.MeasureString(MyBase.Text.Substring(0, Indice + 1), Me.Font, Me.Width, Mode).Width
		Next

		Grf.Dispose()
		Mode.Dispose()

	End Sub

	'Sélectionne les champs à éditer
	Private Sub SelectionnerChamps()

		If Not (_LectureSeule) Then

			If (_Index < 0) Then
				' The index wraps, so Left on the first field goes to the last one and Right on
				' the last returns to the first.
				_Index = 3
			ElseIf (_Index > 3) Then
				_Index = 0
			End If

			' Reloads the stored byte of the selected field, so arrows and typing continue from
			' it.
			_Nombre = _Valeur(_Index)
			' Each field is three digits followed by " . ", so field i starts at character i*6.
			' For example, field 2 covers characters 12 to 14.
			Me.Select(_Index * 6, 3)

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
			'Modifie la valeur du Nombre en focntion de l'état du bouton de la souris.
			If e.Delta > 0 Then
				_Nombre += 1
			Else
				_Nombre -= 1
			End If
			'Mise à jour de la valeur par le Nombre
			CalculerValeur()
		End If
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
		' No MyBase call: the base would step the field again through UpButton and DownButton.
	End Sub

	''' <summary>
	''' Mouse moves over the child at index 1 arrive here, not in OnMouseMove. While a button is
	''' held, re-selecting the current field keeps a drag from selecting across fields.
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
			Dim IndexMemoire As Integer = _Index

			'Détermine le caractère où l'on a cliqué
			While (IndiceCar < _LargeurCaracteres.Length AndAlso e.X > _LargeurCaracteres(IndiceCar))
				' Stops at the first character whose right edge is at or past the click. A click
				' beyond the text gives the text length.
				IndiceCar += 1
			End While
			'Détermine le Nombre auquel appartient le caractère cliqué
			Dim Indice As Integer = 0
			' Field i owns characters up to i*6+3, its digits and the space after them. For
			' example, a click on character 4, the first dot, selects field 1.
			While Indice < 4 AndAlso IndiceCar > Indice * 6 + 3
				Indice += 1
			End While
			'Affecte l'Index sur le Nombre cliqué
			_Index = Indice

			'Réinitialise le nombre saisie si le Nombre sélectionné change
			If (IndexMemoire <> _Index) Then _ResetNombreSaisie = True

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
					_Nombre += 1					'Aux flèches (haute, basse), on joue sur une valeur absolue
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Down) Then
					_Nombre -= 1
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Delete) Then
					_Nombre = 0
					CalculerValeur()
				ElseIf (e.KeyCode = Keys.Back) Then
					_Nombre = 0
					CalculerValeur()
					' Back clears the field, then moves left. The reset flag makes the next digit
					' start a new number.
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
			' Digits shift in from the right, keeping the last two. For example, 25 then 5 gives
			' 255, while 255 then 6 gives 556, over 255, so the number restarts at 6. Other
			' characters fail the parse but are still swallowed by Handled below.
			If Integer.TryParse(e.KeyChar, NombreTouche) Then

				'Le nombre courant est modifié en prenant en compte la transformation 'vers la gauche' + le nombre tapé.
				_Nombre = (_Nombre Mod 100) * 10 + NombreTouche

				'Détection du dépassement du nombre par la saisie => réinitialisation si nécessaire
				If (_ResetNombreSaisie OrElse _Nombre > 255) Then _Nombre = NombreTouche

				_ResetNombreSaisie = False
				CalculerValeur()

			End If

		End If
		e.Handled = True

		MyBase.OnKeyPress(e)

	End Sub

	'Gère 'le click' sur les flèches haute et basse des Nombres
	Public Overrides Sub UpButton()
		If Not (_LectureSeule) Then
			_Nombre += 1
			CalculerValeur()
		End If
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
	End Sub

	Public Overrides Sub DownButton()
		If Not (_LectureSeule) Then
			_Nombre -= 1
			CalculerValeur()
		End If
		API.HideCaret(Controls(1).Handle)              'Vire la caret suplémentaire qui pose problème
	End Sub

#End Region

End Class
