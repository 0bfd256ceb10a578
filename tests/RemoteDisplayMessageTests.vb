' Drives the real main form on the shared UI thread from Outils, with an Afficheur acting as the
' remote display over TCP. Each test writes a Parametres file that points at its own history
' folder and at the display's port. Demarrer then rebuilds the default FormMain instance, shows it
' and expects "$4" as the first line. A modal dialog is answered by calling Repondre before the
' click that opens it, because that click returns only once the dialog closes. Parallel runs are
' disabled because the settings file, the default form instance and the UI thread are shared.
Imports System.IO
Imports RemoteDisplayMessage
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Le programme tel qu'il se lance : l'instance par défaut de FormMain, ses paramètres lus depuis
''' Parametres.xml, et un afficheur TCP local.
''' </summary>
Public Class RemoteDisplayMessageTests

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own history folder
    ''' and histories never mix.
    ''' </summary>
    Private ReadOnly Repertoire As String = NouveauRepertoire()

    Private Function Demarrer(A As Afficheur, Optional IdCourse As Guid = Nothing) As FormMain
        Parametres.Ecrire(New Parametres With {.Port = A.Port, .IdCourse = IdCourse,
                                               .RepertoireMessages = Repertoire,
                                               .FichierMessages = Path.Combine(Repertoire, "Messages.txt")})
        ' Une fenêtre ou une réponse laissée par un test en échec est écartée.
        OublierReponses()
        ' Assigning Nothing disposes the previous default instance, so the read on the next line
        ' creates a fresh FormMain from the settings just written.
        RemoteDisplayMessage.My.MyProject.Forms.FormMain = Nothing
        Dim F As FormMain = RemoteDisplayMessage.My.MyProject.Forms.FormMain
        F.Show()
        ' Passing True pumps window messages while waiting, because the form and this fake display
        ' share the same thread.
        A.Accepter(True)
        Assert.Equal("$4", A.Lire(True))
        Return F
    End Function

    Private Sub Fermer(F As FormMain)
        ' The confirmation box opens inside Close, so the Yes answer has to be registered first.
        RepondreMessageBox("Yes")
        F.Close()
        Assert.True(Attendre(Function() F.IsDisposed))
    End Sub

    Private Sub EcrireHistorique(IdCourse As Guid, Nom As String, ParamArray Lignes As String())
        ' Files are named <course>_<kind>.txt and hold one CRLF-terminated line per entry. The
        ' tests below separate the fields with tabs.
        File.WriteAllText(Path.Combine(Repertoire, IdCourse.ToString & "_" & Nom & ".txt"), String.Join(vbCrLf, Lignes) & vbCrLf)
    End Sub

    <Fact>
    Public Sub Demarrage_LitLesParametresEtSeConnecte()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      Assert.Equal("127.0.0.1:" & A.Port, F.tsslConnexionReseauValeur.Text)
                      ' The connection and the status text follow the settings written by
                      ' Demarrer.
                      Assert.True(F.MonClientTcp.Connecte)
                      Assert.Equal("Envoyer", F.btEnvoyer.Text)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EnvoiMessage_EntreeCtrlUCtrlH_EnvoieLesTroisTypesSansPointVirgule()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      F.txtMessage.Text = "Box; lap 3"
                      ' ProcessCmdKey is invoked by reflection with an empty Message, so only the
                      ' key chooses the type: Enter gives NORMAL, Ctrl+U URGENT and Ctrl+H HIDDEN.
                      ' The semicolon is stripped from the text, so "Box; lap 3" goes out as "Box
                      ' lap 3" and cannot be mistaken for a field separator.
                      Appeler(F, "ProcessCmdKey", New Message, Keys.Enter)
                      Assert.Equal("$5;NORMAL;Box lap 3", A.Lire(True))
                      Appeler(F, "ProcessCmdKey", New Message, Keys.Control Or Keys.U)
                      Assert.Equal("$5;URGENT;Box lap 3", A.Lire(True))
                      Appeler(F, "ProcessCmdKey", New Message, Keys.Control Or Keys.H)
                      Assert.Equal("$5;HIDDEN;Box lap 3", A.Lire(True))
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EnregistrerApresEnvoi_PuisChoisirLeMessageEnregistre()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      F.txtMessage.Text = "Drapeau rouge"
                      F.chkEnregistrerMessage.Checked = True
                      F.btEnvoyer.PerformClick()
                      Assert.Equal("$5;NORMAL;Drapeau rouge", A.Lire(True))
                      ' Saving writes the text as one CRLF-ended line, clears the checkbox and
                      ' returns the combo box to its prompt at index 0.
                      Assert.Equal("Drapeau rouge" & vbCrLf, File.ReadAllText(F.MesParametres.FichierMessages))
                      Assert.False(F.chkEnregistrerMessage.Checked)
                      Assert.Equal(0, F.cbMessagesEnregistres.SelectedIndex)

                      F.txtMessage.Text = ""
                      ' Index 1 is the first saved message after the prompt, and choosing it
                      ' copies the message into txtMessage.
                      F.cbMessagesEnregistres.SelectedIndex = 1
                      Assert.Equal("Drapeau rouge", F.txtMessage.Text)
                      ' L'invite (index 0) laisse le texte saisi.
                      F.cbMessagesEnregistres.SelectedIndex = 0
                      Assert.Equal("Drapeau rouge", F.txtMessage.Text)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EffacerLigne_EnvoieClearAvecLeNumero()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      F.numEffacerLigne.Value = 3
                      F.btEffacerLigne.PerformClick()
                      ' The spinner value goes out as the third field, so 3 gives "$5;CLEAR;3".
                      Assert.Equal("$5;CLEAR;3", A.Lire(True))
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DialogueConnexion_OKReconnecteAnnulerNeChangeRien()
        Using A As New Afficheur, A2 As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      ' Cancel keeps the current port even though the dialog's value was changed
                      ' to A2's.
                      Repondre(Of FormConnexionReseau)(Sub(D)
                                                            Assert.Equal("127.0.0.1", D.ipAdresseIp.Value.ToString)
                                                            D.numPort.Value = A2.Port
                                                            D.btAnnuler.PerformClick()
                                                        End Sub)
                      F.tsmiConnexionReseau.PerformClick()
                      Assert.Equal(A.Port, F.MesParametres.Port)

                      Repondre(Of FormConnexionReseau)(Sub(D)
                                                            D.numPort.Value = A2.Port
                                                            D.btOK.PerformClick()
                                                        End Sub)
                      F.tsmiConnexionReseau.PerformClick()
                      Assert.Equal(A2.Port, F.MesParametres.Port)
                      ' OK saves the new port and reconnects: A2 receives the opening "$4", and
                      ' the status bar shows the new endpoint.
                      A2.Accepter(True)
                      Assert.Equal("$4", A2.Lire(True))
                      Assert.Equal("127.0.0.1:" & A2.Port, F.tsslConnexionReseauValeur.Text)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DialogueMessagesEnregistres_OKEcritAnnulerNon()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      File.WriteAllText(F.MesParametres.FichierMessages, "Un" & vbCrLf & "Deux" & vbCrLf)
                      Repondre(Of FormMessagesEnregistres)(Sub(D)
                                                                Assert.Equal({"Un", "Deux"}, D.txtMessages.Lines)
                                                                D.txtMessages.Text = "Trois"
                                                                D.btAnnuler.PerformClick()
                                                            End Sub)
                      F.tsmiMessages.PerformClick()
                      ' Cancel leaves the messages file untouched even though the text box was
                      ' edited.
                      Assert.Equal("Un" & vbCrLf & "Deux" & vbCrLf, File.ReadAllText(F.MesParametres.FichierMessages))

                      Repondre(Of FormMessagesEnregistres)(Sub(D)
                                                                ' Blank lines are dropped on OK, so "Trois" CRLF
                                                                ' CRLF "Quatre" is saved as two lines. The combo box
                                                                ' is rebuilt with the prompt first.
                                                                D.txtMessages.Text = "Trois" & vbCrLf & vbCrLf & "Quatre"
                                                                D.btOK.PerformClick()
                                                            End Sub)
                      F.tsmiMessages.PerformClick()
                      Assert.Equal("Trois" & vbCrLf & "Quatre" & vbCrLf, File.ReadAllText(F.MesParametres.FichierMessages))
                      Assert.Equal({"Sélectionner un message...", "Trois", "Quatre"}, F.cbMessagesEnregistres.Items.Cast(Of String).ToArray)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub MenuLangue_AnglaisTraduitLInterface()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      Dim Langues = F.tsmiLangue.DropDownItems.Cast(Of ToolStripItem).ToArray
                      ' Each language item carries its culture code in Tag. Clicking an item
                      ' stores the code in the settings and retranslates the visible controls at
                      ' once.
                      Assert.Equal({"fr", "en"}, Langues.Select(Function(L) L.Tag.ToString).ToArray)
                      Assert.Equal({"Français", "English"}, Langues.Select(Function(L) L.Text).ToArray)
                      Langues(1).PerformClick()
                      Assert.Equal("en", F.MesParametres.Langue)
                      Assert.Equal("Send", F.btEnvoyer.Text)
                      Assert.Equal("Settings", F.tsmiParametres.Text)
                      Langues(0).PerformClick()
                      Assert.Equal("Envoyer", F.btEnvoyer.Text)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ChangementCourse_TrameDeLAfficheurRechargeLesHistoriquesEtLesSuit()
        Dim Precedente As Guid = Guid.NewGuid, Course As Guid = Guid.NewGuid
        ' Precedente has two messages, and Course has one message plus a YellowFlag file whose
        ' lines go to the second grid.
        EcrireHistorique(Precedente, "Messages", "09:00" & vbTab & "NORMAL" & vbTab & "Essais", "09:30" & vbTab & "NORMAL" & vbTab & "Fin")
        EcrireHistorique(Course, "Messages", "10:00" & vbTab & "NORMAL" & vbTab & "Départ")
        EcrireHistorique(Course, "YellowFlag", "10:01" & vbTab & "S2" & vbTab & "Jaune")
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A, Precedente)
                      Assert.Equal(2, F.dgvHistoriqueMessages.RowCount)
                      ' A "$5;<guid>" line from the display switches the course: the setting
                      ' follows, both grids reload from that course's files, and the watcher is
                      ' armed on them.
                      A.Envoyer("$5;" & Course.ToString & vbCrLf)
                      Assert.True(Attendre(Function() F.dgvHistoriqueMessages.RowCount = 1))
                      Assert.Equal(Course, F.MesParametres.IdCourse)
                      Assert.Equal("Départ", F.dgvHistoriqueMessages.Rows(0).Cells(2).Value)
                      Assert.Equal("S2", F.dgvHistoriqueTemps.Rows(0).Cells(1).Value)
                      Assert.True(F.FileSystemWatcher.EnableRaisingEvents)

                      ' Mise à jour en direct : une ligne ajoutée au journal s'affiche.
                      File.AppendAllText(Path.Combine(Repertoire, Course.ToString & "_YellowFlag.txt"), "10:05" & vbTab & "S3" & vbTab & "Jaune" & vbCrLf)
                      ' The appended line reaches the grid through the FileSystemWatcher event, so
                      ' the wait pumps messages until the second row shows up.
                      Assert.True(Attendre(Function() F.dgvHistoriqueTemps.RowCount = 2))
                      Assert.Equal("S3", F.dgvHistoriqueTemps.Rows(1).Cells(1).Value)

                      ' Une course dont le journal n'existe pas encore est gardée et surveillée.
                      Dim Nouvelle As Guid = Guid.NewGuid
                      ' A course with no files yet empties the grids but is still kept, and the
                      ' "<guid>*.txt" filter will catch its files once they are created.
                      A.Envoyer("$5;" & Nouvelle.ToString & vbCrLf)
                      Assert.True(Attendre(Function() F.dgvHistoriqueTemps.RowCount = 0))
                      Assert.Equal(Nouvelle, F.MesParametres.IdCourse)
                      Assert.Equal(Nouvelle.ToString & "*.txt", F.FileSystemWatcher.Filter)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Historiques_SansFichierPourLaCourse_LaPlusRecenteEstChoisie()
        Dim Ancienne As Guid = Guid.NewGuid, Recente As Guid = Guid.NewGuid
        EcrireHistorique(Ancienne, "Messages", "09:00" & vbTab & "NORMAL" & vbTab & "Ancienne")
        ' Backdating Ancienne's file by an hour makes Recente the most recently written history,
        ' so Demarrer, called without a course, settles on Recente.
        File.SetLastWriteTimeUtc(Path.Combine(Repertoire, Ancienne.ToString & "_Messages.txt"), Date.UtcNow.AddHours(-1))
        EcrireHistorique(Recente, "Messages", "11:00" & vbTab & "URGENT" & vbTab & "Récente", "", "ligne sans tabulation")
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      Assert.Equal(Recente, F.MesParametres.IdCourse)
                      ' Les lignes vides sont retirées ; une ligne sans trois champs reste vide.
                      Assert.Equal(2, F.dgvHistoriqueMessages.RowCount)
                      Assert.Equal("Récente", F.dgvHistoriqueMessages.Rows(0).Cells(2).Value)
                      Assert.Null(F.dgvHistoriqueMessages.Rows(1).Cells(0).Value)
                      ' Recente has no YellowFlag file, so the second grid stays empty and its
                      ' file label is blank.
                      Assert.Equal(0, F.dgvHistoriqueTemps.RowCount)
                      Assert.Equal("", F.lblFichierHistoriqueTemps.Text)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub EnregistrerSous_CopieLHistorique()
        Dim Course As Guid = Guid.NewGuid
        EcrireHistorique(Course, "Messages", "10:00" & vbTab & "NORMAL" & vbTab & "Départ")
        Dim Copie As String = Path.Combine(NouveauRepertoire(), "copie.txt")
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A, Course)
                      Repondre(Of Form)(Sub(D)
                                            ' The file name box of the save dialog is reached
                                            ' through its private fileNameComboBox field, and
                                            ' AcceptButton confirms as if OK were clicked.
                                            CType(Champ(F.SaveFileDialog, "fileNameComboBox"), ComboBox).Text = Copie
                                            D.AcceptButton.PerformClick()
                                        End Sub, "DialogForm")
                      F.tcMenu.SelectedTab = F.tpHistoriqueMessages
                      F.btEnregistrerSousHistoriqueMessages.PerformClick()
                      ' The saved copy must match the course's Messages file exactly.
                      Assert.Equal(File.ReadAllText(Path.Combine(Repertoire, Course.ToString & "_Messages.txt")), File.ReadAllText(Copie))
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub RepertoireMessages_OKRechargeLesHistoriquesEtArmeLaSurveillance()
        Dim Course As Guid = Guid.NewGuid
        EcrireHistorique(Course, "Messages", "10:00" & vbTab & "NORMAL" & vbTab & "Départ")
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A, Course)
                      ' Pointing the setting at an empty folder first proves that the reload comes
                      ' from the folder picked in the dialog. That folder brings back the one-row
                      ' history and the watcher filter.
                      F.MesParametres.RepertoireMessages = NouveauRepertoire()
                      Repondre(Of Form)(Sub(D)
                                            F.FolderBrowserDialog.SelectedPath = Repertoire
                                            D.AcceptButton.PerformClick()
                                        End Sub, "DialogForm")
                      F.tsmiRepertoireMessages.PerformClick()
                      Assert.Equal(Repertoire, F.MesParametres.RepertoireMessages)
                      Assert.True(F.FileSystemWatcher.EnableRaisingEvents)
                      Assert.Equal(Course.ToString & "*.txt", F.FileSystemWatcher.Filter)
                      Assert.Equal(1, F.dgvHistoriqueMessages.RowCount)
                      Fermer(F)
                  End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Fermeture_DemandeConfirmationEtEnregistreLesParametres()
        Using A As New Afficheur
            SurUi(Sub()
                      Dim F = Demarrer(A)
                      F.MesParametres.Langue = "en"
                      RepondreMessageBox("No")
                      F.Close()
                      Assert.False(F.IsDisposed)
                      ' No cancels the close: the form stays alive, and Parametres.xml still holds
                      ' the earlier language because nothing is written on a cancelled close.
                      Assert.Equal("fr", Parametres.Lire.Langue)
                      Fermer(F)
                      Assert.Equal("en", Parametres.Lire.Langue)
                      ' After Fermer the display reads Nothing, because the form closed its
                      ' connection and the stream ended.
                      Assert.Null(A.Lire(True))
                  End Sub)
        End Using
    End Sub

End Class
