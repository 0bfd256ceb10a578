Option Explicit On
Option Infer On

Public Class FormMessagesEnregistres
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        AfficherTexteCulture()
        LireMessages()
    End Sub

#Region "Fonctions privées"
    Private Sub AfficherTexteCulture()
        Me.Text = My.Resources.lang.MessagesEnregistres
        gbMessagesEnregistres.Text = My.Resources.lang.MessagesEnregistres
        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler
    End Sub

    ''' <summary>
    ''' Un message par ligne du fichier des messages (UTF-8).
    ''' </summary>
    Private Sub LireMessages()
        Dim Fichier As String = FormMain.MesParametres.FichierMessages
        If IO.File.Exists(Fichier) Then
            txtMessages.Lines = IO.File.ReadAllLines(Fichier, System.Text.Encoding.UTF8)
        End If
    End Sub

    Private Sub EcrireMessages()
        Dim Messages = txtMessages.Lines.Where(Function(Ligne) Ligne <> "")
        ' Chaque message finit par CR LF, comme ceux que FormMain ajoute après l'envoi.
        IO.File.WriteAllText(FormMain.MesParametres.FichierMessages,
                             String.Concat(Messages.Select(Function(Ligne) Ligne & vbCrLf)),
                             System.Text.Encoding.UTF8)
    End Sub
#End Region

#Region "Evènements"
    ''' <summary>
    ''' Seul OK enregistre ; Annuler laisse le fichier tel quel.
    ''' </summary>
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        EcrireMessages()
    End Sub
#End Region
End Class
