' Converts textual latitude and longitude to signed decimal degrees, and computes distances in
' metres and bearings in degrees between two points on a sphere of radius 6371 km. Every formula
' first turns degrees into radians with ConvertirEnRadian, and the bearing functions map atan2
' output back to 0–360 degrees. Haversine and the spherical law of cosines give the great-circle
' distance, DistancePythagore an equirectangular approximation, and DistanceLigneDroite the
' rhumb-line length.
Imports System.Globalization

Public Class GPS

    Private Const R As Integer = 6371000 'RAYON DE LA TERRE en mètres

    ''' <summary>
    ''' Decimal degrees; the parser makes south and west negative.
    ''' </summary>
    Public Structure Coordonnee
        Dim Latitude As Double
        Dim Longitude As Double
    End Structure

    '---------------------------- DEGREES ET COORDONNEES ----------------------------

    Public Shared Function ConvertirEnDegresDecimal(Latitude As String, Longitude As String) As Coordonnee
        ConvertirEnDegresDecimal.Latitude = ConvertirEnDegresDecimal(Latitude)
        ConvertirEnDegresDecimal.Longitude = ConvertirEnDegresDecimal(Longitude)
    End Function

    ''' <summary>
    ''' Accepts decimal degrees, degrees with decimal minutes packed as dddmm.mmmm, or separate
    ''' degree, minute and second fields, with an optional leading sign or a hemisphere letter. An
    ''' empty string returns 0, and any field that fails to parse counts as 0.
    ''' </summary>
    Public Shared Function ConvertirEnDegresDecimal(Coordonnees As String) As Double
        Dim DegMinSec As Double = 0 'Degrés + Minutes + Secondes
        Dim Degres As Double = 0
        Dim Minutes As Double = 0
        Dim Secondes As Double = 0
        Dim Negatif As Boolean = False
        If Coordonnees.Length = 0 Then Return DegMinSec
        'Remplacement du séparateur décimal "," par "."
        Coordonnees = Coordonnees.Replace(","c, "."c)
        'Extraction de la partie Degrés + Minutes + Secondes
        Dim Split() As String = Coordonnees.Split({"°"c, "'"c, """"c, " "c, "N"c, "S"c, "E"c, "W"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Depart As Integer
        ' With a leading sign, hemisphere letters are not checked, and a minus makes the whole
        ' value negative, minutes and seconds included.
        If Coordonnees(0) = "+"c OrElse Coordonnees(0) = "-"c Then
            Depart = 1 'On a un caractère signe
            Negatif = Coordonnees(0) = "-"c
        Else
            Depart = 0
            ' Without a sign, an S or W anywhere in the text makes the result negative.
            If Coordonnees.IndexOfAny({"S"c, "W"c}) <> -1 Then Negatif = True Else Negatif = False
        End If
        Select Case Split.Length
            Case 1 'Format EN DEGRES (Decimal) ou DEGRES + MINUTES (DecimalMincimal) ou DEGRES + MINUTES + SECONDES (DecimalMincimalSecondes)
                ' A single field whose dot sits at most 3 characters in (4 after a sign), or that
                ' has no dot at all since IndexOf then returns -1, is read as decimal degrees:
                ' '12.5' gives 12.5. A later dot means dddmm.mmmm: '4807.038' has its dot at index
                ' 4, so degrees come from '48' and minutes from '07.038', giving 48.1173.
                Select Case Split(0).IndexOf("."c)
                    Case Is <= 3 + Depart
                        'd
                        Double.TryParse(Split(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degres) 'Décimale
                    Case Else
                        'dddmm.mmmm
                        Double.TryParse(Split(0).Substring(0, Split(0).IndexOf("."c) - 2), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Degres) 'Décimale
                        Double.TryParse(Split(0).Substring(Split(0).IndexOf("."c) - 2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minutes) 'Décimale
                End Select
            Case 2 'Format DEGRES + MINUTES
                Double.TryParse(Split(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degres) 'Décimale
                Double.TryParse(Split(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minutes) 'Décimale
            Case 3 'Format DEGRES + MINUTES + SECONDES
                Double.TryParse(Split(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Degres) 'Décimale
                Double.TryParse(Split(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Minutes) 'Décimale
                Double.TryParse(Split(2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Secondes) 'Décimale
        End Select
        ' Degrees use their absolute value so that a sign parsed into Degres is not applied twice:
        ' '-12.5' gives 12.5 here and Negatif restores -12.5. For 48, 7 and 2.28 the sum is 48 +
        ' 0.11667 + 0.00063 = 48.1173.
        DegMinSec = Math.Abs(Degres) + (Minutes / 60) + (Secondes / 3600)
        If Negatif Then DegMinSec = -DegMinSec
        Return DegMinSec
    End Function


    '-------------------------------- DISTANCES --------------------------------

    Public Shared Function DistanceHaversine(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        ' Both deltas are halved here, so a is sin²(Δφ/2) + cos φ1·cos φ2·sin²(Δλ/2), and the
        ' result is R times the central angle 2·atan2(√a, √(1−a)).
        Dim dLat As Double = ConvertirEnRadian(Point2.Latitude - Point1.Latitude) / 2
        Dim dLon As Double = ConvertirEnRadian(Point2.Longitude - Point1.Longitude) / 2
        Dim a As Double = Math.Sin(dLat) * Math.Sin(dLat) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Sin(dLon) * Math.Sin(dLon)
        Return 2 * R * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a))
    End Function

    Public Shared Function DistanceLoiCosinus(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        Dim alpha As Double = ConvertirEnRadian(Point2.Longitude - Point1.Longitude)
        ' Great-circle distance as R times the central angle given by the spherical law of
        ' cosines.
        Return R * Math.Acos(Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(alpha))
    End Function

    Public Shared Function DistancePythagore(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        Dim lon1 As Double = ConvertirEnRadian(Point1.Longitude)
        Dim lon2 As Double = ConvertirEnRadian(Point2.Longitude)
        ' Equirectangular approximation: the longitude offset is shrunk by the cosine of the mean
        ' latitude, then both offsets in radians are combined by Pythagoras and scaled by R.
        Dim x As Double = (lon2 - lon1) * Math.Cos((lat1 + lat2) / 2)
        Dim y As Double = lat2 - lat1
        Return Math.Sqrt(x ^ 2 + y ^ 2) * R
    End Function

    Public Shared Function DistanceLigneDroite(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        Dim dLat As Double = ConvertirEnRadian(Point2.Latitude - Point1.Latitude)
        Dim dLon As Double = ConvertirEnRadian(Point2.Longitude - Point1.Longitude)
        'if dLon over 180° take shorter rhumb line across the anti-meridian:
        If (Math.Abs(dLon) > Math.PI) Then dLon = If(dLon > 0, -(2 * Math.PI - dLon), (2 * Math.PI + dLon))
        ' dPhi is the difference of the Mercator-projected latitudes, the stretched latitude span
        ' along a rhumb line.
        Dim dPhi As Double = Math.Log(Math.Tan(lat2 / 2 + Math.PI / 4) / Math.Tan(lat1 / 2 + Math.PI / 4))
        Dim q As Double
        'if dLat is 0 or between 0 and iEpsilon then q := Math.Cos(lat1);
        If Math.Abs(dPhi) > 10 * (Math.Exp(-12)) Then q = dLat / dPhi Else q = Math.Cos(lat1) 'E-W line gives dPhi=0
        Return R * Math.Sqrt(dLat * dLat + q * q * dLon * dLon) 'normal Pythagoras
    End Function

    '-------------------------------- ANGLES --------------------------------

    Public Shared Function AngleGrandCercle(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        Dim deltaLon As Double = ConvertirEnRadian(Point2.Longitude - Point1.Longitude)
        ' Initial great-circle bearing from Point1 toward Point2, measured clockwise from north.
        Dim y As Double = Math.Sin(deltaLon) * Math.Cos(lat2)
        Dim x As Double = Math.Cos(lat1) * Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(lat2) * Math.Cos(deltaLon)
        ' atan2 gives −180..180°; adding 360 and taking Mod 360 maps that to 0..360, so −90°
        ' becomes 270°.
        Return (ConvertirEnDegres(Math.Atan2(y, x)) + 360) Mod 360
    End Function

    Public Shared Function AngleLigneDroite(Point1 As Coordonnee, Point2 As Coordonnee) As Double
        Dim lat1 As Double = ConvertirEnRadian(Point1.Latitude)
        Dim lat2 As Double = ConvertirEnRadian(Point2.Latitude)
        Dim dLat As Double = ConvertirEnRadian(Point2.Latitude - Point1.Latitude)
        Dim dLon As Double = ConvertirEnRadian(Point2.Longitude - Point1.Longitude)
        'if dLon over 180° take shorter rhumb line across the anti-meridian:
        If (Math.Abs(dLon) > Math.PI) Then dLon = If(dLon > 0, -(2 * Math.PI - dLon), (2 * Math.PI + dLon))
        Dim y As Double = Math.Log(Math.Tan(lat2 / 2 + Math.PI / 4) / Math.Tan(lat1 / 2 + Math.PI / 4))
        ' Constant rhumb-line bearing: atan2 of the wrapped longitude difference over the
        ' projected latitude difference, normalised to 0..360 as in AngleGrandCercle.
        Return (ConvertirEnDegres(Math.Atan2(dLon, y)) + 360) Mod 360
    End Function


    '-------------------------------- PRIVATE --------------------------------

    Private Shared Function ConvertirEnRadian(Valeur As Double) As Double
        Return Valeur * Math.PI / 180
    End Function

    Private Shared Function ConvertirEnDegres(Valeur As Double) As Double
        Return Valeur * 180 / Math.PI
    End Function

End Class
