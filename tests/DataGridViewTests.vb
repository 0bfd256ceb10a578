' Exercises the custom grid control through xUnit facts, each run inside SurGrille, which builds a
' form holding a fresh grid, shows it, hands the grid to the test body and then disposes both.
' Remplir, Valeurs and Selectionner give every test a five-row fixture, a one-string snapshot of
' the first column and an exact selection, so expected row orders read as short digit strings such
' as "01324". The facts cover column creation and removal, vertical-columns mode, copying,
' pasting, deleting and moving rows, alternating row colours, TimeSpan cell formatting and an XML
' round trip of the column layout.
Imports System.IO
Imports Syvivex.MyControls
Imports Xunit

Public Class DataGridViewTests

    ''' <summary>
    ''' AllowUserToAddRows is off so no trailing new-row appears in Rows, which would add an empty
    ''' value to Valeurs and shift index asserts; full-row selection makes Rows(i).Selected select
    ''' whole rows. The form is shown before Action runs, so the grid is live when the test body
    ''' works on it.
    ''' </summary>
    Private Shared Sub SurGrille(Action As Action(Of Syvivex.MyControls.DataGridView))
        SurUi(Sub()
                  Using F As New Form, Grille As New Syvivex.MyControls.DataGridView With {.AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
                      F.Controls.Add(Grille)
                      F.Show()
                      Action(Grille)
                  End Using
              End Sub)
    End Sub

    ''' <summary>
    ''' Une colonne texte et cinq lignes "0" à "4", chacune avec son Tag.
    ''' </summary>
    Private Shared Sub Remplir(Grille As Syvivex.MyControls.DataGridView)
        ' Each row's Tag equals its text, so a pasted row's Tag shows which original row it was
        ' copied from.
        Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Valeur"), "Valeur")
        For i = 0 To 4
            Grille.Rows(Grille.Rows.Add(i.ToString)).Tag = i
        Next
    End Sub

    Private Shared Function Valeurs(Grille As Syvivex.MyControls.DataGridView) As String
        ' Concat over objects turns each first-column value into text and joins them, so rows "0"
        ' to "4" give "01234".
        Return String.Concat(Grille.Rows.Cast(Of DataGridViewRow).Select(Function(L) L.Cells(0).Value))
    End Function

    Private Shared Sub Selectionner(Grille As Syvivex.MyControls.DataGridView, ParamArray Lignes As Integer())
        ' Clearing first ensures only the listed rows end up selected, whatever a previous step
        ' selected.
        Grille.ClearSelection()
        For Each L In Lignes
            Grille.Rows(L).Selected = True
        Next
    End Sub

    <Fact>
    Public Sub Colonnes_AjoutProprietesEtSuppression()
        SurGrille(Sub(Grille)
                      ' Two Colonne constructors are used: name, width and alignment here; name,
                      ' alignment, value type and format below. A Bitmap value type yields an
                      ' image column, as asserted next.
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Nom", 80, DataGridViewContentAlignment.MiddleRight), "Nom")
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Temps", DataGridViewContentAlignment.MiddleLeft, GetType(TimeSpan), "mm:ss"), "Temps")
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Photo", DataGridViewContentAlignment.MiddleLeft, GetType(Bitmap), ""), "Photo")
                      Assert.IsType(Of DataGridViewImageColumn)(Grille.Columns(2))
                      Assert.Equal(DataGridViewContentAlignment.MiddleRight, Grille.Columns(0).DefaultCellStyle.Alignment)
                      Assert.Equal({"Nom", "Temps", "Photo"}, Grille.ObtenirNomsColonnes)
                      ' ColonneLargeur updates both the real column width and the Colonne
                      ' description returned by ObtenirColonne.
                      Grille.ColonneLargeur(0, 150)
                      Assert.Equal(150, Grille.Columns(0).Width)
                      Assert.Equal(150, Grille.ObtenirColonne(0).Largeur)
                      Grille.SupprimerColonne("Nom")
                      Assert.Equal({"Temps", "Photo"}, Grille.ObtenirNomsColonnes)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ColonnesVerticales_UneLigneParColonne()
        SurGrille(Sub(Grille)
                      ' In vertical mode this pre-existing column stays the only real column: each
                      ' AjouterColonne adds a row instead, and ColonneTexte(1, ...) rewrites the
                      ' first cell of row 1.
                      Grille.Columns.Add("Entete", "Entête")
                      Grille.ColonnesVerticales = True
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("A"), "Texte A")
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("B"), "Texte B")
                      Assert.Equal(1, Grille.ColumnCount)
                      Assert.Equal({"A", "B"}, Grille.ObtenirNomsColonnes)
                      Grille.ColonneTexte(1, "Nouveau B")
                      Assert.Equal("Nouveau B", Grille.Rows(1).Cells(0).Value)
                      Grille.ColonneLargeur(1, 42)
                      Assert.Equal(42, Grille.ObtenirColonne(1).Largeur)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Lignes_CopierCollerSupprimer()
        SurGrille(Sub(Grille)
                      Remplir(Grille)
                      ' Selection is given as 3, 1, yet the paste below appends "1" then "3", so
                      ' pasted rows follow index order, not selection order.
                      Selectionner(Grille, 3, 1)
                      Grille.CopierLignes()
                      Grille.CollerLignes()
                      Assert.Equal("0123413", Valeurs(Grille))
                      Assert.Equal(3, Grille.Rows(6).Tag)
                      ' Pasting at index 0 inserts the copied pair before all rows: "13" +
                      ' "0123413" = "130123413".
                      Grille.CollerLignes(0)
                      Assert.Equal("130123413", Valeurs(Grille))
                      ' Rows 0, 1 and 8 of "130123413" hold "1", "3" and "3"; removing them leaves
                      ' "012341".
                      Selectionner(Grille, 0, 1, 8)
                      Grille.SupprimerLignes()
                      Assert.Equal("012341", Valeurs(Grille))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Lignes_MonterEtDescendreLaSelection()
        SurGrille(Sub(Grille)
                      Remplir(Grille)
                      ' Rows 0 and 1 are already at the top and stay put; only row 3 ("3") swaps
                      ' with row 2, and the selection follows the moved rows to {0, 1, 2}.
                      Selectionner(Grille, 0, 1, 3)
                      Grille.MonterLignes()
                      ' Le bloc collé en haut reste en place.
                      Assert.Equal("01324", Valeurs(Grille))
                      Assert.Equal({0, 1, 2}, Grille.ObtenirIndexLignesSelectionnees)
                      ' Row 4 is at the bottom, so the block 3–4 cannot move and the order is
                      ' unchanged.
                      Selectionner(Grille, 3, 4)
                      Grille.DescendreLignes()
                      Assert.Equal("01324", Valeurs(Grille))
                      ' In "01324", "1" swaps with "3" and "2" swaps with "4", giving "03142",
                      ' with the selection moving to 2 and 4.
                      Selectionner(Grille, 1, 3)
                      Grille.DescendreLignes()
                      Assert.Equal("03142", Valeurs(Grille))
                      Assert.Equal({2, 4}, Grille.ObtenirIndexLignesSelectionnees)
                  End Sub)
    End Sub

    <Fact>
    Public Sub ColorierLignes_UneLigneSurDeuxSuitLesSuppressions()
        SurGrille(Sub(Grille)
                      Remplir(Grille)
                      ' Colours alternate by index, starting with White at row 0, and are
                      ' recomputed after RemoveAt so row 0 is still White; switching the option
                      ' off resets Gainsboro rows to White.
                      Grille.ColorierLignes = True
                      Assert.Equal({Color.White, Color.Gainsboro, Color.White, Color.Gainsboro, Color.White}, Grille.Rows.Cast(Of DataGridViewRow).Select(Function(L) L.DefaultCellStyle.BackColor).ToArray)
                      Grille.Rows.RemoveAt(0)
                      Assert.Equal(Color.White, Grille.Rows(0).DefaultCellStyle.BackColor)
                      Assert.Equal(Color.Gainsboro, Grille.Rows(1).DefaultCellStyle.BackColor)
                      Grille.ColorierLignes = False
                      Assert.Equal(Color.White, Grille.Rows(1).DefaultCellStyle.BackColor)
                  End Sub)
    End Sub

    <Fact>
    Public Sub CellulesTimeSpan_FormateesSelonLaColonne()
        SurGrille(Sub(Grille)
                      ' Bracketed hours are dropped when zero: 2 min 5 s 7 ms gives "02:05.007".
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Temps", DataGridViewContentAlignment.MiddleLeft, GetType(TimeSpan), "[hh:]mm:ss.fff"), "Temps")
                      Grille.Rows.Add(New TimeSpan(0, 0, 2, 5, 7))
                      Assert.Equal("02:05.007", Grille.Rows(0).Cells(0).FormattedValue)
                      ' Une cellule vide ou nulle reste vide.
                      Grille.Rows.Add()
                      Grille.Rows.Add(DBNull.Value)
                      Assert.Equal("", Grille.Rows(1).Cells(0).FormattedValue)
                      Assert.Equal("", Grille.Rows(2).Cells(0).FormattedValue)
                      ' Une cellule liste s'édite : WinForms montre sa liste d'édition (Mono n'en passe aucune).
                      Using Liste As New DataGridViewComboBoxEditingControl
                          Appeler(Grille, "OnEditingControlShowing", New DataGridViewEditingControlShowingEventArgs(Liste, Grille.DefaultCellStyle))
                      End Using
                  End Sub)
    End Sub

    <Fact>
    Public Sub DispositionDesColonnes_EcriteEtRelueEnXml()
        ' The path is built in a fresh directory before the grid exists and is used for both the
        ' write and the read.
        Dim Fichier As String = Path.Combine(NouveauRepertoire(), "colonnes.xml")
        SurGrille(Sub(Grille)
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Nombre", DataGridViewContentAlignment.MiddleRight, GetType(Integer), "N0"), "Nombre")
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Temps", DataGridViewContentAlignment.MiddleLeft, GetType(TimeSpan), "mm:ss"), "Temps")
                      Grille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Libre"), "Libre")
                      ' The width is changed after adding the column and before writing, so the
                      ' file must carry the current width (55), not the initial one.
                      Grille.ColonneLargeur(1, 55)
                      Grille.EcrireColonnes(Fichier)
                      Dim Lues = Grille.LireColonnes(Fichier)
                      Assert.Equal({"Nombre", "Temps", "Libre"}, Lues.Select(Function(C) C.Nom).ToArray)
                      ' "Libre" was created from a name only, so it reads back with no value type.
                      Assert.Null(Lues(2).TypeValeur)
                      Assert.Equal(55, Lues(1).Largeur)
                      Assert.Equal(GetType(TimeSpan), Lues(1).TypeValeur)
                      Assert.Equal(DataGridViewContentAlignment.MiddleRight, Lues(0).Alignement)
                      Assert.Equal("N0", Lues(0).Format)
                  End Sub)
    End Sub

End Class
