' Builds a drop-down button whose menu lists the `.xml` templates in one folder for loading,
' saving or deleting. The host application does the actual reading and writing: it handles
' `TemplateClick`, which carries the file path and the chosen action. The same file list serves
' all three submenus. `GenererMenuModele` rebuilds that list whenever the folder changes, a new
' file is saved or a file is deleted. The `Opening` handler shows or hides the new-template entry
' depending on which submenu is open.
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Public Class ButtonTemplate
    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        tsmiCharger.DropDown = cmsFichierModele
        ' All three submenus share one drop-down. The click and opening handlers tell them apart
        ' by the drop-down's current `OwnerItem`.
        tsmiSauvegarder.DropDown = cmsFichierModele
        tsmiSupprimer.DropDown = cmsFichierModele
    End Sub

#Region "Events"
    Public Event TemplateClick(Sender As Object, e As ButtonTemplateEventArgs)
#End Region

#Region "Properties"
    Public Property RepertoireModele As String
        Get
            Return _RepertoireModele
        End Get
        Set(value As String)
            ' The file list is rebuilt only when the folder really changes, so setting the same
            ' folder again does not touch the disk.
            If _RepertoireModele <> value Then
                _RepertoireModele = value
                GenererMenuModele()
            End If
        End Set
    End Property
    ' An unset folder is the current folder for a new template.
    Private _RepertoireModele As String = ""

    Public Property Image As Image
        Get
            Return btModele.Image
        End Get
        Set(value As Image)
            btModele.Image = value
        End Set
    End Property

    ''' <summary>
    ''' These attributes let the designer show and save `Text`, which is passed straight through to
    ''' the inner button.
    ''' </summary>
    <BindableAttribute(True), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), _
     BrowsableAttribute(True), _
     EditorBrowsableAttribute(EditorBrowsableState.Always)> _
Public Overrides Property Text As String
        Get
            Return btModele.Text
        End Get
        Set(value As String)
            btModele.Text = value
        End Set
    End Property

    Public Property TexteMenuCharger As String
        Get
            Return tsmiCharger.Text
        End Get
        Set(value As String)
            tsmiCharger.Text = value
        End Set
    End Property

    Public Property TexteMenuSauvegarder As String
        Get
            Return tsmiSauvegarder.Text
        End Get
        Set(value As String)
            tsmiSauvegarder.Text = value
        End Set
    End Property

    Public Property TexteMenuSupprimer As String
        Get
            Return tsmiSupprimer.Text
        End Get
        Set(value As String)
            tsmiSupprimer.Text = value
        End Set
    End Property

    Public Property TexteNouveauModele As String
        Get
            Return _TexteNouveauModele
        End Get
        Set(value As String)
            _TexteNouveauModele = value
            ' The caption is also copied onto the menu item, so the "new template" entry and the
            ' input box title show the same text.
            tsmiNouveauModele.Text = value
        End Set
    End Property
    Private _TexteNouveauModele As String

    Public Property TexteMessageNouveauModele As String
        Get
            Return _TexteMessageNouveauModele
        End Get
        Set(value As String)
            _TexteMessageNouveauModele = value
        End Set
    End Property
    Private _TexteMessageNouveauModele As String

    Public Property TexteEcraserModele As String
        Get
            Return _TexteEcraserModele
        End Get
        Set(value As String)
            _TexteEcraserModele = value
        End Set
    End Property
    Private _TexteEcraserModele As String

    Public Property TexteMessageEcraserModele As String
        Get
            Return _TexteMessageEcraserModele
        End Get
        Set(value As String)
            _TexteMessageEcraserModele = value
        End Set
    End Property
    Private _TexteMessageEcraserModele As String

    Public Property TexteSupprimerModele As String
        Get
            Return _TexteSupprimerModele
        End Get
        Set(value As String)
            _TexteSupprimerModele = value
        End Set
    End Property
    Private _TexteSupprimerModele As String

    Public Property TexteMessageSupprimerModele As String
        Get
            Return _TexteMessageSupprimerModele
        End Get
        Set(value As String)
            _TexteMessageSupprimerModele = value
        End Set
    End Property
    Private _TexteMessageSupprimerModele As String
#End Region

#Region "Methods"
    ''' <summary>
    ''' Rebuilds the file entries while keeping the last two fixed items, the separator and the
    ''' new-template entry. Files are inserted at indexes 0 to n-1 so that those two items stay at
    ''' the end.
    ''' </summary>
    Private Sub GenererMenuModele()
        Dim i As Integer

        ' The loop counts down from `Count - 3` and unhooks each handler before removing the item.
        ' With five items, indexes 2, 1 and 0 are removed and two items remain.
        For i = cmsFichierModele.Items.Count - 3 To 0 Step -1
            RemoveHandler cmsFichierModele.Items(i).Click, AddressOf tsmiFichierModele_Click
            cmsFichierModele.Items.RemoveAt(i)
        Next

        If Directory.Exists(_RepertoireModele) Then
            Dim sFiles() As String = Directory.GetFiles(_RepertoireModele, "*.xml")

            For i = 0 To sFiles.Length - 1
                sFiles(i) = Path.GetFileNameWithoutExtension(sFiles(i))
            Next

            ' Sorting ignores case, so "beta" is listed between "Alpha" and "Gamma".
            Array.Sort(sFiles, StringComparer.OrdinalIgnoreCase)

            For i = 0 To sFiles.Length - 1
                cmsFichierModele.Items.Insert(i, New ToolStripMenuItem(sFiles(i)))
                AddHandler cmsFichierModele.Items(i).Click, AddressOf tsmiFichierModele_Click
            Next
        End If
    End Sub

    Private Sub btModele_Click(sender As Object, e As EventArgs) Handles btModele.Click
        ' The menu opens just under the control, at a vertical offset of the control's height.
        cmsMenu.Show(btModele, 0, Me.Height)
    End Sub

    ''' <summary>
    ''' Handles both the generated file entries, which are wired through `AddHandler`, and the
    ''' new-template entry. The template path comes from the clicked item's text plus `.xml`.
    ''' </summary>
    Private Sub tsmiFichierModele_Click(sender As Object, e As EventArgs) Handles tsmiNouveauModele.Click
        Dim tsmi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim sTemplate As String = Path.Combine(_RepertoireModele, tsmi.Text & ".xml")
        Dim sNomModele As String
        Dim i As Integer

        If tsmi.OwnerItem Is tsmiCharger Then
            RaiseEvent TemplateClick(sender, New ButtonTemplateEventArgs(sTemplate, ButtonTemplateEventArgs.EnumAction.Load))
        ElseIf tsmi.OwnerItem Is tsmiSauvegarder Then
            sNomModele = ""

            If tsmi Is tsmiNouveauModele Then
                sNomModele = InputBox(_TexteMessageNouveauModele, _TexteNouveauModele, "My Template")
                ' Cancel gives an empty string: nothing is saved.
                If sNomModele = "" Then Exit Sub
                ' If the name is empty once invalid characters are removed, the code falls back to
                ' a free numbered default.
                sNomModele = VerifierNomFichier(sNomModele)

                If sNomModele = "" Then
                    sTemplate = Path.Combine(_RepertoireModele, "My Template.xml")
                    i = 1

                    ' Numbering starts at 2. For example, if "My Template.xml" and "My
                    ' Template2.xml" already exist, the loop stops at "My Template3.xml".
                    While File.Exists(sTemplate)
                        i += 1
                        sTemplate = Path.Combine(_RepertoireModele, "My Template" & i.ToString & ".xml")
                    End While
                Else
                    sTemplate = Path.Combine(_RepertoireModele, sNomModele & ".xml")
                End If
            End If

            If File.Exists(sTemplate) Then
                ' The menu is not rebuilt after an overwrite because the file is already listed.
                If MessageBox.Show(_TexteMessageEcraserModele & vbNewLine & vbNewLine & """" & Path.GetFileNameWithoutExtension(sTemplate) & """", _TexteEcraserModele, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    RaiseEvent TemplateClick(sender, New ButtonTemplateEventArgs(sTemplate, ButtonTemplateEventArgs.EnumAction.Save))
                End If
            Else
                RaiseEvent TemplateClick(sender, New ButtonTemplateEventArgs(sTemplate, ButtonTemplateEventArgs.EnumAction.Save))
                ' The rebuild happens right after the event, so a file appears in the list only if
                ' the handler has written it before returning.
                GenererMenuModele()
            End If
        ElseIf tsmi.OwnerItem Is tsmiSupprimer Then
            Try
                If MessageBox.Show(_TexteMessageSupprimerModele & vbNewLine & vbNewLine & """" & Path.GetFileNameWithoutExtension(sTemplate) & """", _TexteSupprimerModele, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    File.Delete(sTemplate)
                End If
            Catch ex As Exception
                ' A failed delete is reported to the user, not thrown, and the list is still
                ' rebuilt below.
                MessageBox.Show(ex.Message, _TexteSupprimerModele, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            GenererMenuModele()
        End If
    End Sub

    Private Sub cmsFichierModele_Opening(sender As Object, e As CancelEventArgs) Handles cmsFichierModele.Opening
        If cmsFichierModele.OwnerItem Is tsmiSauvegarder Then
            tssSeparateur.Visible = True
            tsmiNouveauModele.Visible = True
        ElseIf cmsFichierModele.Items.Count = 2 Then
            e.Cancel = True
        Else
            tssSeparateur.Visible = False
            tsmiNouveauModele.Visible = False
        End If
    End Sub

    Private Function VerifierNomFichier(Fichier As String) As String
        Dim i As Integer
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars()
        Dim strb As New StringBuilder(Fichier.Trim)

        ' Characters are removed back to front, so deleting one does not shift the indexes still
        ' to be checked. Only the ends are trimmed, and before removal: " ? " gives "".
        For i = strb.Length - 1 To 0 Step -1
            If invalidChars.Contains(strb.Chars(i)) Then
                strb.Remove(i, 1)
            End If
        Next

        Return strb.ToString
    End Function
#End Region

End Class
