' Pins the behaviour of the Syvivex helper modules with concrete inputs and expected outputs:
' Conversion (TimeSpan text, integer parsing, truncation, alignment mapping), CRC, GPS parsing,
' distances and bearings, Fichier text and file utilities, Ecran window placement and TraceApp
' logging. xUnit creates a new class instance for each test, so FichierTests gets a separate
' directory per test from NouveauRepertoire. TraceAppTests reads the shared log back from the
' common application data folder and isolates its own lines with a unique marker.
Imports System.IO
Imports Syvivex.MyFunctions
Imports Syvivex.MyTrace
Imports Xunit

Public Class ConversionTests

    ''' <summary>
    ''' In automatic format, leading zero units are dropped and the first kept unit is unpadded
    ''' ("2:05.007", "5.007"), milliseconds always show three digits, and total hours are not
    ''' wrapped at 24 ("24:05:00.000").
    ''' </summary>
    <Theory>
    <InlineData(1, 2, 3, 4, "1:02:03.004")>
    <InlineData(0, 2, 5, 7, "2:05.007")>
    <InlineData(0, 0, 5, 7, "5.007")>
    <InlineData(24, 5, 0, 0, "24:05:00.000")>
    Public Sub TimeSpanVersString_FormatAutomatique(H As Integer, M As Integer, S As Integer, Ms As Integer, Attendu As String)
        Assert.Equal(Attendu, Conversion.TimeSpanVersString(New TimeSpan(0, H, M, S, Ms)))
    End Sub

    <Fact>
    Public Sub TimeSpanVersString_FormatDonneEtElementsOptionnels()
        Dim Temps As New TimeSpan(0, 1, 2, 3, 456)
        Assert.Equal("01:02:03.456", Conversion.TimeSpanVersString(Temps, "hh:mm:ss.fff"))
        ' Les heures seules au-delà de la largeur : 125 h avec "hh" donne "25".
        Assert.Equal("25:00", Conversion.TimeSpanVersString(TimeSpan.FromHours(125), "hh:mm"))
        ' Present bracketed hours print unpadded ("1:"), and ".ff" truncates 456 ms to "45" rather
        ' than rounding to "46".
        Assert.Equal("1:02:03.45", Conversion.TimeSpanVersString(Temps, "[hh:]mm:ss[.ff]"))
        Assert.Equal("02:03.45", Conversion.TimeSpanVersString(New TimeSpan(0, 0, 2, 3, 456), "[hh:]mm:ss[.ff]"))
    End Sub

    <Fact>
    Public Sub StringVersInteger_PremierBlocNumerique()
        ' A leading minus gives -42, but the minus after letters in "ab-12c34" is not kept, and
        ' only the first digit run is read, so "34" is ignored.
        Assert.Equal(-42, Conversion.StringVersInteger("-42"))
        Assert.Equal(12, Conversion.StringVersInteger("ab-12c34"))
        ' The first digit run overflows Integer, and the result is 0 rather than falling back to
        ' the later "5"; a string without digits also gives 0.
        Assert.Equal(0, Conversion.StringVersInteger("x99999999999 y5"))
        Assert.Equal(0, Conversion.StringVersInteger("aucun"))
    End Sub

    <Fact>
    Public Sub Tronquer_VersZero()
        ' Truncation goes toward zero: 2.567 gives 2.56, -2.567 gives -2.5 (not -2.6), and a
        ' negative digit count clears the units: 1234 with -2 gives 1200.
        Assert.Equal(2.56, Conversion.Tronquer(2.567, 2), 10)
        Assert.Equal(-2.5, Conversion.Tronquer(-2.567, 1), 10)
        Assert.Equal(1200, Conversion.Tronquer(1234, -2), 10)
    End Sub

    <Fact>
    Public Sub Alignements_AllerRetour()
        ' Each ContentAlignment value must map to a horizontal/vertical pair that maps back to
        ' itself, so the two conversions are exact inverses.
        For Each Alignement As ContentAlignment In [Enum].GetValues(GetType(ContentAlignment))
            Dim H, V As StringAlignment
            Conversion.ContentAlignmentVersStringAlignment(Alignement, H, V)
            Assert.Equal(Alignement, Conversion.StringAlignmentVersContentAlignment(H, V))
        Next
    End Sub

End Class

Public Class CrcTests

    <Fact>
    Public Sub CalculerCrc_ValeursDeReference()
        ' The second argument is the polynomial and the third the initial value; the expected
        ' results are fixed check values for this ASCII string, and each changes with the initial
        ' value.
        Assert.Equal(&H29B1, CRC.CalculerCrc("123456789", &H1021UI, &HFFFFUI))
        Assert.Equal(&H31C3, CRC.CalculerCrc("123456789", &H1021UI, 0UI))
        Assert.Equal(&HBB3D, CRC.CalculerCrcInverser("123456789", &HA001UI, 0UI))
        Assert.Equal(&H4B37, CRC.CalculerCrcInverser("123456789", &HA001UI, &HFFFFUI))
    End Sub

    <Fact>
    Public Sub CalculerCrc_IndexInclusEtPlageVide()
        ' Both indices are inclusive: 2 to 4 picks "345".
        Assert.Equal(CRC.CalculerCrc("345", &H1021UI, 0UI), CRC.CalculerCrc("123456789", &H1021UI, 0UI, 2, 4))
        ' With no bytes, the initial value comes back cut to 16 bits: &H11234 gives &H1234.
        Assert.Equal(&H1234, CRC.CalculerCrc(New Byte() {}, &H1021UI, &H11234UI))
        ' The end index is not clamped to the array, so reading past one byte throws.
        Assert.Throws(Of IndexOutOfRangeException)(Function() CRC.CalculerCrc(New Byte() {1}, &H1021UI, 0UI, 0, 3))
    End Sub

End Class

Public Class GpsTests

    <Fact>
    Public Sub ConvertirEnDegresDecimal_Formats()
        ' 45 + 30/60 + 36/3600 = 45.51; the packed "4530.50" reads as 45 degrees 30.5 minutes,
        ' 45.508333, and a comma is accepted as decimal separator.
        Assert.Equal(45.51, GPS.ConvertirEnDegresDecimal("45°30'36"""), 6)
        Assert.Equal(45.508333, GPS.ConvertirEnDegresDecimal("4530.50"), 6)
        Assert.Equal(123.25, GPS.ConvertirEnDegresDecimal("123,25"), 6)
        ' A hemisphere letter S or a leading minus negates the whole value: -(45 + 30/60) = -45.5.
        Assert.Equal(-45.5, GPS.ConvertirEnDegresDecimal("S 45 30"), 6)
        Assert.Equal(-45.5, GPS.ConvertirEnDegresDecimal("-45.5"), 6)
        ' Le signe porte sur toute la valeur, minutes et secondes comprises.
        Assert.Equal(-45.51, GPS.ConvertirEnDegresDecimal("-45 30 36"), 6)
        ' -(73 + 34/60 + 2.3/3600) = -(73 + 0.566667 + 0.000639) = -73.567306; an empty string
        ' gives 0.
        Assert.Equal(-73.567306, GPS.ConvertirEnDegresDecimal("-73°34'2.3"""), 6)
        Assert.Equal(0, GPS.ConvertirEnDegresDecimal(""))
        ' The two-string overload returns a point, and W negates the longitude.
        Dim Point = GPS.ConvertirEnDegresDecimal("48.5N", "2.25W")
        Assert.Equal(48.5, Point.Latitude, 6)
        Assert.Equal(-2.25, Point.Longitude, 6)
    End Sub

    <Fact>
    Public Sub DistancesEtAngles_UnDegreSurLEquateur()
        Dim Origine As New GPS.Coordonnee, Est As New GPS.Coordonnee With {.Longitude = 1}, Nord As New GPS.Coordonnee With {.Latitude = 1}
        ' One degree on a sphere of radius 6371000 m is about 111194.9 m; each distance formula
        ' must agree to three decimals. Bearings are measured clockwise from north: east is 90,
        ' west is 270 and north is 0.
        Dim UnDegre As Double = 6371000 * Math.PI / 180
        Assert.Equal(UnDegre, GPS.DistanceHaversine(Origine, Est), 3)
        Assert.Equal(UnDegre, GPS.DistanceLoiCosinus(Origine, Est), 3)
        Assert.Equal(UnDegre, GPS.DistancePythagore(Origine, Nord), 3)
        Assert.Equal(UnDegre, GPS.DistanceLigneDroite(Origine, Est), 3)
        Assert.Equal(90, GPS.AngleGrandCercle(Origine, Est), 6)
        Assert.Equal(270, GPS.AngleGrandCercle(Est, Origine), 6)
        Assert.Equal(0, GPS.AngleLigneDroite(Origine, Nord), 6)
    End Sub

    <Fact>
    Public Sub LigneDroite_TraverseLAntimeridien()
        ' From 179.5 to -179.5 the straight-line path crosses the antimeridian eastward: one
        ' degree and bearing 90, not 359 degrees westward.
        Dim Ouest As New GPS.Coordonnee With {.Longitude = 179.5}, Est As New GPS.Coordonnee With {.Longitude = -179.5}
        Assert.Equal(6371000 * Math.PI / 180, GPS.DistanceLigneDroite(Ouest, Est), 3)
        Assert.Equal(90, GPS.AngleLigneDroite(Ouest, Est), 6)
    End Sub

End Class

Public Class FichierTests

    Private ReadOnly Repertoire As String = NouveauRepertoire()

    <Fact>
    Public Sub EcrireTexte_AjouteEtLireTexte_RelitLeTout()
        Dim Chemin = Path.Combine(Repertoire, "journal.txt")
        ' EcrireTexte appends to an existing file, and LireTexte returns the whole content; an
        ' absent file reads as "".
        Fichier.EcrireTexte(Chemin, "Été ", Text.Encoding.UTF8)
        Fichier.EcrireTexte(Chemin, "hiver", Text.Encoding.UTF8)
        Assert.Equal("Été hiver", Fichier.LireTexte(Chemin, Text.Encoding.UTF8))
        ' Un fichier existant sans préambule garde tous ses octets.
        File.WriteAllText(Chemin, "ABCDEF" & vbLf, New Text.UTF8Encoding(False))
        Fichier.EcrireTexte(Chemin, "GHI", Text.Encoding.UTF8)
        Assert.Equal("ABCDEF" & vbLf & "GHI", File.ReadAllText(Chemin))
        Assert.Equal("", Fichier.LireTexte(Path.Combine(Repertoire, "absent.txt"), Text.Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub ObtenirNomFichierValide_RemplaceLesCaracteresInvalides()
        ' Invalid characters such as '/' become '_', and Nothing gives "".
        Assert.Equal("a_b_c", Fichier.ObtenirNomFichierValide("a/b/c"))
        Assert.Equal("", Fichier.ObtenirNomFichierValide(Nothing))
    End Sub

    <Fact>
    Public Sub ObtenirRepertoireData_CreeLeRepertoire()
        Assert.True(Directory.Exists(Fichier.ObtenirRepertoireData))
    End Sub

    <Fact>
    Public Sub ObtenirVersionFichier_SelonLeNombreDeNumeros()
        ' The number of version parts requested controls the output ("1" or "1.0.0"), and an
        ' absent file gives "".
        Dim Dll As String = GetType(Fichier).Assembly.Location
        Assert.Equal("1", Fichier.ObtenirVersionFichier(Dll, 1))
        Assert.Equal("1.0.0", Fichier.ObtenirVersionFichier(Dll, 3))
        Assert.Equal("", Fichier.ObtenirVersionFichier(Path.Combine(Repertoire, "absent.dll"), 2))
    End Sub

    <Fact>
    Public Sub Tris_ParNomEtParDate()
        ' Name sorting ignores case ("a", "B", "c"); False reverses it; Nothing is returned as
        ' Nothing.
        Assert.Equal({"a", "B", "c"}, Fichier.TrierFichiersParNom({"c", "a", "B"}, True))
        Assert.Equal({"c", "B", "a"}, Fichier.TrierFichiersParNom({"c", "a", "B"}, False))
        Assert.Null(Fichier.TrierFichiersParNom(Nothing, True))

        Dim Fichiers = {"x", "y", "z"}.Select(Function(N) Path.Combine(Repertoire, N)).ToArray
        For i = 0 To 2
            File.WriteAllText(Fichiers(i), "")
            ' Write times decrease with i, so x is newest and z oldest; ascending order is
            ' therefore z, y, x. Copies from ToArray are passed, so any in-place sort leaves
            ' Fichiers unchanged for the comparison.
            File.SetLastWriteTime(Fichiers(i), New Date(2020, 1, 3 - i))
        Next
        Assert.Equal(Fichiers.Reverse.ToArray, Fichier.TrierFichiersParDateModification(Fichiers.ToArray, True))
        Assert.Equal(Fichiers, Fichier.TrierFichiersParDateModification(Fichiers.ToArray, False))
    End Sub

End Class

Public Class EcranTests

    <Fact>
    Public Sub FormVisible_RamèneDansLEcranEtCentre()
        SurUi(Sub()
                  Using F As New Form With {.StartPosition = FormStartPosition.Manual}
                      Dim Zone As Rectangle = Screen.PrimaryScreen.WorkingArea
                      ' The form sticks out 50 px left and 20 px above the work area and must be
                      ' moved to the work area's top-left corner.
                      F.Bounds = New Rectangle(Zone.Left - 50, Zone.Top - 20, 200, 100)
                      Ecran.FormVisible(Screen.PrimaryScreen, F)
                      Assert.Equal(Zone.Location, F.Location)

                      ' Le bord droit est ramené en déplaçant la fenêtre, qui garde sa taille, au
                      ' centrage aussi.
                      F.Bounds = New Rectangle(Zone.Right - 300, Zone.Top, 400, 100)
                      Ecran.FormVisible(Screen.PrimaryScreen, F)
                      Assert.Equal(New Rectangle(Zone.Right - 400, Zone.Top, 400, 100), F.Bounds)
                      F.Left = Zone.Right - 300
                      Ecran.FormVisible(Screen.PrimaryScreen, F, True)
                      Assert.Equal(400, F.Width)
                      ' With centring on, Left becomes Zone.Left + (Zone.Width - 400) \ 2, for
                      ' example 760 for a 1920-px-wide area starting at 0.
                      Assert.Equal(Zone.Left + (Zone.Width - 400) \ 2, F.Left)
                  End Using
              End Sub)
    End Sub

End Class

Public Class TraceAppTests

    Private Shared Function Journal() As String
        ' All Trace.log files under the Syvivex folder, in any subfolder, are read and joined with
        ' LF; lines are later split on CRLF, so the LF joins only separate files.
        Return String.Join(vbLf, Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Syvivex"), "Trace.log", SearchOption.AllDirectories).Select(Function(F) File.ReadAllText(F)))
    End Function

    <Fact>
    Public Sub Ecrire_AjouteUneLigneDateeAvecNiveauTypeEtMessage()
        ' A fresh GUID as message picks out this run's lines from a log that persists across runs.
        Dim Marque As String = Guid.NewGuid.ToString
        TraceApp.Ecrire(New InvalidOperationException(Marque))
        TraceApp.Ecrire(TraceLevel.Warning, New IOException(Marque))
        Dim Lignes = Journal.Split({vbCrLf}, StringSplitOptions.None).Where(Function(L) L.Contains(Marque)).ToArray
        Assert.Equal(2, Lignes.Length)
        ' Ecrire with only an exception writes level Error; each line is a millisecond timestamp,
        ' level, full type name and message separated by tabs, in call order.
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}" & vbTab & "Error" & vbTab & "System.InvalidOperationException" & vbTab & Marque, Lignes(0))
        Assert.Contains(vbTab & "Warning" & vbTab & "System.IO.IOException" & vbTab & Marque, Lignes(1))
    End Sub

    <Fact>
    Public Sub Ecrire_NeLeveJamais()
        ' Passing Nothing must complete without throwing; the test has no other check.
        TraceApp.Ecrire(Nothing)
    End Sub

End Class
