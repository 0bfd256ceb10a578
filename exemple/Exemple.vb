' Exemple court des bibliothèques SyvivexMyControls et SyvivexMyFunctions : quelques contrôles
' posés comme un appelant le ferait, et ce que les fonctions en calculent.
Imports Syvivex.MyControls
Imports Syvivex.MyFunctions

Public Class Exemple : Inherits Form

    ''' <summary>
    ''' Each control is built with its place and width here and added to the form in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly ipAdresse As New IpAddressControl With {.Location = New Point(12, 12), .Width = 140}
    Private ReadOnly tsTemps As New TimeSpanControl With {.Location = New Point(12, 44), .Width = 140}
    Private ReadOnly ccbCouleur As New ColorComboBox With {.Location = New Point(12, 76), .Width = 140}
    Private ReadOnly dgvGrille As New Syvivex.MyControls.DataGridView With {.Location = New Point(170, 12), .Size = New Size(300, 120)}
    Private ReadOnly lblResultat As New System.Windows.Forms.Label With {.Location = New Point(12, 144), .Size = New Size(458, 60)}

    Public Sub New()
        Text = "Exemple Syvivex"
        ClientSize = New Size(482, 214)
        Controls.AddRange({ipAdresse, tsTemps, ccbCouleur, dgvGrille, lblResultat})

        ' The first column is plain left-aligned text 120 pixels wide; the second holds TimeSpan
        ' values right-aligned and shown with the "[hh:]mm:ss.fff" format.
        dgvGrille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Nom", 120, DataGridViewContentAlignment.MiddleLeft), "Nom")
        dgvGrille.AjouterColonne(New Syvivex.MyControls.DataGridView.Colonne("Temps", DataGridViewContentAlignment.MiddleRight, GetType(TimeSpan), "[hh:]mm:ss.fff"), "Temps")
        ' The row value is 1 minute 32.415 seconds, a TimeSpan that matches the second column's
        ' type.
        dgvGrille.Rows.Add("Tour 1", New TimeSpan(0, 0, 1, 32, 415))

        ' Values are set before the handlers are attached, so these assignments do not run
        ' Calculer; the explicit call below fills the label once.
        ipAdresse.Value = Net.IPAddress.Parse("127.0.0.1")
        tsTemps.Value = New TimeSpan(0, 1, 2, 3, 400)
        AddHandler ipAdresse.ValueChanged, AddressOf Calculer
        AddHandler tsTemps.ValueChanged, AddressOf Calculer
        Calculer(Me, EventArgs.Empty)
    End Sub

    Private Sub Calculer(sender As Object, e As EventArgs)
        Dim Paris As New GPS.Coordonnee With {.Latitude = 48.8566, .Longitude = 2.3522}
        Dim Lyon As New GPS.Coordonnee With {.Latitude = 45.764, .Longitude = 4.8357}
        ' The distance is divided by 1000 and shown as kilometres with one decimal; the CRC is
        ' shown as four hex digits.
        lblResultat.Text = "Temps : " & Conversion.TimeSpanVersString(tsTemps.Value) & vbCrLf &
                           "CRC de " & ipAdresse.Value.ToString & " : " & CRC.CalculerCrc(ipAdresse.Value.ToString, &H1021UI, &HFFFFUI).ToString("X4") & vbCrLf &
                           "Paris - Lyon : " & (GPS.DistanceHaversine(Paris, Lyon) / 1000).ToString("0.0") & " km"
    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New Exemple)
    End Sub

End Class
