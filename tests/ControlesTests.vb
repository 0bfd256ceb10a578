' Drives the SyvivexMyControls controls without a user: helpers call a control's protected
' handlers by name through Appeler (painting, key press, key down, mouse, WndProc) and hand back
' the event arguments, so a test reads Handled or SuppressKeyPress, or inspects pixels of a bitmap
' painted by the control itself. Controls that need a window go through SurFenetre, which hosts
' them on a shown form inside SurUi; others run inside SurUi alone. Private fields such as a
' context menu or an inner text box are read by name through Champ, and pixel checks compare with
' ToArgb so named and computed colours match.
Imports System.IO
Imports Syvivex.MyControls
Imports Xunit

''' <summary>
''' Les contrôles de SyvivexMyControls, sur le fil d'interface des tests.
''' </summary>
Public Class ControlesTests

    ''' <summary>
    ''' Peint le contrôle dans une image par ses propres OnPaintBackground et OnPaint, sur tout le
    ''' contrôle ou sur la zone donnée.
    ''' </summary>
    Private Shared Function Peindre(C As Control, Optional Zone As Rectangle = Nothing) As Bitmap
        Dim Image As New Bitmap(C.Width, C.Height)
        Using G As Graphics = Graphics.FromImage(Image)
            ' A default Rectangle is empty, so without a zone the clip rectangle is the whole
            ' control; a given zone only becomes the ClipRectangle of the arguments.
            Dim Args As New PaintEventArgs(G, If(Zone.IsEmpty, New Rectangle(0, 0, C.Width, C.Height), Zone))
            ' Background first, then foreground, the order a real paint follows, so the foreground
            ' lands over the background.
            Appeler(C, "OnPaintBackground", Args)
            Appeler(C, "OnPaint", Args)
        End Using
        Return Image
    End Function

    Private Shared Function Touche(C As Control, Caractere As Char) As KeyPressEventArgs
        Dim Args As New KeyPressEventArgs(Caractere)
        ' The arguments are returned so the caller can read Handled after the control's handler
        ' ran.
        Appeler(C, "OnKeyPress", Args)
        Return Args
    End Function

    Private Shared Function Clavier(C As Control, Code As Keys) As KeyEventArgs
        Dim Args As New KeyEventArgs(Code)
        ' Returned so the caller can read Handled or SuppressKeyPress.
        Appeler(C, "OnKeyDown", Args)
        Return Args
    End Function

    Private Shared Function Rouge(Taille As Integer) As Bitmap
        Dim Image As New Bitmap(Taille, Taille)
        Using G As Graphics = Graphics.FromImage(Image)
            ' A solid red square, used wherever a test looks for Color.Red in an image the control
            ' draws.
            G.Clear(Color.Red)
        End Using
        Return Image
    End Function

    Private Shared Sub SurFenetre(Controle As Control, Action As Action)
        SurUi(Sub()
                  Using F As New Form
                      F.Controls.Add(Controle)
                      ' Showing the form creates the handles; DoEvents lets pending messages run
                      ' before the action, and the Using disposes the form along with the hosted
                      ' control.
                      F.Show()
                      Application.DoEvents()
                      Action()
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub Button_PeintSelectionOuCouleursEtArrondit()
        SurUi(Sub()
                  Using B As New Syvivex.MyControls.Button With {.Size = New Size(80, 30), .Couleur1 = Color.Blue, .Couleur2 = Color.Blue, .CouleurSelection1 = Color.Red, .CouleurSelection2 = Color.Red}
                      ' With both colours blue, the centre is plain blue; pixel (0,0) is expected
                      ' transparent because of the rounded corner.
                      Assert.Equal(Color.Blue.ToArgb, Peindre(B).GetPixel(40, 15).ToArgb)
                      Assert.Equal(0, Peindre(B).GetPixel(0, 0).A)
                      B.Selection = True
                      ' Selection switches the fill to the selection colours, red here.
                      Assert.Equal(Color.Red.ToArgb, Peindre(B).GetPixel(40, 15).ToArgb)
                      B.Arrondi = Syvivex.MyControls.Button.EnumArrondi.Aucun
                      ' Without rounding the corner area is painted, so pixel (1,1) is fully
                      ' opaque.
                      Assert.Equal(255, Peindre(B).GetPixel(1, 1).A)
                      ' Sans TextAlign donné, le texte est centré comme MiddleCenter l'annonce.
                      B.Text = "X"
                      Dim Image = Peindre(B)
                      ' Collects dark pixels over x 2 to 77 and y 2 to 27, away from the border;
                      ' ink starting beyond x 20 and y 5 shows the "X" is not drawn at the
                      ' top-left.
                      Dim Encre = Enumerable.Range(2, 76).SelectMany(Function(X) Enumerable.Range(2, 26).Where(Function(Y) Image.GetPixel(X, Y).R < 100).Select(Function(Y) New Point(X, Y))).ToArray
                      Assert.True(Encre.Min(Function(P) P.X) > 20 AndAlso Encre.Min(Function(P) P.Y) > 5)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub ButtonTemplate_ListeLesModelesDuRepertoire()
        Dim Repertoire = NouveauRepertoire()
        ' Files are written in the order b, A, c; the menu is expected to list their names without
        ' extension, sorted A, b, c.
        For Each Nom In {"b", "A", "c"}
            File.WriteAllText(Path.Combine(Repertoire, Nom & ".xml"), "")
        Next
        Dim Bouton As New ButtonTemplate
        SurFenetre(Bouton, Sub()
                               Bouton.RepertoireModele = Repertoire
                               Dim Menu = CType(Champ(Bouton, "cmsFichierModele"), ContextMenuStrip)
                               Assert.Equal({"A", "b", "c"}, Menu.Items.Cast(Of ToolStripItem).Take(3).Select(Function(I) I.Text).ToArray)
                               ' Le séparateur et « nouveau modèle » restent en fin de menu.
                               Assert.Equal(5, Menu.Items.Count)
                               File.Delete(Path.Combine(Repertoire, "A.xml"))
                               ' Pointing to a folder that does not exist empties the template
                               ' list, leaving only the two fixed entries.
                               Bouton.RepertoireModele = Path.Combine(Repertoire, "absent")
                               Assert.Equal(2, Menu.Items.Count)
                           End Sub)
    End Sub

    <Fact>
    Public Sub ByteTextBox_TexteDonneValeurEtSaisieHexadecimale()
        Dim Boite As New ByteTextBox
        SurFenetre(Boite, Sub()
                              ' Dash and space both separate bytes and "1" is read as 01; the text
                              ' is then rewritten as "0A FF 01".
                              Boite.Text = "0A-FF 1"
                              Assert.Equal(New Byte() {&HA, &HFF, &H1}, Boite.Value)
                              Assert.Equal("0A FF 01", Boite.Text)

                              Boite.Value = New Byte() {0, 0, 0, 0}
                              For Each C In "a37"
                                  ' Each hex digit comes back Handled, so the control writes the
                                  ' value itself: a, 3, 7 leave 37 in the first byte, and after
                                  ' Right, f gives 0F in the second.
                                  Assert.True(Touche(Boite, C).Handled)
                              Next
                              Clavier(Boite, Keys.Right)
                              Touche(Boite, "f"c)
                              Assert.Equal(New Byte() {&H37, &HF, 0, 0}, Boite.Value)
                              ' Back clears the second byte to 0.
                              Clavier(Boite, Keys.Back)
                              Assert.Equal(New Byte() {&H37, 0, 0, 0}, Boite.Value)

                              ' Copier et coller portent sur tout le texte, une seule fois.
                              Clavier(Boite, Keys.Control Or Keys.C)
                              Assert.Equal("37 00 00 00", Clipboard.GetText)
                              Clipboard.SetText("AA BB CC DD")
                              ' Pasting replaces the whole text with the clipboard content.
                              Clavier(Boite, Keys.Control Or Keys.V)
                              Assert.Equal("AA BB CC DD", Boite.Text)
                              Boite.Text = "37 00 00 00"

                              Boite.OctetsParLigne = 2
                              ' Four bytes at two per line give two lines joined by vbNewLine;
                              ' further down, 16 bytes give 8 lines.
                              Assert.Equal("37 00" & vbNewLine & "00 00", Boite.Text)
                              Boite.ReadOnly = True
                              ' Read-only: a digit is stopped at KeyDown and at KeyPress, and the
                              ' value is unchanged.
                              Assert.True(Clavier(Boite, Keys.D1).SuppressKeyPress AndAlso Touche(Boite, "1"c).Handled)
                              Assert.Equal(New Byte() {&H37, 0, 0, 0}, Boite.Value)
                              Boite.Value = New Byte(15) {}
                              Assert.Equal(8, Boite.Lines.Length)
                              ' Sans octet, Ctrl+C ne copie rien.
                              Boite.Value = Nothing
                              ' With no bytes, Ctrl+C is still marked Handled.
                              Assert.True(Clavier(Boite, Keys.Control Or Keys.C).Handled)
                          End Sub)
    End Sub

    <Fact>
    Public Sub ColorComboBox_CouleurSuitLElementChoisi()
        SurUi(Sub()
                  Using F As New Form, Liste As New ColorComboBox
                      F.Controls.Add(Liste)
                      F.Show()
                      Liste.CouleursAfficher = ColorComboBox.EnumCouleursCharger.Couleurs16
                      ' Choosing the palette reloads the items: 16 entries for Couleurs16.
                      Assert.Equal(16, Liste.Items.Count)
                      ' Setting Couleur selects the matching item, and Text shows its colour name.
                      Liste.Couleur = Color.Red
                      Assert.Equal(Color.Red.ToArgb, Liste.Couleur.ToArgb)
                      Assert.Equal("Red", Liste.Text)
                      Liste.Couleur = Color.Blue
                      Assert.Equal("Blue", Liste.Text)
                      ' L'élément se peint : sa pastille a la couleur de l'élément.
                      Dim Image As New Bitmap(100, 16)
                      Using G = Graphics.FromImage(Image)
                          ' OnDrawItem paints the selected item into a 100 × 16 bitmap; pixel
                          ' (16,8) falls in its colour swatch.
                          Appeler(Liste, "OnDrawItem", New DrawItemEventArgs(G, Liste.Font, New Rectangle(0, 0, 100, 16), Liste.SelectedIndex, DrawItemState.None, Color.Black, Color.White))
                      End Using
                      Assert.Equal(Color.Blue.ToArgb, Image.GetPixel(16, 8).ToArgb)
                      Liste.CouleursAfficher = ColorComboBox.EnumCouleursCharger.CouleursVraie
                      Assert.Equal(216, Liste.Items.Count)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub ColorTextBox_CouleurEtChiffresSuivent()
        Dim Boite As New ColorTextBox
        Dim Changements As Integer
        AddHandler Boite.ColorChanged, Sub() Changements += 1
        SurFenetre(Boite, Sub()
                              Boite.Color = Color.FromArgb(18, 52, 86)
                              ' 18, 52 and 86 are 12, 34 and 56 in hex, hence "123456".
                              Assert.Equal("123456", Boite.Text)
                              CType(Champ(Boite, "_txtCouleur"), System.Windows.Forms.TextBox).Text = "ABC"
                              ' "ABC" is read as AB C0 00, missing digits taken as trailing zeros:
                              ' 171, 192, 0.
                              Assert.Equal(Color.FromArgb(171, 192, 0), Boite.Color)
                              Assert.True(Touche(CType(Champ(Boite, "_txtCouleur"), Control), "g"c).Handled)
                              ' "g" is not a hex digit and is refused; the two colour changes
                              ' above give at least two ColorChanged.
                              Assert.True(Changements >= 2)
                          End Sub)
    End Sub

    <Fact>
    Public Sub ComboBox_TexteInformationEtChargerItems()
        Dim Liste As New Syvivex.MyControls.ComboBox With {.TexteInformation = "Rechercher"}
        SurUi(Sub()
                              Liste.ActiverTexteInformation = True
                              Assert.True(Liste.TexteInformationAffiche)
                              ' With empty text, activating the information shows it as Text in
                              ' gray.
                              Assert.Equal("Rechercher", Liste.Text)
                              Assert.Equal(Color.Gray, Liste.ForeColor)
                              ' Un texte donné par le code remplace l'information.
                              Liste.Text = "Réel"
                              ' Text set by code replaces the information, which is no longer
                              ' shown.
                              Assert.False(Liste.TexteInformationAffiche)
                              Liste.Text = ""

                              Liste.ActiverTexteInformation = False
                              ' ChargerItems selects the named item when present; with "z" absent
                              ' the earlier "b", still in the list, stays selected; when neither
                              ' is present, the first item is.
                              Liste.ChargerItems({"a", "b", "c"}, "b")
                              Assert.Equal("b", Liste.SelectedItem)
                              Liste.ChargerItems({"x", "b"}, "z")
                              Assert.Equal("b", Liste.SelectedItem)
                              Liste.ChargerItems({"x", "y"}, "z")
                              Assert.Equal(0, Liste.SelectedIndex)
                          End Sub)
    End Sub

    <Fact>
    Public Sub DateTimeControl_SaisieDesChampsEtBouclage()
        Dim Controle As New DateTimeControl
        Dim Changements As Integer
        AddHandler Controle.ValueChanged, Sub() Changements += 1
        SurFenetre(Controle, Sub()
                                 Controle.Value = New Date(2024, 1, 31, 15, 4, 5)
                                 ' Each field is zero-padded, separated by " / ", four spaces, " :
                                 ' " and " . ".
                                 Assert.Equal("31 / 01 / 2024    15 : 04 : 05 . 000", Controle.Text)
                                 Controle.Format = "dd/MM/yyyy HH:mm"
                                 ' In the new format, typing 0 then 2 writes day 02 and leaves the
                                 ' other fields.
                                 Touche(Controle, "0"c)
                                 Touche(Controle, "2"c)
                                 Assert.Equal(New Date(2024, 1, 2, 15, 4, 5), Controle.Value)
                                 Clavier(Controle, Keys.Right)
                                 ' Right moves to the month; DownButton from January wraps to 12.
                                 Controle.DownButton()
                                 Assert.Equal(12, Controle.Value.Month)
                                 Clavier(Controle, Keys.Right)
                                 Clavier(Controle, Keys.Right)
                                 ' Two more Rights pass the year and reach the hour; typing 9 sets
                                 ' it to 9.
                                 Touche(Controle, "9"c)
                                 Assert.Equal(9, Controle.Value.Hour)
                                 Assert.Equal(4, Changements)
                                 ' Une touche qui n'est pas un chiffre est ignorée.
                                 Assert.True(Touche(Controle, "!"c).Handled)
                                 ' Un cran de molette, un pas.
                                 For i = 1 To 2
                                     ' A delta of 120 is one notch; two notches take the hour from
                                     ' 9 to 11.
                                     Appeler(Controle, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 120))
                                 Next
                                 Assert.Equal(11, Controle.Value.Hour)
                                 ' Les millisecondes sont tronquées.
                                 Controle.Format = "HH:mm:ss.fff"
                                 ' 1,236,000 ticks is 123.6 ms; truncated to 123, one step up on
                                 ' the milliseconds gives 124.
                                 Controle.Value = New Date(2024, 1, 2, 3, 4, 5).AddTicks(1236000)
                                 Controle.UpButton()
                                 Assert.Equal(124, Controle.Value.Millisecond)
                                 Controle.ReadOnly = True
                                 ' Read-only: the digit is stopped at KeyDown and at KeyPress.
                                 Assert.True(Clavier(Controle, Keys.D5).SuppressKeyPress AndAlso Touche(Controle, "5"c).Handled)
                             End Sub)
    End Sub

    <Fact>
    Public Sub PanneauxEtLabel_PeignentLeDegradeOuLaCouleurDeFond()
        SurUi(Sub()
                  ' The three types are set late-bound by name with CallByName; Label's switch is
                  ' AppliquerDegrade, the two panels' is UtiliserDegrade.
                  Dim Controles As Control() = {New Syvivex.MyControls.Panel, New Syvivex.MyControls.FlowLayoutPanel, New Syvivex.MyControls.Label}
                  For Each C In Controles
                      C.Size = New Size(50, 50)
                      C.BackColor = Color.Green
                      CallByName(C, "Couleur1", CallType.Let, Color.Red)
                      CallByName(C, "Couleur2", CallType.Let, Color.Blue)
                      If TypeOf C Is Syvivex.MyControls.Label Then
                          CallByName(C, "AppliquerDegrade", CallType.Let, True)
                      Else
                          ' Before the gradient is switched on, the panels paint their green
                          ' BackColor.
                          Assert.Equal(Color.Green.ToArgb, Peindre(C).GetPixel(25, 25).ToArgb)
                          CallByName(C, "UtiliserDegrade", CallType.Let, True)
                      End If
                      Dim Image = Peindre(C)
                      ' The gradient runs from Couleur1 red at the top to Couleur2 blue at the
                      ' bottom, so y 1 is mostly red and y 48 mostly blue.
                      Assert.True(Image.GetPixel(25, 1).R > 200, C.GetType.Name)
                      Assert.True(Image.GetPixel(25, 48).B > 200, C.GetType.Name)
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub Label_AutoSizeResteFauxEtLeTextePeint()
        SurUi(Sub()
                  Using L As New Syvivex.MyControls.Label With {.Size = New Size(120, 30), .Text = "Essai", .ForeColor = Color.Black, .TextAlign = ContentAlignment.MiddleRight}
                      L.AutoSize = True
                      ' Setting AutoSize to True is expected to leave it False.
                      Assert.False(L.AutoSize)
                      Dim Image = Peindre(L)
                      ' Columns holding dark pixels; right-aligned in 120 pixels, the text starts
                      ' beyond x 60.
                      Dim Encre = Enumerable.Range(0, 120).Where(Function(X) Enumerable.Range(0, 30).Any(Function(Y) Image.GetPixel(X, Y).R < 100)).ToArray
                      ' Aligné à droite, le texte n'occupe que la moitié droite.
                      Assert.NotEmpty(Encre)
                      Assert.True(Encre.Min > 60)

                      ' Un repeint partiel (en bas à gauche) garde la mise en page et le dégradé de
                      ' tout le contrôle.
                      L.Couleur1 = Color.Red
                      L.Couleur2 = Color.Blue
                      L.AppliquerDegrade = True
                      ' Only the bottom-left zone (0,15,60,15) is repainted. A gradient spanning
                      ' just that zone would make y 16 almost pure red; spanning the whole
                      ' 30-pixel height, y 16 is near the middle, so R stays between 80 and 180.
                      Image = Peindre(L, New Rectangle(0, 15, 60, 15))
                      Assert.InRange(CInt(Image.GetPixel(2, 16).R), 80, 180)
                      ' Counting only opaque pixels low in both red and blue skips the gradient
                      ' and the untouched transparent pixels; ink still beyond x 60 shows the text
                      ' is laid out on the full width, not on the zone.
                      Encre = Enumerable.Range(0, 120).Where(Function(X) Enumerable.Range(0, 30).Select(Function(Y) Image.GetPixel(X, Y)).Any(Function(P) P.A > 100 AndAlso P.R < 100 AndAlso P.B < 100)).ToArray
                      Assert.NotEmpty(Encre)
                      Assert.True(Encre.Min > 60)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub FontComboBox_ListeLesPolicesRegulieres()
        SurUi(Sub()
                  Using Liste As New FontComboBox
                      ' Expected list: every family offering the Regular style, in
                      ' FontFamily.Families order, with the first selected.
                      Dim Attendues = FontFamily.Families.Where(Function(F) F.IsStyleAvailable(FontStyle.Regular)).Select(Function(F) F.Name).ToArray
                      Assert.Equal(Attendues, Liste.Items.Cast(Of String).ToArray)
                      Assert.Equal(0, Liste.SelectedIndex)
                      ' L'élément se peint : le nom de la police s'écrit sur le fond blanc.
                      Dim Image As New Bitmap(200, 20)
                      Using G = Graphics.FromImage(Image)
                          Appeler(Liste, "OnDrawItem", New DrawItemEventArgs(G, Liste.Font, New Rectangle(0, 0, 200, 20), 0, DrawItemState.None, Color.Black, Color.White))
                      End Using
                      ' A dark pixel on row 10 shows the font name was written in black on the
                      ' white item.
                      Assert.Contains(Enumerable.Range(0, 200).Select(Function(X) Image.GetPixel(X, 10).R), Function(R) R < 100)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub GroupBox_ImageGriseQuandDesactive()
        SurUi(Sub()
                  Using G As New Syvivex.MyControls.GroupBox With {.Size = New Size(100, 60), .Image = Rouge(16), .Text = "Titre", .TextColor = Color.Red}
                      Dim Image = Peindre(G)
                      ' The 16-pixel red image sits at the top-left corner.
                      Assert.Equal(Color.Red.ToArgb, Image.GetPixel(8, 8).ToArgb)
                      ' Le titre, à droite de l'image, prend TextColor.
                      Assert.Contains(Enumerable.Range(G.Padding.Left + 3, 50).SelectMany(Function(X) Enumerable.Range(0, 16).Select(Function(Y) Image.GetPixel(X, Y))), Function(C) C.R > 200 AndAlso C.G < 100)
                      G.Enabled = False
                      Dim Gris = Peindre(G).GetPixel(8, 8)
                      ' Equal R, G and B prove a grey; the 70 to 90 range holds 0.3 × 255 ≈ 76.5,
                      ' what the red weight of Image.ConvertirNiveauGris gives for pure red.
                      Assert.Equal(Gris.R, Gris.G)
                      Assert.Equal(Gris.G, Gris.B)
                      Assert.InRange(CInt(Gris.R), 70, 90)
                      ' Les contrôles enfants passent sous le titre et l'image.
                      Assert.Equal(13, G.Padding.Left)
                      Assert.True(G.Padding.Top > 0)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub IpAddressControl_SaisieParChampEtBouclage()
        Dim Controle As New IpAddressControl
        Dim Changements As Integer
        AddHandler Controle.ValueChanged, Sub() Changements += 1
        SurFenetre(Controle, Sub()
                                 Controle.Value = Net.IPAddress.Parse("192.168.1.10")
                                 ' Each octet is shown zero-padded to three digits.
                                 Assert.Equal("192 . 168 . 001 . 010", Controle.Text)
                                 For Each C In "25"
                                     ' Typing 2 then 5 replaces the first octet 192 with 25.
                                     Touche(Controle, C)
                                 Next
                                 Assert.Equal("25.168.1.10", Controle.Value.ToString)
                                 Touche(Controle, "6"c)
                                 ' 256 dépasse 255 : le nombre repart du chiffre tapé.
                                 Assert.Equal("6.168.1.10", Controle.Value.ToString)
                                 Clavier(Controle, Keys.Left)
                                 ' After Left, UpButton steps the fourth octet: 10 becomes 11.
                                 Controle.UpButton()
                                 Assert.Equal("6.168.1.11", Controle.Value.ToString)
                                 Controle.Value = Net.IPAddress.Parse("0.0.0.255")
                                 ' 255 plus one wraps to 0 within that octet alone; the others do
                                 ' not change.
                                 Controle.UpButton()
                                 Assert.Equal("0.0.0.0", Controle.Value.ToString)
                                 ' Effacer un champ déjà à 0 ne change rien.
                                 Clavier(Controle, Keys.Delete)
                                 Assert.Equal(5, Changements)
                                 For i = 1 To 2
                                     ' Two notches from 0 give 2 in the fourth octet.
                                     Appeler(Controle, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 120))
                                 Next
                                 Assert.Equal("0.0.0.2", Controle.Value.ToString)
                                 Controle.ReadOnly = True
                                 ' Read-only: the digit is stopped at KeyDown and at KeyPress.
                                 Assert.True(Clavier(Controle, Keys.D5).SuppressKeyPress AndAlso Touche(Controle, "5"c).Handled)
                             End Sub)
    End Sub

    <Fact>
    Public Sub ListBox_DessineLImageAuRetraitPuisLeTexte()
        SurUi(Sub()
                  ' OwnerDrawFixed makes OnDrawItem do the drawing; the list's only image is the
                  ' red square at index 0.
                  Using Liste As New Syvivex.MyControls.ListBox With {.DrawMode = DrawMode.OwnerDrawFixed}, Images As New ImageList With {.ImageSize = New Size(16, 16)}
                      Images.Images.Add(Rouge(16))
                      Liste.ImageList = Images
                      Liste.Items.Add(New BoxItem.ImageItem(1, "Un", 0, 10))
                      Dim Image As New Bitmap(100, 16)
                      Using G = Graphics.FromImage(Image)
                          Appeler(Liste, "OnDrawItem", New DrawItemEventArgs(G, Liste.Font, New Rectangle(0, 0, 100, 16), 0, DrawItemState.None, Color.Black, Color.White))
                      End Using
                      ' The image starts after the indent: pixel 5 stays the white background,
                      ' pixel 12 lies inside the red image.
                      Assert.Equal(Color.Red.ToArgb, Image.GetPixel(12, 8).ToArgb)
                      Assert.Equal(Color.White.ToArgb, Image.GetPixel(5, 8).ToArgb)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub ListView_CliqueSurLeLibelleCocheLaLigne()
        Dim Liste As New Syvivex.MyControls.ListView With {.CheckBoxes = True, .View = View.List, .Size = New Size(200, 100)}
        SurFenetre(Liste, Sub()
                              Dim Ligne = Liste.Items.Add("Première ligne")
                              ' DoEvents lets the list lay out the new row so GetBounds returns
                              ' its label rectangle.
                              Application.DoEvents()
                              Dim Libelle = Ligne.GetBounds(ItemBoundsPortion.Label)
                              ' A left click 5 pixels inside the label, not on the box, is
                              ' expected to check the row.
                              Appeler(Liste, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Libelle.X + 5, Libelle.Y + 3, 0))
                              Assert.True(Ligne.Checked)
                          End Sub)
    End Sub

    <Fact>
    Public Sub MonthCalendar_IgnoreLaMolette()
        Dim Calendrier As New Syvivex.MyControls.MonthCalendar
        SurFenetre(Calendrier, Sub()
                                   Dim Debut = Calendrier.SelectionStart
                                   ' &H20A is WM_MOUSEWHEEL; -120 shifted into the high word of
                                   ' wParam is one notch down. Sent straight to WndProc, it leaves
                                   ' the selection where it was.
                                   Dim Molette = Message.Create(Calendrier.Handle, &H20A, New IntPtr(-120 << 16), IntPtr.Zero)
                                   Appeler(Calendrier, "WndProc", Molette)
                                   Assert.Equal(Debut, Calendrier.SelectionStart)
                               End Sub)
    End Sub

    <Fact>
    Public Sub PictureBox_ZoomParPasEtBorne()
        SurUi(Sub()
                  Using Vue As New Syvivex.MyControls.PictureBox With {.Image = Rouge(40)}
                      Dim Evenements As Integer
                      AddHandler Vue.ZoomChange, Sub() Evenements += 1
                      Vue.Zoom = 20
                      ' Steps go 20, 25, 50, and two steps back return to 20.
                      Vue.ZoomAvant()
                      Assert.Equal(25, Vue.Zoom)
                      Vue.ZoomAvant()
                      Assert.Equal(50, Vue.Zoom)
                      Vue.ZoomArriere()
                      Vue.ZoomArriere()
                      Assert.Equal(20, Vue.Zoom)
                      ' The zoom is capped at 1000; a 40-pixel image at 1000 % needs 400 pixels
                      ' per side, hence AutoScrollMinSize.
                      Vue.Zoom = 2000
                      Assert.Equal(1000, Vue.Zoom)
                      Assert.Equal(New Size(400, 400), Vue.AutoScrollMinSize)
                      Vue.Zoom = 3000
                      Assert.Equal(6, Evenements)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub TabControl_PeintLesOngletsEtRefuseUnePageDesactivee()
        ' Fixed-size 100 × 21 tabs give predictable tab rectangles.
        Dim Onglets As New Syvivex.MyControls.TabControl With {.Size = New Size(300, 200), .SizeMode = TabSizeMode.Fixed, .ItemSize = New Size(100, 21)}
        Onglets.TabPages.Add("Un")
        Onglets.TabPages.Add("Deux")
        Onglets.CouleursOngletsSelection.Add(Color.Red)
        SurFenetre(Onglets, Sub()
                                Dim Onglet = Onglets.GetTabRect(0)
                                Dim Image = Peindre(Onglets)
                                ' Two pixels above the bottom edge, in the middle of the selected
                                ' tab, the colour is the first entry of CouleursOngletsSelection,
                                ' red.
                                Dim Bas = Image.GetPixel(Onglet.X + Onglet.Width \ 2, Onglet.Bottom - 2)
                                Assert.True(Bas.R > 200 AndAlso Bas.G < 100, Bas.ToString)
                                ' L'onglet non choisi écrit aussi son titre.
                                Dim Autre = Onglets.GetTabRect(1)
                                ' Shrunk by 4 pixels to skip the edges; dark pixels left inside
                                ' are the title text.
                                Autre.Inflate(-4, -4)
                                Assert.Contains(Enumerable.Range(Autre.X, Autre.Width).SelectMany(Function(X) Enumerable.Range(Autre.Y, Autre.Height).Select(Function(Y) Image.GetPixel(X, Y))), Function(C) C.R < 60)

                                Onglets.TabPages(1).Enabled = False
                                ' Selecting a disabled page is refused, so the index stays 0.
                                Onglets.SelectedIndex = 1
                                Assert.Equal(0, Onglets.SelectedIndex)
                            End Sub)
    End Sub

    <Fact>
    Public Sub TextBox_AppendTextGardeLaSelectionEtSaisieNumerique()
        Dim Boite As New Syvivex.MyControls.TextBox With {.Multiline = True, .Text = "abcdef"}
        SurFenetre(Boite, Sub()
                              Boite.Select(1, 2)
                              Boite.AppendText("gh")
                              ' Appending keeps the selection at start 1, length 2.
                              Assert.Equal("abcdefgh", Boite.Text)
                              Assert.Equal(1, Boite.SelectionStart)
                              Assert.Equal(2, Boite.SelectionLength)

                              Boite.ActiverSaisieNumerique = True
                              ' In numeric mode a letter is stopped, while a digit and Backspace
                              ' go through.
                              Assert.True(Touche(Boite, "a"c).Handled)
                              Assert.False(Touche(Boite, "7"c).Handled)
                              Assert.False(Touche(Boite, ControlChars.Back).Handled)
                              Boite.ReadOnly = True
                              ' Read-only: Delete is stopped before KeyPress.
                              Assert.True(Clavier(Boite, Keys.Delete).SuppressKeyPress)
                          End Sub)
    End Sub

    <Fact>
    Public Sub TextBox_TexteInformationCedeAuTexteDonne()
        SurUi(Sub()
                  Using Boite As New Syvivex.MyControls.TextBox With {.TexteInformation = "Rechercher"}
                      Boite.ActiverTexteInformation = True
                      ' The information text shows as Text; real text clears it and brings back
                      ' WindowText.
                      Assert.Equal("Rechercher", Boite.Text)
                      Boite.Text = "Réel"
                      Assert.False(Boite.TexteInformationAffiche)
                      Assert.Equal(SystemColors.WindowText, Boite.ForeColor)
                  End Using
              End Sub)
    End Sub

    <Fact>
    Public Sub TextBox_AppendTextCoupeAuDelaDe60000Caracteres()
        Dim Boite As New Syvivex.MyControls.TextBox With {.Multiline = True, .MaxLength = 0}
        SurFenetre(Boite, Sub()
                              ' 5100 + 2 + 55000 is 60102 characters; appending "fin" makes 60105,
                              ' over 60000, so the first line and its CR LF go, leaving 55003
                              ' characters.
                              Boite.Text = New String("x"c, 5100) & vbCrLf & New String("y"c, 55000)
                              Boite.AppendText("fin")
                              Assert.Equal(New String("y"c, 55000) & "fin", Boite.Text)
                          End Sub)
    End Sub

    <Fact>
    Public Sub TimeSpanControl_LesChiffresTapesDonnentLaValeur()
        Dim Controle As New TimeSpanControl
        SurFenetre(Controle, Sub()
                                 ' 0 then 1 give hours 01; after Right, 6 then 8 make 68, over 59,
                                 ' so the minutes restart from 8.
                                 Touche(Controle, "0"c)
                                 Touche(Controle, "1"c)
                                 Clavier(Controle, Keys.Right)
                                 Touche(Controle, "6"c)
                                 Touche(Controle, "8"c)
                                 ' 68 dépasse 59 : les minutes repartent du dernier chiffre.
                                 Assert.Equal(New TimeSpan(1, 8, 0), Controle.Value)
                                 Clavier(Controle, Keys.Right)
                                 ' Right reaches the seconds; Down from 0 wraps to 59.
                                 Clavier(Controle, Keys.Down)
                                 Assert.Equal(New TimeSpan(1, 8, 59), Controle.Value)
                                 Assert.Equal("01 : 08 : 59 . 000", Controle.Text)
                                 ' A negative value is brought up to zero.
                                 Controle.Value = TimeSpan.FromSeconds(-5)
                                 Assert.Equal(TimeSpan.Zero, Controle.Value)
                                 ' Un cran de molette, un pas (sur les secondes).
                                 For i = 1 To 2
                                     ' From zero, two notches on the seconds give 2 seconds.
                                     Appeler(Controle, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 1, 1, 120))
                                 Next
                                 Assert.Equal(TimeSpan.FromSeconds(2), Controle.Value)
                                 ' Les millisecondes sont tronquées.
                                 Controle.Value = TimeSpan.FromTicks(11236000)
                                 Controle.UpButton()
                                 Assert.Equal(123, Controle.Value.Milliseconds)
                                 Controle.ReadOnly = True
                                 ' Read-only: the digit is stopped at KeyDown and at KeyPress.
                                 Assert.True(Clavier(Controle, Keys.D5).SuppressKeyPress AndAlso Touche(Controle, "5"c).Handled)
                             End Sub)
    End Sub

    <Fact>
    Public Sub TreeView_UneSeuleBrancheOuverteEtPasDeParentSelectionne()
        Dim Arbre As New Syvivex.MyControls.TreeView
        Dim A = Arbre.Nodes.Add("A"), B = Arbre.Nodes.Add("B")
        A.Nodes.Add("A1")
        B.Nodes.Add("B1")
        SurFenetre(Arbre, Sub()
                              Arbre.DevelopperNoeudReduireAutresNoeuds = True
                              ' With the mode on, selecting a node expands it; selecting B then
                              ' collapses A.
                              Arbre.SelectedNode = A
                              Assert.True(A.IsExpanded)
                              Arbre.SelectedNode = B
                              Assert.True(B.IsExpanded)
                              Assert.False(A.IsExpanded)

                              Arbre.EmpecherSelectionNoeudParent = True
                              ' Selecting parent A moves the selection to its child A1.
                              Arbre.SelectedNode = A
                              Assert.Equal("A1", Arbre.SelectedNode.Text)
                              ' Remettre le mode referme toutes les branches.
                              Arbre.DevelopperNoeudReduireAutresNoeuds = True
                              Assert.False(A.IsExpanded)
                          End Sub)
    End Sub

    <Fact>
    Public Sub BoxItem_ComparateursOrdinalEtCouleur()
        Dim Items As New List(Of BoxItem.IntItem) From {New BoxItem.IntItem(1, "b"), New BoxItem.IntItem(2, "Z"), New BoxItem.IntItem(3, "a")}
        ' Ordinal order compares character codes, so "Z" (90) comes before "a" (97) and "b";
        ' Comparer(False) reverses it.
        Items.Sort(New BoxItem.IntItem.Comparer)
        Assert.Equal({"Z", "a", "b"}, Items.Select(Function(I) I.ToString).ToArray)
        Items.Sort(New BoxItem.IntItem.Comparer(False))
        Assert.Equal({"b", "a", "Z"}, Items.Select(Function(I) I.Valeur).ToArray)

        Dim Couleurs As New List(Of BoxItem.ColorItem) From {
            New BoxItem.ColorItem(Color.Blue.ToArgb, "Blue"), New BoxItem.ColorItem(Color.Red.ToArgb, "Red"),
            New BoxItem.ColorItem(Color.Gray.ToArgb, "Gray"), New BoxItem.ColorItem(Color.Transparent.ToArgb, "Transparent")}
        ' The colour comparer is expected to order Transparent, Gray, Red, Blue, whatever order
        ' they were added in.
        Couleurs.Sort(New BoxItem.ColorItem.Comparer)
        Assert.Equal({"Transparent", "Gray", "Red", "Blue"}, Couleurs.Select(Function(I) I.Valeur).ToArray)
    End Sub

End Class
