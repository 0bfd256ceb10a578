' A dialog that loads the IP address and port from the shared FormMain.MesParametres object into
' its controls and copies the edited values back into that same object when OK is clicked.
Option Explicit On
Option Infer On

Imports Syvivex.MyFunctions

Public Class FormConnexionReseau
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        AfficherTexteCulture()
        ' Runs after InitializeComponent so the IP and port controls exist before they are filled.
        LireParametres()
    End Sub

#Region "Fonctions privées"
    Private Sub AfficherTexteCulture()
        Me.Text = My.Resources.lang.ConnexionReseau
        gbConnexionReseau.Text = My.Resources.lang.ConnexionReseau
        lblAdresseIP.Text = My.Resources.lang.AdresseIP & " :"
        lblPort.Text = My.Resources.lang.Port & " :"
        btOK.Text = My.Resources.lang.OK
        btAnnuler.Text = My.Resources.lang.Annuler
    End Sub

    Private Sub LireParametres()
        Dim monParam As Parametres = FormMain.MesParametres
        ' Parse throws if the stored text is not a valid IP address, which makes the form's
        ' constructor fail.
        ipAdresseIp.Value = Net.IPAddress.Parse(monParam.AdresseIP)
        numPort.Value = monParam.Port
    End Sub

    Private Sub EcrireParametres()
        Dim monParam As Parametres = FormMain.MesParametres
        monParam.AdresseIP = ipAdresseIp.Value.ToString
        ' CInt converts the NumericUpDown's Decimal value to the Integer port.
        monParam.Port = CInt(numPort.Value)
    End Sub

#End Region

#Region "Evènements"
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        ' Changes reach the shared parameters only through this handler.
        EcrireParametres()
    End Sub
#End Region
End Class
