' Extends the WinForms grid with column descriptors (Colonne) kept in each column's Tag or, when
' ColonnesVerticales is set, in the Tag of a row whose first cell holds the header text, so the
' same column methods drive either layout. Row copy, paste, deletion and moves go through
' LigneCopie snapshots held either in the shared _LignesCopies buffer or in a local list, and
' _OperationEnCours mutes CellValueChanged and RowValidating while they run. ColonnesVerticales is
' read on every call and nothing moves descriptors when it changes, so it has to be set before
' columns are added. Descriptor arrays are saved and loaded as XML through
' MyFunctions.SerialiserXml. Other overrides adjust right-click selection, edit mode, combo box
' editing and alternating row colours.
Imports System.Windows.Forms

Public Class DataGridView
    Inherits System.Windows.Forms.DataGridView

    '=== PROPRIETES ==================================================================================================

    Private _LignesCopies As New List(Of LigneCopie)
    Private _ColorierLignes As Boolean = False
    ''' <summary>
    ''' True while rows are copied, pasted, deleted or moved, during which OnCellValueChanged and
    ''' OnRowValidating skip the base call so handlers see none of those events; it is a plain
    ''' Boolean, so an inner call such as SupprimerLignes inside MonterLignes sets it back to False
    ''' when it returns.
    ''' </summary>
    Private _OperationEnCours As Boolean = False


    ''' <summary>
    ''' Read by OnCurrentCellDirtyStateChanged to commit combo box edits as soon as the cell becomes
    ''' dirty.
    ''' </summary>
    Private _ForcerRafraichissement As Boolean = False

    ''' <summary>
    ''' When set, SetSelectedRowCore refuses selection of rows whose Tag is Nothing, and
    ''' MonterLignes and DescendreLignes step back from an untagged target row.
    ''' </summary>
    Private _EmpecherSelectionLignesSansTag As Boolean = False

    ''' <summary>
    ''' Switches AjouterColonne and the other column methods from grid columns to rows, one row per
    ''' descriptor with its header text in cell 0.
    ''' </summary>
    Private _ColonnesVerticales As Boolean = False

    ''' <summary>
    ''' Snapshot of one row: its Tag plus one CelluleCopie per grid column, in column index order,
    ''' as built by the private CopierLignes.
    ''' </summary>
    Public Class LigneCopie

        Public Tag As Object
        Public Cellules() As CelluleCopie

        Public Sub New(Tag As Object, Cellules() As CelluleCopie)
            Me.Tag = Tag
            Me.Cellules = Cellules
        End Sub

    End Class

    ''' <summary>
    ''' Value and Tag of a single cell; CollerLignes writes both back into the pasted row.
    ''' </summary>
    Public Class CelluleCopie

        Public Valeur As Object
        Public Tag As Object

        Public Sub New(Valeur As Object, Tag As Object)
            Me.Valeur = Valeur
            Me.Tag = Tag
        End Sub

    End Class

    ''' <summary>
    ''' Column descriptor saved as XML; XmlSerializer cannot write a Type, so TypeValeur is excluded
    ''' and written through TypeValeurString under the element name TypeValeur.
    ''' </summary>
    <Serializable()>
    Public Class Colonne

        Public Nom As String
        Public Largeur As Integer
        Public Alignement As DataGridViewContentAlignment
        <Xml.Serialization.XmlIgnore()>
        Private _TypeValeur As Type
        <Xml.Serialization.XmlIgnore()>
        Public Property TypeValeur As Type
            Get
                Return Me._TypeValeur
            End Get
            Set(value As Type)
                Me._TypeValeur = value
            End Set
        End Property
        ''' <summary>
        ''' Written as the type's full name without assembly, e.g. GetType(Integer) gives
        ''' System.Int32, and left out when TypeValeur is Nothing. Type.GetType returns Nothing
        ''' for names it cannot resolve, which leaves TypeValeur Nothing.
        ''' </summary>
        <Xml.Serialization.XmlElement("TypeValeur")>
        Public Property TypeValeurString As String
            Get
                Return Me._TypeValeur?.ToString
            End Get
            Set(value As String)
                Me._TypeValeur = Type.GetType(value)
            End Set
        End Property
        Public Format As String

        ''' <summary>
        ''' Defaults are width 100, MiddleLeft, no value type and empty format; the other
        ''' constructors chain here, so New("Prix") yields a width-100, MiddleLeft descriptor, and
        ''' XML reading needs this parameterless constructor.
        ''' </summary>
        Public Sub New()
            Me.Nom = ""
            Me.Largeur = 100
            Me.Alignement = DataGridViewContentAlignment.MiddleLeft
            Me.TypeValeur = Nothing
            Me.Format = ""
        End Sub

        Public Sub New(Nom As String)
            Me.New()
            Me.Nom = Nom
        End Sub

        Public Sub New(Nom As String, Alignement As DataGridViewContentAlignment, TypeValeur As Type, Format As String)
            Me.New()
            Me.Nom = Nom
            Me.Alignement = Alignement
            Me.TypeValeur = TypeValeur
            Me.Format = Format
        End Sub

        Public Sub New(Nom As String, Largeur As Integer, Alignement As DataGridViewContentAlignment)
            Me.New()
            Me.Nom = Nom
            Me.Largeur = Largeur
            Me.Alignement = Alignement
        End Sub

    End Class

    ''' <summary>
    ''' Setting it recolours existing rows at once, so turning it off repaints striped rows White;
    ''' OnRowsAdded and OnRowsRemoved keep the stripes up to date afterwards.
    ''' </summary>
    Public Property ColorierLignes As Boolean
        Get
            Return Me._ColorierLignes
        End Get
        Set(value As Boolean)
            Me._ColorierLignes = value
            Me.ColorierLignesGrille()
        End Set
    End Property

    Public Property ForcerRafraichissement As Boolean
        Get
            Return Me._ForcerRafraichissement
        End Get
        Set(value As Boolean)
            Me._ForcerRafraichissement = value
        End Set
    End Property

    ''' <summary>
    ''' Makes the base class's protected DoubleBuffered public; the constructor starts it at False.
    ''' </summary>
    Public Shadows Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Property EmpecherSelectionLignesSansTag As Boolean
        Get
            Return Me._EmpecherSelectionLignesSansTag
        End Get
        Set(value As Boolean)
            Me._EmpecherSelectionLignesSansTag = value
        End Set

    End Property

    Public Property ColonnesVerticales As Boolean
        Get
            Return Me._ColonnesVerticales
        End Get
        Set(value As Boolean)
            Me._ColonnesVerticales = value
        End Set

    End Property

    Public Sub New()
        MyBase.DoubleBuffered = False
    End Sub

    '=== EVENEMENTS ==================================================================================================

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)

        ' Right-click first selects what is under the pointer according to SelectionMode, and the
        ' base then handles the press for every button. A target already selected keeps the
        ' current multi-selection, otherwise the selection is replaced; e.g. in FullRowSelect with
        ' rows 1 and 2 selected, right-clicking row 3 clears them and selects row 3. Headers
        ' report index -1, so CellSelect ignores header clicks while ColumnHeaderSelect and
        ' RowHeaderSelect select the whole column or row from its header.
        If e.Button = MouseButtons.Right Then

            Dim HitTest As DataGridView.HitTestInfo = Me.HitTest(e.X, e.Y)

            Select Case Me.SelectionMode

                Case DataGridViewSelectionMode.CellSelect
                    If HitTest.RowIndex <> -1 AndAlso HitTest.ColumnIndex <> -1 Then
                        If Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = False Then Me.ClearSelection()
                        Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = True
                    End If

                Case DataGridViewSelectionMode.ColumnHeaderSelect
                    If HitTest.ColumnIndex <> -1 Then
                        If HitTest.RowIndex <> -1 Then
                            If Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = False Then Me.ClearSelection()
                            Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = True
                        Else
                            If Me.Columns(HitTest.ColumnIndex).Selected = False Then Me.ClearSelection()
                            Me.Columns(HitTest.ColumnIndex).Selected = True
                        End If
                    End If

                Case DataGridViewSelectionMode.FullColumnSelect
                    If HitTest.ColumnIndex <> -1 Then
                        If Me.Columns(HitTest.ColumnIndex).Selected = False Then Me.ClearSelection()
                        Me.Columns(HitTest.ColumnIndex).Selected = True
                    End If

                Case DataGridViewSelectionMode.RowHeaderSelect
                    If HitTest.RowIndex <> -1 Then
                        If HitTest.ColumnIndex <> -1 Then
                            If Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = False Then Me.ClearSelection()
                            Me.Rows(HitTest.RowIndex).Cells(HitTest.ColumnIndex).Selected = True
                        Else
                            If Me.Rows(HitTest.RowIndex).Selected = False Then Me.ClearSelection()
                            Me.Rows(HitTest.RowIndex).Selected = True
                        End If
                    End If

                Case DataGridViewSelectionMode.FullRowSelect
                    If HitTest.RowIndex <> -1 Then
                        If Me.Rows(HitTest.RowIndex).Selected = False Then Me.ClearSelection()
                        Me.Rows(HitTest.RowIndex).Selected = True
                    End If

            End Select

        End If

        MyBase.OnMouseDown(e)

    End Sub

    ''' <summary>
    ''' The base runs first, so a CellFormatting handler that sets FormattingApplied keeps
    ''' priority. TimeSpan values of TimeSpan columns are formatted here only otherwise, using the
    ''' column's format string; an empty or database-null cell stays blank. ColumnIndex -1 is
    ''' the row header.
    ''' </summary>
    Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
        MyBase.OnCellFormatting(e)
        If e.FormattingApplied = False AndAlso
            e.ColumnIndex <> -1 AndAlso
            Me.Columns(e.ColumnIndex).ValueType Is GetType(TimeSpan) AndAlso
            TypeOf e.Value Is TimeSpan Then
            e.Value = MyFunctions.Conversion.TimeSpanVersString(CType(e.Value, TimeSpan), e.CellStyle.Format)
            e.FormattingApplied = True
        End If
    End Sub

    ''' <summary>
    ''' A click on a cell switches to EditOnEnter so moving to a cell starts editing; a click with
    ''' ColumnIndex -1 (row header or top-left corner) falls back to keystroke or F2 editing and
    ''' ends the current edit.
    ''' </summary>
    Protected Overrides Sub OnCellMouseDown(e As DataGridViewCellMouseEventArgs)
        If e.ColumnIndex = -1 Then  'clique sur le quadrilatère supérieur gauche => on désactive l'envoi du F2 à l'extérieur
            Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
            Me.EndEdit()
        Else
            Me.EditMode = DataGridViewEditMode.EditOnEnter
        End If
        MyBase.OnCellMouseDown(e)
    End Sub

    ''' <summary>
    ''' Only columns whose exact type is DataGridViewTextBoxColumn reach the base, which raises
    ''' DataError or shows the default dialog; errors from any other column type, subclasses
    ''' included, are discarded.
    ''' </summary>
    Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
        If Me.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewTextBoxColumn) Then
            MyBase.OnDataError(displayErrorDialogIfNoHandler, e)
        End If
    End Sub

    ''' <summary>
    ''' With ForcerRafraichissement, a cell of exact type DataGridViewComboBoxCell commits as soon
    ''' as it turns dirty, so CellValueChanged follows each pick instead of waiting for the cell to
    ''' be left.
    ''' </summary>
    Protected Overrides Sub OnCurrentCellDirtyStateChanged(e As EventArgs)
        If Me._ForcerRafraichissement Then
            If Me.CurrentCell IsNot Nothing Then
                If Me.IsCurrentCellDirty Then
                    If Me.CurrentCell.GetType Is GetType(DataGridViewComboBoxCell) Then
                        Me.CommitEdit(DataGridViewDataErrorContexts.Commit)
                    End If
                End If
            End If
        End If
        MyBase.OnCurrentCellDirtyStateChanged(e)
    End Sub

    ''' <summary>
    ''' The base runs first, then a drop-down-list editor is opened at once by sending an F4
    ''' keystroke through SendKeys; editable combo boxes stay closed.
    ''' </summary>
    Protected Overrides Sub OnEditingControlShowing(e As DataGridViewEditingControlShowingEventArgs)
        MyBase.OnEditingControlShowing(e)
        If e.Control.GetType Is GetType(DataGridViewComboBoxEditingControl) Then
            With CType(e.Control, System.Windows.Forms.ComboBox)
                If .DropDownStyle = ComboBoxStyle.DropDownList Then SendKeys.Send("{F4}")
            End With
        End If
    End Sub

    Protected Overrides Sub OnRowsAdded(e As DataGridViewRowsAddedEventArgs)
        ' The whole grid is restriped because adding or removing a row shifts the parity of every
        ' row after it; e.g. removing row 1 makes old row 2 the new odd row 1.
        If Me._ColorierLignes Then
            Me.ColorierLignesGrille()
        End If
        MyBase.OnRowsAdded(e)
    End Sub

    Protected Overrides Sub OnRowsRemoved(e As DataGridViewRowsRemovedEventArgs)
        If Me._ColorierLignes Then
            Me.ColorierLignesGrille()
        End If
        MyBase.OnRowsRemoved(e)
    End Sub

    ''' <summary>
    ''' Skipped while _OperationEnCours is set, so cells written by CollerLignes raise no
    ''' CellValueChanged.
    ''' </summary>
    Protected Overrides Sub OnCellValueChanged(e As DataGridViewCellEventArgs)
        If Me._OperationEnCours = False Then
            MyBase.OnCellValueChanged(e)
        End If
    End Sub

    ''' <summary>
    ''' Skipped while _OperationEnCours is set, so rows inserted and removed by a paste or a move
    ''' are not validated by handlers.
    ''' </summary>
    Protected Overrides Sub OnRowValidating(e As DataGridViewCellCancelEventArgs)
        If Me._OperationEnCours = False Then
            MyBase.OnRowValidating(e)
        End If
    End Sub

    ''' <summary>
    ''' With the flag set, a row whose Tag is Nothing is always deselected whatever was requested,
    ''' including rows just created by Rows.Add until a Tag is given.
    ''' </summary>
    Protected Overrides Sub SetSelectedRowCore(rowIndex As Integer, selected As Boolean)
        If Me._EmpecherSelectionLignesSansTag = False OrElse Me.Rows(rowIndex).Tag IsNot Nothing Then
            MyBase.SetSelectedRowCore(rowIndex, selected)
        Else
            MyBase.SetSelectedRowCore(rowIndex, False)
        End If
    End Sub

    '===== COLONNES ===================================================================================================

    Public Sub AjouterColonne(Colonne As DataGridView.Colonne, Texte As String)
        ' Column mode builds a grid column: Bitmap-typed descriptors become zoomed, unsortable
        ' image columns whose NullValue is Nothing so empty cells draw no image, all others text
        ' columns whose header click sorts only from code. The descriptor itself goes into Tag, so
        ' later ColonneLargeur, ColonneAlignement and ColonneFormat edits reach what
        ' ObtenirColonnes returns. Row mode adds a row with Texte in the first cell, which needs
        ' the grid to already have a column.
        If Me._ColonnesVerticales = False Then
            Dim NouvelleColonne As DataGridViewColumn
            If Colonne.TypeValeur Is Nothing OrElse Colonne.TypeValeur IsNot GetType(Bitmap) Then
                NouvelleColonne = New DataGridViewTextBoxColumn
                NouvelleColonne.SortMode = DataGridViewColumnSortMode.Programmatic
            Else
                NouvelleColonne = New DataGridViewImageColumn
                NouvelleColonne.DefaultCellStyle.NullValue = Nothing
                NouvelleColonne.SortMode = DataGridViewColumnSortMode.NotSortable
                CType(NouvelleColonne, DataGridViewImageColumn).ImageLayout = DataGridViewImageCellLayout.Zoom
            End If
            NouvelleColonne.Name = Colonne.Nom
            NouvelleColonne.HeaderCell.Style.Alignment = Colonne.Alignement
            NouvelleColonne.DefaultCellStyle.Alignment = Colonne.Alignement
            NouvelleColonne.Width = Colonne.Largeur
            NouvelleColonne.ValueType = Colonne.TypeValeur
            NouvelleColonne.DefaultCellStyle.Format = Colonne.Format
            NouvelleColonne.Resizable = DataGridViewTriState.True
            NouvelleColonne.HeaderText = Texte
            NouvelleColonne.Tag = Colonne
            Me.Columns.Add(NouvelleColonne)
        Else
            Dim NumLigne As Integer = Me.Rows.Add(Texte)
            Me.Rows(NumLigne).Tag = Colonne
        End If
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored; in row mode the text goes to cell 0, the cell
    ''' AjouterColonne filled.
    ''' </summary>
    Public Sub ColonneTexte(Index As Integer, Texte As String)
        If Me._ColonnesVerticales = False Then
            If Index < Me.ColumnCount Then
                Me.Columns(Index).HeaderText = Texte
            End If
        Else
            If Index < Me.RowCount Then
                Me.Rows(Index).Cells(0).Value = Texte
            End If
        End If
    End Sub

    ''' <summary>
    ''' The index must name a column or row added by AjouterColonne, since ObtenirColonne returns
    ''' Nothing otherwise; in row mode only the descriptor changes and nothing on screen, but the
    ''' value is kept for EcrireColonnes.
    ''' </summary>
    Public Sub ColonneLargeur(Index As Integer, Largeur As Integer)
        Me.ObtenirColonne(Index).Largeur = Largeur
        If Me._ColonnesVerticales = False Then
            Me.Columns(Index).Width = Largeur
        End If
    End Sub

    ''' <summary>
    ''' Same precondition as ColonneLargeur; header and cell alignment are kept equal, as
    ''' AjouterColonne sets them.
    ''' </summary>
    Public Sub ColonneAlignement(Index As Integer, Alignement As DataGridViewContentAlignment)
        Me.ObtenirColonne(Index).Alignement = Alignement
        If Me._ColonnesVerticales = False Then
            Me.Columns(Index).HeaderCell.Style.Alignment = Alignement
            Me.Columns(Index).DefaultCellStyle.Alignment = Alignement
        End If
    End Sub

    ''' <summary>
    ''' Same precondition as ColonneLargeur; the format string lands in DefaultCellStyle, where
    ''' OnCellFormatting reads it for TimeSpan cells.
    ''' </summary>
    Public Sub ColonneFormat(Index As Integer, Format As String)
        Me.ObtenirColonne(Index).Format = Format
        If Me._ColonnesVerticales = False Then
            Me.Columns(Index).DefaultCellStyle.Format = Format
        End If
    End Sub

    ''' <summary>
    ''' In row mode every row goes, since each row is a column descriptor.
    ''' </summary>
    Public Sub SupprimerColonnes()
        If Me._ColonnesVerticales = False Then
            Me.Columns.Clear()
        Else
            Me.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Indexes at or past the count are ignored.
    ''' </summary>
    Public Sub SupprimerColonne(Index As Integer)
        If Me._ColonnesVerticales = False Then
            If Index < Me.ColumnCount Then
                Me.Columns.RemoveAt(Index)
            End If
        Else
            If Index < Me.RowCount Then
                Me.Rows.RemoveAt(Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column mode matches the grid column Name, which AjouterColonne set to Colonne.Nom. Row mode
    ''' removes only the first row whose descriptor has that name and leaves at once, because the
    ''' loop bound was fixed before the removal.
    ''' </summary>
    Public Sub SupprimerColonne(Nom As String)
        If Me._ColonnesVerticales = False Then
            If Me.Columns.Contains(Nom) Then
                Me.Columns.Remove(Nom)
            End If
        Else
            For Ligne = 0 To Me.Rows.Count - 1
                If Me.Rows(Ligne).Tag IsNot Nothing AndAlso
                   CType(Me.Rows(Ligne).Tag, DataGridView.Colonne).Nom = Nom Then
                    Me.Rows.RemoveAt(Ligne)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Column mode fills the array by DisplayIndex, so it follows the on-screen order after the
    ''' user drags columns; e.g. columns A, B, C with C dragged first have DisplayIndex 1, 2, 0 and
    ''' give the array C, A, B. Untagged columns or rows, such as the new row, give Nothing entries,
    ''' and an empty grid gives an empty array rather than Nothing.
    ''' </summary>
    Public Function ObtenirColonnes() As DataGridView.Colonne()

        Dim Colonnes(-1) As DataGridView.Colonne

        If Me._ColonnesVerticales = False Then
            ReDim Colonnes(Me.ColumnCount - 1)
            For Colonne = 0 To Me.ColumnCount - 1
                Colonnes(Me.Columns(Colonne).DisplayIndex) = Me.ObtenirColonne(Colonne)
            Next
        Else
            ReDim Colonnes(Me.RowCount - 1)
            For Ligne = 0 To Me.RowCount - 1
                Colonnes(Ligne) = Me.ObtenirColonne(Ligne)
            Next
        End If

        Return Colonnes

    End Function

    ''' <summary>
    ''' Index is a collection index, not a display position; out-of-range or untagged entries give
    ''' Nothing.
    ''' </summary>
    Public Function ObtenirColonne(Index As Integer) As DataGridView.Colonne
        Dim Colonne As DataGridView.Colonne = Nothing
        If Me._ColonnesVerticales = False Then
            If Index < Me.ColumnCount Then
                If Me.Columns(Index).Tag IsNot Nothing Then
                    Colonne = CType(Me.Columns(Index).Tag, DataGridView.Colonne)
                End If
            End If
        Else
            If Index < Me.RowCount Then
                If Me.Rows(Index).Tag IsNot Nothing Then
                    Colonne = CType(Me.Rows(Index).Tag, DataGridView.Colonne)
                End If
            End If
        End If
        Return Colonne
    End Function

    ''' <summary>
    ''' Names follow ObtenirColonnes, so they are in display order with Nothing where a descriptor
    ''' is missing; an empty grid gives an empty array.
    ''' </summary>
    Public Function ObtenirNomsColonnes() As String()
        Dim Noms() As String = Nothing
        Dim Colonnes() As DataGridView.Colonne = Me.ObtenirColonnes
        If Colonnes IsNot Nothing Then
            ReDim Noms(Colonnes.Length - 1)
            For Colonne = 0 To Colonnes.Length - 1
                If Colonnes(Colonne) IsNot Nothing Then
                    Noms(Colonne) = Colonnes(Colonne).Nom
                End If
            Next
        End If
        Return Noms
    End Function

    '===== LIGNES ====================================================================================================

    Public Function ObtenirIndexLignesSelectionnees() As Integer()

        ' SelectedRows lists rows in selection order, so the indexes are sorted ascending; e.g.
        ' selecting row 5 then row 2 yields 2, 5, which SupprimerLignes, MonterLignes and
        ' DescendreLignes rely on.
        Dim IndexLignes As New List(Of Integer)

        For Ligne = 0 To Me.SelectedRows.Count - 1
            ' Skips the trailing new row, which is shown only when AllowUserToAddRows is True and
            ' the grid is not read-only.
            If Not Me.SelectedRows(Ligne).IsNewRow Then
                IndexLignes.Add(Me.SelectedRows(Ligne).Index)
            End If
        Next

        IndexLignes.Sort()

        Return IndexLignes.ToArray

    End Function

    ''' <summary>
    ''' Copies the selected rows into the shared buffer that the public CollerLignes pastes from.
    ''' </summary>
    Public Sub CopierLignes()
        Me.CopierLignes(Me._LignesCopies)
    End Sub

    ''' <summary>
    ''' The target list is cleared only when something is selected, so a copy with nothing selected
    ''' leaves its previous contents. Cellules is reused across rows, but ToArray gives each
    ''' LigneCopie its own array, so the Clear on the next row does not touch it.
    ''' </summary>
    Private Sub CopierLignes(LignesCopie As List(Of LigneCopie))

        Dim Cellules As New List(Of CelluleCopie)

        Me._OperationEnCours = True

        Dim IndexLignes() As Integer = Me.ObtenirIndexLignesSelectionnees
        If IndexLignes.Length <> 0 Then
            LignesCopie.Clear()
            For Ligne = 0 To IndexLignes.Length - 1
                With Me.Rows(IndexLignes(Ligne))
                    Cellules.Clear()
                    For Cellule = 0 To Me.ColumnCount - 1
                        Cellules.Add(New CelluleCopie(.Cells(Cellule).Value, .Cells(Cellule).Tag))
                    Next
                    LignesCopie.Add(New LigneCopie(.Tag, Cellules.ToArray))
                End With
            Next
        End If

        Me._OperationEnCours = False

    End Sub

    ''' <summary>
    ''' -1 appends every buffered row; any other value inserts them at consecutive indexes in buffer
    ''' order, e.g. three rows at index 4 go to 4, 5 and 6 and old row 4 ends at 7. An empty buffer
    ''' pastes nothing.
    ''' </summary>
    Public Sub CollerLignes(Optional InsertionIndexLigne As Integer = -1)
        If InsertionIndexLigne = -1 Then
            Me.CollerLignes(Me._LignesCopies, Nothing)
        Else
            Dim IndexLignes(Me._LignesCopies.Count - 1) As Integer
            For Ligne = 0 To Me._LignesCopies.Count - 1
                IndexLignes(Ligne) = InsertionIndexLigne
                InsertionIndexLigne += 1
            Next
            Me.CollerLignes(Me._LignesCopies, IndexLignes)
        End If
    End Sub

    ''' <summary>
    ''' IndexLignes must hold ascending final positions, each applied after the previous insertions,
    ''' as MonterLignes and DescendreLignes produce. Cells past a snapshot's length get Nothing and
    ''' snapshot cells past ColumnCount are dropped, so pasting after the columns changed still
    ''' fills what matches. The row Tag is set only after the insertion.
    ''' </summary>
    Private Sub CollerLignes(LignesCopie As List(Of LigneCopie), IndexLignes() As Integer)

        Dim IndexLigne As Integer

        Me._OperationEnCours = True

        For Ligne = 0 To LignesCopie.Count - 1
            If IndexLignes Is Nothing Then
                IndexLigne = Me.Rows.Add
            Else
                Me.Rows.Insert(IndexLignes(Ligne), 1)
                IndexLigne = IndexLignes(Ligne)
            End If
            Me.Rows(IndexLigne).Tag = LignesCopie(Ligne).Tag
            For Cellule = 0 To Me.ColumnCount - 1
                With Me.Rows(IndexLigne).Cells(Cellule)
                    If Cellule <= LignesCopie(Ligne).Cellules.Length - 1 Then
                        .Value = LignesCopie(Ligne).Cellules(Cellule).Valeur
                        .Tag = LignesCopie(Ligne).Cellules(Cellule).Tag
                    Else
                        .Value = Nothing
                        .Tag = Nothing
                    End If
                End With
            Next
        Next

        Me._OperationEnCours = False

    End Sub

    ''' <summary>
    ''' Deletion runs from the highest index down so earlier indexes stay valid; with selection 2,
    ''' 5, removing 2 first would shift old row 6 to index 5 and delete it instead. The new row is
    ''' never in the list.
    ''' </summary>
    Public Sub SupprimerLignes()
        Me._OperationEnCours = True
        Dim IndexLignes() As Integer = Me.ObtenirIndexLignesSelectionnees
        If IndexLignes.Length <> 0 Then
            For Ligne = IndexLignes.Length - 1 To 0 Step -1
                Me.Rows.RemoveAt(IndexLignes(Ligne))
            Next
        End If
        Me._OperationEnCours = False
    End Sub

    ''' <summary>
    ''' Snapshots the selection, computes one target per row, deletes the originals, pastes the
    ''' snapshot at the targets and reselects them. Each target is the index minus one, clamped at
    ''' 0, and is kept only if no earlier entry, nor the row's own, already holds it, so a block
    ''' against the top stays put. E.g. selection 2, 3 becomes 1, 2; selection 0, 1 stays 0, 1;
    ''' selection 0, 2 becomes 0, 1.
    ''' </summary>
    Public Sub MonterLignes()

        Dim IndexLignes() As Integer = Me.ObtenirIndexLignesSelectionnees
        Dim IndexLigneMinimum As Integer

        Me._OperationEnCours = True

        If IndexLignes.Length <> 0 Then

            Dim LignesCopie As New List(Of LigneCopie)
            Me.CopierLignes(LignesCopie)

            For Ligne = 0 To IndexLignes.Length - 1
                IndexLigneMinimum = IndexLignes(Ligne) - 1
                If IndexLigneMinimum < 0 Then IndexLigneMinimum = 0
                ' An untagged row above acts as a barrier: the target steps back by one, normally
                ' to the row's own index.
                If Me._EmpecherSelectionLignesSansTag Then
                    If Me.Rows(IndexLigneMinimum).Tag Is Nothing Then
                        IndexLigneMinimum += 1
                    End If
                End If
                If Array.IndexOf(IndexLignes, IndexLigneMinimum, 0, Ligne + 1) = -1 Then
                    IndexLignes(Ligne) = IndexLigneMinimum
                End If
            Next

            Me.SupprimerLignes()
            Me.CollerLignes(LignesCopie, IndexLignes)

            Me.ClearSelection()
            For Ligne = 0 To IndexLignes.Length - 1
                Me.Rows(IndexLignes(Ligne)).Selected = True
            Next

        End If

        Me._OperationEnCours = False

    End Sub

    ''' <summary>
    ''' Mirror of MonterLignes, walking from the last selected row: the target is the index plus
    ''' one, capped at the last real row (RowCount - 2 when the new row sits at the end), and kept
    ''' only if no later entry, nor its own, already holds it. E.g. in six rows without a new row,
    ''' selection 1, 2 becomes 2, 3 and selection 4, 5 stays put.
    ''' </summary>
    Public Sub DescendreLignes()

        Dim IndexLignes() As Integer = Me.ObtenirIndexLignesSelectionnees
        Dim IndexLigneMaximum As Integer

        Me._OperationEnCours = True

        If IndexLignes.Length <> 0 Then

            Dim LignesCopie As New List(Of LigneCopie)
            Me.CopierLignes(LignesCopie)

            For Ligne = IndexLignes.Length - 1 To 0 Step -1
                IndexLigneMaximum = IndexLignes(Ligne) + 1
                If Me.Rows(Me.RowCount - 1).IsNewRow Then
                    If IndexLigneMaximum > Me.RowCount - 2 Then IndexLigneMaximum = Me.RowCount - 2
                Else
                    If IndexLigneMaximum > Me.RowCount - 1 Then IndexLigneMaximum = Me.RowCount - 1
                End If
                If Me._EmpecherSelectionLignesSansTag Then
                    If Me.Rows(IndexLigneMaximum).Tag Is Nothing Then
                        IndexLigneMaximum -= 1
                    End If
                End If
                If Array.IndexOf(IndexLignes, IndexLigneMaximum, Ligne, IndexLignes.Length - Ligne) = -1 Then
                    IndexLignes(Ligne) = IndexLigneMaximum
                End If
            Next

            Me.SupprimerLignes()
            Me.CollerLignes(LignesCopie, IndexLignes)

            Me.ClearSelection()
            For Ligne = 0 To IndexLignes.Length - 1
                Me.Rows(IndexLignes(Ligne)).Selected = True
            Next

        End If

        Me._OperationEnCours = False

    End Sub

    '===== PRIVEE ====================================================================================================

    Private Sub ColorierLignesGrille()
        ' Rows at odd index (second, fourth and so on) get Gainsboro when striping is on and White
        ' when off, even rows are always White and the new row is left untouched; any BackColor
        ' set elsewhere on a row's DefaultCellStyle is overwritten.
        Dim Couleur As Color
        If Me._ColorierLignes Then
            Couleur = Color.Gainsboro
        Else
            Couleur = Color.White
        End If
        For Ligne = 0 To Me.RowCount - 1
            If Me.Rows(Ligne).IsNewRow = False Then
                If Ligne Mod 2 <> 0 Then
                    Me.Rows(Ligne).DefaultCellStyle.BackColor = Couleur
                Else
                    Me.Rows(Ligne).DefaultCellStyle.BackColor = Color.White
                End If
            End If
        Next
    End Sub

    '=================================================================================================================

    Public Function LireColonnes(Fichier As String) As DataGridView.Colonne()
        ' Only deserializes the descriptor array; nothing is added to the grid, so callers pass
        ' each entry to AjouterColonne. TypeValeur comes back through TypeValeurString.
        Return CType(MyFunctions.SerialiserXml.Lire(Fichier, GetType(DataGridView.Colonne())), DataGridView.Colonne())
    End Function

    ''' <summary>
    ''' Saves descriptors in the display order given by ObtenirColonnes; widths are those held by
    ''' the descriptors, so a width changed by dragging is saved only if it went through
    ''' ColonneLargeur.
    ''' </summary>
    Public Sub EcrireColonnes(Fichier As String)
        Dim Colonnes() As DataGridView.Colonne = Me.ObtenirColonnes
        MyFunctions.SerialiserXml.Ecrire(Fichier, Colonnes)
    End Sub

End Class
