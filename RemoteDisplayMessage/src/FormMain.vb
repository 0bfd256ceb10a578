' Runs a remote message console: it connects over TCP, sends "$"-prefixed command lines (normal,
' urgent and hidden messages, and line clearing), keeps saved messages in a text file, and shows
' the message and yellow-flag logs of the current race from a watched folder. Initialisation loads
' the settings, builds the language menu, fills the saved-message list and calls EtatConnexion,
' which either opens the connection or sends the registration frame; ConnectionChanged calls
' EtatConnexion again. A received "$5;guid" frame sets the race id, and ChangementCourse then
' reloads both grids on the UI thread and re-targets the FileSystemWatcher. MesParametres is the
' shared state: every part reads it, several parts change it, and it is written back only when the
' form closes.
Imports Syvivex
Imports Syvivex.MyNetwork
Imports Syvivex.MyTrace

Public Class FormMain
    ''' <summary>
    ''' Initialisation runs before the two global exception handlers are attached, so an exception
    ''' raised while it runs is not routed through them.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.Initialisation()

        ' Traitement des erreurs non catchées
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf Application_UnhandledException
        ' Application.ThreadException receives exceptions from the UI message loop;
        ' AppDomain.UnhandledException receives the rest, such as those from other threads.
        AddHandler Application.ThreadException, AddressOf Application_ThreadException

    End Sub

    ''' <summary>
    ''' Both global handlers only log, because AfficherMessageBox keeps its default of False.
    ''' </summary>
    Private Sub Application_UnhandledException(sender As Object, e As UnhandledExceptionEventArgs)

        EcrireException(DirectCast(e.ExceptionObject, System.Exception))

    End Sub

    Private Sub Application_ThreadException(sender As Object, e As System.Threading.ThreadExceptionEventArgs)

        EcrireException(e.Exception)

    End Sub

    ''' <summary>
    ''' Always logs through TraceApp; only when AfficherMessageBox is True does it also show a
    ''' localized box with the failing method's name, the message and the stack trace.
    ''' </summary>
    Public Sub EcrireException(ex As Exception, Optional AfficherMessageBox As Boolean = False)

        TraceApp.Ecrire(ex)

        If AfficherMessageBox = True Then

            MessageBox.Show(My.Resources.lang.MsgErreurSurvenue + vbCrLf +
                            My.Resources.lang.MsgErreurSurvenue2 + vbCrLf + vbCrLf +
                            ex.TargetSite.Name + vbCrLf +
                            ex.Message + vbCrLf +
                            ex.StackTrace,
                            My.Resources.lang.Erreur,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Builds the language drop-down from two parallel arrays read together by index i, so
    ''' CodeLangues must follow the order of NomLangues and be at least as long. Each item's Tag
    ''' holds its language code for Langue_Click.
    ''' </summary>
    Private Sub AfficherLanguesDisponible()

        Dim CodeLangues As String()
        Dim NomLangues As String()

        Dim ActionLangue As ToolStripMenuItem
        Dim Drapeau As Bitmap

        'Récupération de la liste des langues disponibles
        CodeLangues = MyFunctions.Langue.ObtenirLangues()
        NomLangues = MyFunctions.Langue.ObtenirNomLangues()

        'Ajout des langues disponibles
        tsmiLangue.DropDownItems.Clear()
        ' For code "fr" the flag resource looked up is "Langue_fr16x16". A missing resource gives
        ' Nothing, and a failed cast is caught and also gives Nothing, so that item shows its text
        ' without an icon.
        For i As Integer = 0 To NomLangues.Length - 1

            Try
                'Récupération du drapeau de la langue
                Drapeau = DirectCast(My.Resources.Resources.ResourceManager.GetObject("Langue_" + CodeLangues(i) + "16x16"), Bitmap)
            Catch ex As Exception
                Drapeau = Nothing
            End Try

            ActionLangue = New ToolStripMenuItem(NomLangues(i), Drapeau, AddressOf Langue_Click)
            ActionLangue.Tag = CodeLangues(i)
            tsmiLangue.DropDownItems.Add(ActionLangue)

        Next

    End Sub

    ''' <summary>
    ''' The UI culture must change before AfficherTexteCulture runs, so that every My.Resources.lang
    ''' lookup there returns the text of the new language.
    ''' </summary>
    Private Sub ChangerLangue()

        Dim Drapeau As Bitmap

        My.Application.ChangeUICulture(Me.MesParametres.Langue)

        'Affichage du drapeau de la langue actuelle
        Try
            'Récupération du drapeau de la langue
            Drapeau = DirectCast(My.Resources.Resources.ResourceManager.GetObject("Langue_" + Me.MesParametres.Langue + "16x16"), Bitmap)
        Catch ex As Exception
            Drapeau = Nothing
        End Try
        tsmiLangue.Image = Drapeau

        'Changement de la langue du texte
        Me.AfficherTexteCulture()

    End Sub

    ''' <summary>
    ''' The language is stored only in MesParametres here; it reaches disk when EcrireParametres
    ''' runs at close.
    ''' </summary>
    Private Sub Langue_Click(sender As Object, e As EventArgs)

        Dim ActionLangue As ToolStripMenuItem

        ActionLangue = CType(sender, ToolStripMenuItem)

        'Récupère le code de la langue
        Me.MesParametres.Langue = ActionLangue.Tag.ToString

        'Changer la langue
        Me.ChangerLangue()

    End Sub

    ''' <summary>
    ''' Connection changes are routed to EtatConnexion, which moves itself onto the UI thread when
    ''' needed.
    ''' </summary>
    Private Sub MonClientTcp_ChangementConnexion(sender As Object, e As EventArgs) Handles MonClientTcp.ConnectionChanged

        Me.EtatConnexion()

    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses attach to the instance assigned in
    ''' Initialisation.
    ''' </summary>
    Public WithEvents MonClientTcp As ClientTcp

    ''' <summary>
    ''' Scans the client buffer for frames that start at '$' and end at LF. The substring drops the
    ''' '$' and the CR before the LF, so "$5;abc" + CRLF gives DebutTrame 0, FinTrame 7, length
    ''' 7-0-2 = 5 and the text "5;abc", which splits into {"5","abc"}.
    ''' </summary>
    Private Sub MonClientTcp_DonneesRecues(sender As Object, e As IpEventArgs) Handles MonClientTcp.DataReceived

        Dim Buffer As String
        Dim Commande As String()
        Dim Index As Integer
        Dim DebutTrame As Integer
        Dim FinTrame As Integer

        'Récupération du buffer
        Buffer = Me.MonClientTcp.ObtenirBuffer

        ' -1 means not seen yet. A new '$' before any LF moves the start, so an earlier unfinished
        ' frame is dropped.
        DebutTrame = -1
        FinTrame = -1
        For Index = 0 To Buffer.Length - 1

            If Buffer(Index) = "$"c Then

                'Récupération de début de trame
                DebutTrame = Index

            ElseIf Buffer(Index) = ControlChars.Lf Then

                'Récupération de fin de trame
                FinTrame = Index

                ' An LF with no '$' before it yields no command, but it still counts as consumed
                ' data for the removal below.
                If DebutTrame <> -1 Then

                    'Récupération d'un trame valide
                    Commande = Buffer.Substring(DebutTrame + 1, FinTrame - DebutTrame - 2).Split(";"c)

                    ' CStr of the enum gives "5", so only message frames with exactly one field
                    ' after the type are handled; all other frames are ignored.
                    If Commande(0) = CStr(EnumTypeTrameClient.Message) AndAlso Commande.Length = 2 Then

                        Try

                            ' A field that is not a valid Guid sets the race to Guid.Empty instead
                            ' of keeping the previous one.
                            Me.MesParametres.IdCourse = New Guid(Commande(1))

                        Catch ex As Exception

                            Me.MesParametres.IdCourse = Guid.Empty

                        End Try

                        ' BeginInvoke queues ChangementCourse on the form's thread and returns at
                        ' once, so the grid and watcher updates never run inside this handler.
                        Me.BeginInvoke(New DelegateChangementCourse(AddressOf Me.ChangementCourse))

                    End If

                End If

            End If

        Next Index

        'Suppression des données traitées
        If FinTrame <> -1 Then
            ' Removes everything up to and including the last LF, so a trailing incomplete frame
            ' waits for more data: for "$5;x" + CRLF + "$5;y", FinTrame is 5, six characters go
            ' and "$5;y" stays.
            Me.MonClientTcp.SupprimerBuffer(0, FinTrame + 1)
        End If

    End Sub

    ''' <summary>
    ''' Codes are sent as decimal text right after '$'. This form uses only ConnexionMessage (4),
    ''' which it sends, and Message (5), which it sends and receives.
    ''' </summary>
    Public Enum EnumTypeTrameClient As Integer

        ConnexionCanalTv = 0
        ConnexionTracking = 1
        Drapeau = 2
        ConnexionBroadcast = 3
        ConnexionMessage = 4
        Message = 5

    End Enum

    Public Delegate Sub DelegateEtatConnexion()

    ''' <summary>
    ''' The status bar always shows the configured endpoint. The client counts as connected only if
    ''' it is connected to exactly the configured address and port; then "$4" + CRLF registers it as
    ''' a message client. Otherwise OuvrirConnexion targets the configured endpoint, so after the
    ''' settings change a client still attached to the old server is switched over. Errors are
    ''' logged as warnings only.
    ''' </summary>
    Private Sub EtatConnexion()

        Try
            ' Off the UI thread, the method queues itself and returns, so the controls are only
            ' touched on the form's thread.
            If Me.InvokeRequired Then

                Me.BeginInvoke(New DelegateEtatConnexion(AddressOf Me.EtatConnexion))

            Else

                Me.tsslConnexionReseauValeur.Text = Me.MesParametres.AdresseIP + ":" + CStr(Me.MesParametres.Port)

                If Me.MonClientTcp.Connecte AndAlso Me.MesParametres.AdresseIP = Me.MonClientTcp.IpDistante AndAlso Me.MesParametres.Port = Me.MonClientTcp.PortDistant Then

                    'Connecté
                    Me.tsslConnexionReseauValeur.Image = My.Resources.ConnexionValide16x16

                    'Envoyer la trame de connexion
                    Me.MonClientTcp.EnvoyerDonnees("$" + CStr(EnumTypeTrameClient.ConnexionMessage) + vbCrLf)

                Else

                    'Non connecté
                    Me.tsslConnexionReseauValeur.Image = My.Resources.ConnexionInvalide16x16

                    'Connecte
                    Me.MonClientTcp.OuvrirConnexion(Me.MesParametres.AdresseIP, Me.MesParametres.Port, 0)

                End If

            End If

        Catch ex As Exception

            TraceApp.Ecrire(TraceLevel.Warning, ex)

        End Try

    End Sub

    Public Delegate Sub DelegateChangementCourse()

    ''' <summary>
    ''' Histories are reloaded before the watcher is re-armed, because both use the IdCourse just
    ''' received.
    ''' </summary>
    Private Sub ChangementCourse()

        ' The race the display names is kept even before its logs exist in the folder.
        Me.AfficherHistoriques(False)

        ' The watcher filter includes IdCourse, so it must be reset after each race change, or
        ' changes to the new race's files would be missed.
        Me.ActiverEcouteFichier()

    End Sub

    ''' <summary>
    ''' Holds the language, endpoint, folders and current race. It is set by Initialisation, changed
    ''' by the menus, by received frames and by AfficherHistoriques, and saved in FormClosing.
    ''' </summary>
    Public MesParametres As Parametres

    ''' <summary>
    ''' Settings must exist before anything else runs. The language is applied before
    ''' AfficherListeMessages so the placeholder item is localized, and EtatConnexion comes last
    ''' because it needs MonClientTcp and may start connecting. Histories wait for the Load event.
    ''' </summary>
    Private Sub Initialisation()

        Me.MesParametres = Parametres.Lire

        Me.MonClientTcp = New ClientTcp

        'Traduction de l'interface
        Me.AfficherLanguesDisponible()
        Me.ChangerLangue()

        'Lire les paramètres
        Me.LireParametres()

        'Afficher la liste des messages
        Me.AfficherListeMessages()

        'Affichage de l'état de la connexion
        Me.EtatConnexion()

    End Sub

    Private Sub LireParametres()

        'Cette focntion est utile si d'autre paramètres que ceux enregistrés sont nécessaires

    End Sub

    ''' <summary>
    ''' Called only from FormClosing, so settings changed during the session reach disk only on a
    ''' close that goes ahead.
    ''' </summary>
    Private Sub EcrireParametres()

        Parametres.Ecrire(Me.MesParametres)

    End Sub

    ''' <summary>
    ''' The title joins the assembly name, the company and a three-part version (major.minor.build).
    ''' Each control that shows text must be set here to follow a language change.
    ''' </summary>
    Private Sub AfficherTexteCulture()

        'Afficher le texte de la culture actuelle
        Me.Text = My.Application.Info.AssemblyName + " - " + My.Application.Info.CompanyName + " (" + My.Application.Info.Version.ToString(3) + ")"

        'Affichage
        Me.tsmiParametres.Text = My.Resources.lang.Parametres
        Me.tsmiConnexionReseau.Text = My.Resources.lang.ConnexionReseau
        Me.tsmiMessages.Text = My.Resources.lang.MessagesEnregistres
        Me.tsmiRepertoireMessages.Text = My.Resources.lang.RepertoireMessages
        Me.tsmiLangue.Text = My.Resources.lang.Langue

        Me.tpEnvoiMessage.Text = My.Resources.lang.EnvoyerMessage
        Me.gbEnvoiMessage.Text = My.Resources.lang.EnvoyerMessage
        Me.lblMessagesEnregistres.Text = My.Resources.lang.MessagesEnregistres + " :"
        Me.lblMessageEnvoyer.Text = My.Resources.lang.MessageEnvoyer + " :"
        Me.chkEnregistrerMessage.Text = My.Resources.lang.EnregistrerMessageApresEnvoi
        Me.btEnvoyer.Text = My.Resources.lang.Envoyer
        Me.btUrgent.Text = My.Resources.lang.Urgent
        Me.btCacher.Text = My.Resources.lang.Cacher
        Me.gbEffacerMessage.Text = My.Resources.lang.EffacerMessage
        Me.lblNumeroLigne.Text = My.Resources.lang.NumeroLigne + " :"
        Me.btEffacerLigne.Text = My.Resources.lang.Effacer

        Me.ttInfoBulle.SetToolTip(Me.btEnvoyer, My.Resources.lang.EnvoyerMessage + " (" + My.Resources.lang.ToucheEntree + ")")
        Me.ttInfoBulle.SetToolTip(Me.btUrgent, My.Resources.lang.EnvoyerMessageUrgent + " (CTRL+U)")
        Me.ttInfoBulle.SetToolTip(Me.btCacher, My.Resources.lang.EnvoyerMessageCacher + " (CTRL+H)")
        Me.ttInfoBulle.SetToolTip(Me.btEffacerLigne, My.Resources.lang.EffacerMessage)

        Me.tpHistoriqueMessages.Text = My.Resources.lang.HistoriqueMessages
        Me.gbHistoriqueMessages.Text = My.Resources.lang.HistoriqueMessages
        Me.colHistoriqueMessagesHeure.HeaderText = My.Resources.lang.Heure
        Me.colHistoriqueMessagesType.HeaderText = My.Resources.lang.Type
        Me.colHistoriqueMessagesMessage.HeaderText = My.Resources.lang.Message
        Me.ttInfoBulle.SetToolTip(Me.btEnregistrerSousHistoriqueMessages, My.Resources.lang.EnregistrerSous)

        Me.tpHistoriqueTemps.Text = My.Resources.lang.HistoriqueTemps
        Me.gbHistoriqueTemps.Text = My.Resources.lang.HistoriqueTemps
        Me.colHistoriqueTempsHeure.HeaderText = My.Resources.lang.Heure
        Me.colHistoriqueTempsSecteur.HeaderText = My.Resources.lang.Secteur
        Me.colHistoriqueTempsInfo.HeaderText = My.Resources.lang.Info
        Me.ttInfoBulle.SetToolTip(Me.btEnregistrerSousHistoriqueTemps, My.Resources.lang.EnregistrerSous)

        Me.tsslConnexionReseau.Text = My.Resources.lang.ConnexionReseau + " :"

        Me.SaveFileDialog.Filter = My.Resources.lang.FichierTexte + " (*.txt)|*.txt"

    End Sub

    ''' <summary>
    ''' Index 0 of the combo is always a localized placeholder, and each line of the messages file
    ''' adds one item after it; a missing file leaves only the placeholder. The selection handler is
    ''' detached during the rebuild and reattached after the Try, so it is restored even when
    ''' reading fails, and failures are ignored.
    ''' </summary>
    Private Sub AfficherListeMessages()

        Dim Messages As String()

        'Enlever les évènements
        RemoveHandler Me.cbMessagesEnregistres.SelectedIndexChanged, AddressOf Me.cbMessagesEnregistres_SelectedIndexChanged

        Try

            'Lire la liste des messages enregistrés
            Messages = Nothing
            If System.IO.File.Exists(Me.MesParametres.FichierMessages) Then
                Messages = System.IO.File.ReadAllLines(Me.MesParametres.FichierMessages, System.Text.Encoding.UTF8)
            End If

            'Afficher le texte
            Me.cbMessagesEnregistres.Items.Clear()
            Me.cbMessagesEnregistres.Items.Add(My.Resources.lang.SelectionnerMessage)
            If Not IsNothing(Messages) Then Me.cbMessagesEnregistres.Items.AddRange(Messages)
            Me.cbMessagesEnregistres.SelectedIndex = 0

        Catch ex As Exception

        End Try

        'Ajouter les évènements
        AddHandler Me.cbMessagesEnregistres.SelectedIndexChanged, AddressOf Me.cbMessagesEnregistres_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Handles shortcuts at form level before the focused control sees them. Enter sends a normal
    ''' message, Ctrl+H a hidden one and Ctrl+U an urgent one, each by clicking its button;
    ''' returning True marks the key as handled.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        If keyData = Keys.Enter Then

            'Envoyer le message
            Me.btEnvoyer.PerformClick()

            Return True

        ElseIf keyData = (Keys.Control + Keys.H) Then

            Me.btCacher.PerformClick()

            Return True

        ElseIf keyData = (Keys.Control + Keys.U) Then

            Me.btUrgent.PerformClick()

            Return True

        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    ''' <summary>
    ''' The default True here lets startup pick the most recent race found in the folder. The
    ''' watcher is only started later, by ChangementCourse or the folder menu.
    ''' </summary>
    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.AfficherHistoriques()

    End Sub

    ''' <summary>
    ''' Asks for confirmation only when the user closes the form, with No as the default; other
    ''' close reasons skip the question.
    ''' </summary>
    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then

            If MessageBox.Show(My.Resources.lang.MsgQuitterLogiciel,
                               My.Resources.lang.Question,
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then

                e.Cancel = True

            End If

        End If

        'Fermer la connexion
        If Not e.Cancel Then

            Me.EcrireParametres()

            ' ConnectionChanged is detached before closing, so the disconnect cannot run
            ' EtatConnexion and open a new connection.
            RemoveHandler MonClientTcp.ConnectionChanged, AddressOf MonClientTcp_ChangementConnexion

            Me.MonClientTcp.FermerConnexion()

        End If

    End Sub

    ''' <summary>
    ''' On OK, EtatConnexion compares the client with MesParametres and reconnects if they differ.
    ''' </summary>
    Private Sub tsmiConnexionReseau_Click(sender As Object, e As EventArgs) Handles tsmiConnexionReseau.Click

        'Déclaration des variables
        Dim F As FormConnexionReseau
        Dim Resultat As DialogResult

        F = New FormConnexionReseau
        Resultat = F.ShowDialog

        If Resultat = Windows.Forms.DialogResult.OK Then

            Me.EtatConnexion()

        End If

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        F.Close()
        F.Dispose()

    End Sub

    ''' <summary>
    ''' The combo is rebuilt only on OK; a cancelled dialog leaves it unchanged.
    ''' </summary>
    Private Sub tsmiMessages_Click(sender As Object, e As EventArgs) Handles tsmiMessages.Click

        'Déclaration des variables
        Dim F As FormMessagesEnregistres
        Dim Resultat As DialogResult

        F = New FormMessagesEnregistres
        Resultat = F.ShowDialog

        'Actualiser la liste des messages si non Annuler
        If Resultat = Windows.Forms.DialogResult.OK Then

            Me.AfficherListeMessages()

        End If

        F.Close()
        F.Dispose()

    End Sub

    ''' <summary>
    ''' The watcher is paused while the dialog is open. ActiverEcouteFichier then runs whether or
    ''' not the user picked a folder, and it turns the watcher off if the folder does not exist. On
    ''' OK, the new folder may yield a different most recent race.
    ''' </summary>
    Private Sub tsmiRepertoireMessages_Click(sender As Object, e As EventArgs) Handles tsmiRepertoireMessages.Click

        'Changer le répertoire des messages
        Me.FileSystemWatcher.EnableRaisingEvents = False

        Me.FolderBrowserDialog.SelectedPath = Me.MesParametres.RepertoireMessages
        If Me.FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            Me.MesParametres.RepertoireMessages = Me.FolderBrowserDialog.SelectedPath

            Me.AfficherHistoriques()

        End If

        Me.ActiverEcouteFichier()

    End Sub

    ''' <summary>
    ''' Index 0 is the placeholder, so only real saved messages are copied into the text box.
    ''' </summary>
    Private Sub cbMessagesEnregistres_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbMessagesEnregistres.SelectedIndexChanged

        If Me.cbMessagesEnregistres.SelectedIndex > 0 Then
            Me.txtMessage.Text = Me.cbMessagesEnregistres.SelectedItem.ToString
        End If

    End Sub

    ''' <summary>
    ''' Enter and Tab never reach the text box as input; Enter is turned into a send by
    ''' ProcessCmdKey.
    ''' </summary>
    Private Sub txtMessage_KeyDown(sender As Object, e As KeyEventArgs) Handles txtMessage.KeyDown

        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then

            e.SuppressKeyPress = True

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all three buttons, and the sender picks the type. Semicolons are removed
    ''' because they separate fields: "Pit; lane" becomes "$5;NORMAL;Pit lane" + CRLF. The same
    ''' line, CRLF included, is what gets appended to the messages file.
    ''' </summary>
    Private Sub btEnvoyer_Click(sender As Object, e As EventArgs) Handles btEnvoyer.Click, btCacher.Click, btUrgent.Click

        Dim TypeMessage As String
        Dim Message As String

        'Définir le type d'envoi
        If sender Is Me.btEnvoyer Then

            TypeMessage = "NORMAL"

        ElseIf sender Is Me.btUrgent Then

            TypeMessage = "URGENT"

        Else

            TypeMessage = "HIDDEN"

        End If

        Message = Me.txtMessage.Text.Replace(";", "") + vbCrLf

        'Envoyer la trame de message
        Me.MonClientTcp.EnvoyerDonnees("$" + CStr(EnumTypeTrameClient.Message) + ";" + TypeMessage + ";" + Message)

        'Enregistrer le message si demandé
        If Me.chkEnregistrerMessage.Checked = True Then

            System.IO.File.AppendAllText(Me.MesParametres.FichierMessages, Message, System.Text.Encoding.UTF8)

            Me.AfficherListeMessages()

        End If

        'Effacer l'emplacement du message actuel
        RemoveHandler Me.cbMessagesEnregistres.SelectedIndexChanged, AddressOf Me.cbMessagesEnregistres_SelectedIndexChanged
        ' Resets the combo to the placeholder without running the handler, so the text box keeps
        ' the text just sent.
        Me.cbMessagesEnregistres.SelectedIndex = 0
        AddHandler Me.cbMessagesEnregistres.SelectedIndexChanged, AddressOf Me.cbMessagesEnregistres_SelectedIndexChanged

        ' Saving applies to one send only, so the box is unchecked after each message.
        Me.chkEnregistrerMessage.Checked = False

    End Sub

    ''' <summary>
    ''' Sends a clear command for the chosen line: a value of 3 gives "$5;CLEAR;3" + CRLF.
    ''' </summary>
    Private Sub btEffacerLigne_Click(sender As Object, e As EventArgs) Handles btEffacerLigne.Click

        'Envoyer la trame de message
        Me.MonClientTcp.EnvoyerDonnees("$" + CStr(EnumTypeTrameClient.Message) + ";CLEAR;" + CStr(Me.numEffacerLigne.Value) + vbCrLf)

    End Sub

    ''' <summary>
    ''' Watches the messages folder for write-time changes to files named "&lt;IdCourse&gt;*.txt". A
    ''' folder that does not exist turns the watcher off instead of setting an invalid Path.
    ''' </summary>
    Private Sub ActiverEcouteFichier()

        If System.IO.Directory.Exists(Me.MesParametres.RepertoireMessages) Then

            With Me.FileSystemWatcher

                .Filter = Me.MesParametres.IdCourse.ToString + "*.txt"
                .Path = Me.MesParametres.RepertoireMessages
                'Écouter le changement du fichier
                .NotifyFilter = IO.NotifyFilters.LastWrite
                .EnableRaisingEvents = True

            End With

        Else

            Me.FileSystemWatcher.EnableRaisingEvents = False

        End If

    End Sub

    ''' <summary>
    ''' Each change rereads the whole matching file. A name containing "Messages" refreshes the
    ''' message grid and one containing "YellowFlag" refreshes the times grid; any other name is
    ''' ignored.
    ''' </summary>
    Private Sub FileSystemWatcher_Changed(sender As Object, e As IO.FileSystemEventArgs) Handles FileSystemWatcher.Changed

        Dim NomFichier As String

        NomFichier = IO.Path.GetFileNameWithoutExtension(e.FullPath)

        If NomFichier.Contains(NOM_FICHIER_MESSAGES) Then

            'Afficher l'historique messages
            Me.AfficherHistoriquesMessages(e.FullPath)

        ElseIf NomFichier.Contains(NOM_FICHIER_DRAPEAU_JAUNE) Then

            'Afficher l'historique temps
            Me.AfficherHistoriquesTemps(e.FullPath)

        End If

    End Sub

    ''' <summary>
    ''' The expected files are "&lt;folder&gt;\&lt;IdCourse&gt;_Messages.txt" and
    ''' "&lt;folder&gt;\&lt;IdCourse&gt;_YellowFlag.txt". When a search happens, the newest .txt in
    ''' the folder sets Heure. IdCourse changes only when that file's name has '_' at position 32 or
    ''' later and the text before it parses as a Guid, so a newer file with another name keeps the
    ''' race found so far.
    ''' </summary>
    Private Sub AfficherHistoriques(Optional RechercherDerniereCourse As Boolean = True)

        Dim Fichiers As String()
        Dim LastWriteTimeUtc As DateTime
        Dim Heure As DateTime = DateTime.MinValue
        Dim FichierMessages As String
        Dim FichierTemps As String
        Dim Index As Integer
        Dim IndexDeBarre As Integer
        Dim IdCourseChaine As String

        'Afficher l'historique depuis le repertoire
        'Si le fichier de message existe alors ne pas le rechercher dans le repertoire
        FichierMessages = Me.MesParametres.RepertoireMessages + "\" + Me.MesParametres.IdCourse.ToString + "_" + NOM_FICHIER_MESSAGES + ".txt"
        FichierTemps = Me.MesParametres.RepertoireMessages + "\" + Me.MesParametres.IdCourse.ToString + "_" + NOM_FICHIER_DRAPEAU_JAUNE + ".txt"

        ' The folder is searched only when asked, when it exists and when neither file for the
        ' current race exists there.
        If RechercherDerniereCourse AndAlso
           System.IO.Directory.Exists(Me.MesParametres.RepertoireMessages) AndAlso
           Not System.IO.File.Exists(FichierMessages) AndAlso
           Not System.IO.File.Exists(FichierTemps) Then

            'Rechercher le dernier fichier de message
            Fichiers = System.IO.Directory.GetFiles(Me.MesParametres.RepertoireMessages, "*.txt")
            For Index = 0 To Fichiers.Length - 1

                LastWriteTimeUtc = System.IO.Directory.GetLastWriteTimeUtc(Fichiers(Index))

                If LastWriteTimeUtc > Heure Then

                    Heure = LastWriteTimeUtc

                    IdCourseChaine = System.IO.Path.GetFileNameWithoutExtension(Fichiers(Index))

                    IndexDeBarre = IdCourseChaine.IndexOf("_"c)
                    ' A Guid is 32 hex digits without hyphens or 36 with them, so a shorter prefix
                    ' cannot be a race id.
                    If IndexDeBarre <> -1 AndAlso IndexDeBarre >= 32 Then

                        Try

                            'Extraire le numéro de la course
                            Me.MesParametres.IdCourse = New Guid(IdCourseChaine.Substring(0, IndexDeBarre))

                        Catch ex As Exception

                        End Try

                    End If

                End If

            Next

            'Affichage du fichier de message de la course courante
            FichierMessages = Me.MesParametres.RepertoireMessages + "\" + Me.MesParametres.IdCourse.ToString + "_" + NOM_FICHIER_MESSAGES + ".txt"
            ' The paths are rebuilt because the search may have changed IdCourse.
            FichierTemps = Me.MesParametres.RepertoireMessages + "\" + Me.MesParametres.IdCourse.ToString + "_" + NOM_FICHIER_DRAPEAU_JAUNE + ".txt"

        End If

        ' Both grids are always refreshed, and a missing file clears its grid.
        Me.AfficherHistoriquesMessages(FichierMessages)
        Me.AfficherHistoriquesTemps(FichierTemps)

    End Sub

    Public Const TAILLE_DEBUT_NOM_FICHIER As Integer = 17

    ''' <summary>
    ''' These name parts build the per-race file names and route watcher events.
    ''' </summary>
    Public Const NOM_FICHIER_MESSAGES As String = "Messages"
    Public TAILLE_NOM_FICHIER_MESSAGES As Integer = TAILLE_DEBUT_NOM_FICHIER + NOM_FICHIER_MESSAGES.Length

    Public Const NOM_FICHIER_DRAPEAU_JAUNE As String = "YellowFlag"
    Public TAILLE_NOM_FICHIER_TEMPS As Integer = TAILLE_DEBUT_NOM_FICHIER + NOM_FICHIER_DRAPEAU_JAUNE.Length

    ''' <summary>
    ''' Paths of the files now shown, or empty when none is shown; Save As copies from them.
    ''' </summary>
    Private _FichierHistoriqueMessages As String
    Private _FichierHistoriqueTemps As String

    ''' <summary>
    ''' Splits the file on CRLF and drops empty lines, then sizes the grid to the line count. A line
    ''' such as "12:00:01&lt;TAB&gt;URGENT&lt;TAB&gt;Text" fills its row; a line without exactly
    ''' three tab fields keeps whatever that row held. The grid then scrolls to the last row. Errors
    ''' are ignored, which can leave the grid partly filled.
    ''' </summary>
    Private Sub AfficherHistoriquesMessages(Fichier As String)

        Dim Lignes As String()
        Dim Index As Integer

        Try

            If System.IO.File.Exists(Fichier) Then

                Me._FichierHistoriqueMessages = Fichier
                Me.lblFichierHistoriqueMessages.Text = Fichier

                Lignes = MyFunctions.Fichier.LireTexte(Fichier, System.Text.Encoding.UTF8).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Me.dgvHistoriqueMessages.RowCount = Lignes.Length

                Dim Ligne As String()

                For Index = 0 To Lignes.Length - 1

                    Ligne = Lignes(Index).Split(vbTab)
                    If Ligne.Length = 3 Then

                        Me.dgvHistoriqueMessages.Rows(Index).Cells(0).Value = Ligne(0)
                        Me.dgvHistoriqueMessages.Rows(Index).Cells(1).Value = Ligne(1)
                        Me.dgvHistoriqueMessages.Rows(Index).Cells(2).Value = Ligne(2)

                    End If

                Next

                If Me.dgvHistoriqueMessages.RowCount <> 0 Then

                    Me.dgvHistoriqueMessages.FirstDisplayedScrollingRowIndex = Me.dgvHistoriqueMessages.RowCount - 1

                End If

            Else

                Me._FichierHistoriqueMessages = ""
                Me.lblFichierHistoriqueMessages.Text = ""
                Me.dgvHistoriqueMessages.RowCount = 0

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same parsing as AfficherHistoriquesMessages, applied to the yellow-flag file, with the
    ''' fields placed under time, sector and info.
    ''' </summary>
    Private Sub AfficherHistoriquesTemps(Fichier As String)

        Dim Lignes As String()
        Dim Index As Integer

        Try

            If System.IO.File.Exists(Fichier) Then

                Me._FichierHistoriqueTemps = Fichier
                Me.lblFichierHistoriqueTemps.Text = Fichier

                Lignes = MyFunctions.Fichier.LireTexte(Fichier, System.Text.Encoding.UTF8).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Me.dgvHistoriqueTemps.RowCount = Lignes.Length

                Dim Ligne As String()

                For Index = 0 To Lignes.Length - 1

                    Ligne = Lignes(Index).Split(vbTab)
                    If Ligne.Length = 3 Then

                        Me.dgvHistoriqueTemps.Rows(Index).Cells(0).Value = Ligne(0)
                        Me.dgvHistoriqueTemps.Rows(Index).Cells(1).Value = Ligne(1)
                        Me.dgvHistoriqueTemps.Rows(Index).Cells(2).Value = Ligne(2)

                    End If

                Next

                If Me.dgvHistoriqueTemps.RowCount <> 0 Then

                    Me.dgvHistoriqueTemps.FirstDisplayedScrollingRowIndex = Me.dgvHistoriqueTemps.RowCount - 1

                End If

            Else

                Me._FichierHistoriqueTemps = ""
                Me.lblFichierHistoriqueTemps.Text = ""
                Me.dgvHistoriqueTemps.RowCount = 0

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the file currently shown in the chosen grid and overwrites the target. An empty path
    ''' fails File.Exists, so nothing is copied and no message is shown; copy errors are shown in a
    ''' message box.
    ''' </summary>
    Private Sub btEnregistrerSous_Click(sender As Object, e As EventArgs) Handles btEnregistrerSousHistoriqueMessages.Click, btEnregistrerSousHistoriqueTemps.Click

        If Me.SaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            Try

                If sender Is Me.btEnregistrerSousHistoriqueMessages Then

                    If System.IO.File.Exists(Me._FichierHistoriqueMessages) Then
                        System.IO.File.Copy(Me._FichierHistoriqueMessages, Me.SaveFileDialog.FileName, True)
                    End If

                Else

                    If System.IO.File.Exists(Me._FichierHistoriqueTemps) Then
                        System.IO.File.Copy(Me._FichierHistoriqueTemps, Me.SaveFileDialog.FileName, True)
                    End If

                End If

            Catch ex As Exception

                MessageBox.Show(ex.Message)

            End Try

        End If

    End Sub

End Class
