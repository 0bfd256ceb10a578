''' <summary>
''' Shared conversion helpers; the class holds no state.
''' </summary>
Public Class Conversion

#Region " ContentAlignment "

    ''' <summary>
    ''' Convertie l'alignement <see cref="ContentAlignment"/> vers les deux alignements <see cref="StringAlignment"/>.
    ''' </summary>
    ''' <param name="Alignement">Alignement à convertir.</param>
    ''' <param name="AlignementHorizontal">Alignement horizontal <see cref="StringAlignment"/>.</param>
    ''' <param name="AlignementVertical">Alignement vertical <see cref="StringAlignment"/>.</param>
    Public Shared Sub ContentAlignmentVersStringAlignment(Alignement As ContentAlignment, ByRef AlignementHorizontal As StringAlignment, ByRef AlignementVertical As StringAlignment)
        ' Any value outside the nine named alignments matches no case and leaves both ByRef
        ' outputs unchanged, so callers must set them first.
        Select Case Alignement
            Case ContentAlignment.TopLeft
                AlignementHorizontal = StringAlignment.Near
                AlignementVertical = StringAlignment.Near
            Case ContentAlignment.TopCenter
                AlignementHorizontal = StringAlignment.Center
                AlignementVertical = StringAlignment.Near
            Case ContentAlignment.TopRight
                AlignementHorizontal = StringAlignment.Far
                AlignementVertical = StringAlignment.Near

            Case ContentAlignment.MiddleLeft
                AlignementHorizontal = StringAlignment.Near
                AlignementVertical = StringAlignment.Center
            Case ContentAlignment.MiddleCenter
                AlignementHorizontal = StringAlignment.Center
                AlignementVertical = StringAlignment.Center
            Case ContentAlignment.MiddleRight
                AlignementHorizontal = StringAlignment.Far
                AlignementVertical = StringAlignment.Center

            Case ContentAlignment.BottomLeft
                AlignementHorizontal = StringAlignment.Near
                AlignementVertical = StringAlignment.Far
            Case ContentAlignment.BottomCenter
                AlignementHorizontal = StringAlignment.Center
                AlignementVertical = StringAlignment.Far
            Case ContentAlignment.BottomRight
                AlignementHorizontal = StringAlignment.Far
                AlignementVertical = StringAlignment.Far
        End Select
    End Sub

    ''' <summary>
    ''' Convertie les deux alignement <see cref="StringAlignment"/> vers l'alignement <see cref="ContentAlignment"/>.
    ''' </summary>
    ''' <param name="AlignementHorizontal">Alignement horizontal <see cref="StringAlignment"/>.</param>
    ''' <param name="AlignementVertical">Alignement vertical <see cref="StringAlignment"/>.</param>
    ''' <returns>Nouvel alignement <see cref="ContentAlignment"/>.</returns>
    Public Shared Function StringAlignmentVersContentAlignment(AlignementHorizontal As StringAlignment, AlignementVertical As StringAlignment) As ContentAlignment
        ' Any vertical value other than Near or Center gives the bottom row, and any horizontal
        ' value other than Near or Center gives the right column. The result round-trips with
        ' ContentAlignmentVersStringAlignment.
        Dim NouvelAlignement As ContentAlignment

        If AlignementVertical = StringAlignment.Near Then
            If AlignementHorizontal = StringAlignment.Near Then
                NouvelAlignement = ContentAlignment.TopLeft

            ElseIf AlignementHorizontal = StringAlignment.Center Then
                NouvelAlignement = ContentAlignment.TopCenter

            Else
                NouvelAlignement = ContentAlignment.TopRight
            End If

        ElseIf AlignementVertical = StringAlignment.Center Then
            If AlignementHorizontal = StringAlignment.Near Then
                NouvelAlignement = ContentAlignment.MiddleLeft

            ElseIf AlignementHorizontal = StringAlignment.Center Then
                NouvelAlignement = ContentAlignment.MiddleCenter

            Else
                NouvelAlignement = ContentAlignment.MiddleRight
            End If

        Else
            If AlignementHorizontal = StringAlignment.Near Then
                NouvelAlignement = ContentAlignment.BottomLeft

            ElseIf AlignementHorizontal = StringAlignment.Center Then
                NouvelAlignement = ContentAlignment.BottomCenter

            Else
                NouvelAlignement = ContentAlignment.BottomRight
            End If
        End If

        Return NouvelAlignement
    End Function

#End Region

#Region " TimeSpan "

    ''' <summary>
    ''' Convertie un <see cref="TimeSpan"/> vers une <see cref="String"/> selon un format spécifié ou non.
    ''' <para>Les paramètres valide pour la chaine de format sont :</para>
    ''' <para>h : heures</para>
    ''' <para>m : minutes</para>
    ''' <para>s : secondes</para>
    ''' <para>f : fraction de secondes</para>
    ''' <para>Les éléments dans la chaine de format peuvent être répétés pour obtenir certains formats prédéfinis.</para>
    ''' <para>Ex: TimeSpanVersString(Temps, "hh:mm:ss.fff")</para>
    ''' <para>Les éléments optionnels sont possible en mettant une partie de la chaine de format entre crochets (les espaces ne sont pas supporter).</para>
    ''' <para>Ex: TimeSpanVersString(Temps, "[hh:]mm:ss[.ff]")</para>
    ''' Si aucun format spécifié, les formats suivants sont appliqués si possible selon la durée du TimeSpan:
    ''' <para>H:MM:SS.FFF</para>
    ''' <para>M:SS.FFF</para>
    ''' <para>S.FFF</para>
    ''' </summary>
    ''' <remarks>
    ''' La fraction de seconde est tronquée directement à partir de la valeur Ticks.
    ''' </remarks>
    Public Shared Function TimeSpanVersString(Temps As TimeSpan, Optional Format As String = "") As String
        Dim Chaine As String

        'Format auto
        If Format = "" Then
            ' The hour form prints whole TotalHours, so days fold into hours: 1 h 2 min 3.004 s
            ' gives "1:02:03.004", 1 day 5 min gives "24:05:00.000".
            If Math.Truncate(Temps.TotalHours) <> 0 Then
                Chaine = String.Format("{0}:{1:D2}:{2:D2}.{3:D3}",
                                       CInt(Math.Floor(Temps.TotalHours)),
                                       Temps.Minutes,
                                       Temps.Seconds,
                                       Temps.Milliseconds)
            ElseIf Temps.Minutes <> 0 Then
                ' Minutes are not padded here: 2 min 5.007 s gives "2:05.007".
                Chaine = String.Format("{0}:{1:D2}.{2:D3}",
                                       Temps.Minutes,
                                       Temps.Seconds,
                                       Temps.Milliseconds)
            Else
                ' Example: 5.007 s gives "5.007".
                Chaine = String.Format("{0}.{1:D3}",
                                       Temps.Seconds,
                                       Temps.Milliseconds)
            End If

        Else
            'Variable
            Dim i As Integer
            Dim IndexDebutChaine As Integer
            Dim IndexDebutParametre As Integer
            Dim NbrCaractere As Integer
            Dim Valeur As Integer
            Dim FinParametre As Boolean
            Dim TypeParametre As Char
            Dim ParametreOptionnel As Boolean
            'Contenant
            Dim sb As New Text.StringBuilder(Format)

            'Initialisation
            IndexDebutParametre = -1
            IndexDebutChaine = -1
            NbrCaractere = 0
            Valeur = -1
            TypeParametre = ControlChars.NullChar
            ParametreOptionnel = False

            ' The loop bound is read only once, so each replacement must keep the length of sb.
            ' For a non-negative Temps it does, because the inserted value always has exactly
            ' NbrCaractere digits. This also keeps the later indexes and IndexDebutChaine valid.
            For i = 0 To sb.Length - 1
                FinParametre = False

                'Traitement
                If i = 0 OrElse sb.Chars(i - 1) <> "\"c Then
                    ' Consecutive format letters form one element. Its type comes from the first
                    ' letter and its width from the length of the run. Adjacent elements therefore
                    ' need a separator: "hhmm" is read as a four-digit hour.
                    If sb.Chars(i) = "h"c Then
                        NbrCaractere += 1

                        If IndexDebutParametre = -1 Then
                            IndexDebutParametre = i
                            ' TotalHours includes days, before the width cut below.
                            Valeur = Math.Floor(Temps.TotalHours)
                            TypeParametre = "h"c
                        End If

                    ElseIf sb.Chars(i) = "m"c Then
                        NbrCaractere += 1

                        If IndexDebutParametre = -1 Then
                            IndexDebutParametre = i
                            Valeur = Math.Floor(Temps.Minutes)
                            TypeParametre = "m"c
                        End If

                    ElseIf sb.Chars(i) = "s"c Then
                        NbrCaractere += 1

                        If IndexDebutParametre = -1 Then
                            IndexDebutParametre = i
                            Valeur = Math.Floor(Temps.Seconds)
                            TypeParametre = "s"c
                        End If

                    ElseIf sb.Chars(i) = "f"c Then
                        NbrCaractere += 1

                        If IndexDebutParametre = -1 Then
                            IndexDebutParametre = i
                            ' This is the fraction of the current second in 100 ns ticks, from 0
                            ' to 9,999,999.
                            Valeur = CInt(Temps.Ticks Mod 10000000)
                            TypeParametre = "f"c
                        End If

                    ElseIf sb.Chars(i) = "["c Then
                        ' '[' marks the next element optional without ending the current one.
                        ParametreOptionnel = True
                    Else
                        FinParametre = True
                    End If
                Else
                    FinParametre = True
                End If

                'Remplacement
                If IndexDebutParametre <> -1 Then
                    ' An element is written when a non-letter follows it, or when it reaches the
                    ' end of the format.
                    If FinParametre OrElse i = sb.Length - 1 Then
                        sb.Remove(IndexDebutParametre, NbrCaractere)

                        'Valeur par défaut de l'élément de format
                        If TypeParametre <> "f"c Then
                            ' Only the lowest NbrCaractere digits are kept: 125 hours with "hh"
                            ' gives "25".
                            Valeur = Math.Round(Valeur Mod (10 ^ NbrCaractere))
                        Else
                            ' The tick fraction is truncated to NbrCaractere digits: 1,234,567
                            ' ticks with "fff" gives 1234567 \ 10000 = 123.
                            Valeur = Valeur \ CInt(Math.Round(10 ^ (7 - NbrCaractere)))
                        End If
                        sb.Insert(IndexDebutParametre, Valeur.ToString("D" & NbrCaractere.ToString))

                        'Index de départ de la chaine de format
                        If IndexDebutChaine = -1 AndAlso (Valeur <> 0 OrElse Not ParametreOptionnel OrElse TypeParametre = "s"c) Then
                            IndexDebutChaine = IndexDebutParametre

                            ' An optional or seconds element that starts the output loses its zero
                            ' padding. With "[hh:]mm", 1 h writes "[01:" and IndexDebutChaine points
                            ' past the leading "0", which gives "1:".
                            If ParametreOptionnel OrElse TypeParametre = "s"c Then
                                If NbrCaractere = 2 Then
                                    If Valeur < 10 Then
                                        IndexDebutChaine += 1
                                    End If
                                ElseIf NbrCaractere = 3 Then
                                    If Valeur < 10 Then
                                        IndexDebutChaine += 2
                                    ElseIf Valeur < 100 Then
                                        IndexDebutChaine += 1
                                    End If
                                End If
                            End If

                        End If

                        'Préparation pour le prochain élément de format
                        IndexDebutParametre = -1
                        NbrCaractere = 0
                        Valeur = -1
                        TypeParametre = ControlChars.NullChar
                        ParametreOptionnel = False

                    End If
                End If
            Next i

            'Retrait des éléments vides
            If IndexDebutChaine > 0 Then
                sb.Remove(0, IndexDebutChaine)
            End If

            'Retrait des éléments optionnels s'il ne sont pas valide et
            '       des caractères réservés à l'escape de ces caractères
            For i = sb.Length - 1 To 0 Step -1
                If sb(i) = "["c OrElse sb(i) = "]"c OrElse sb(i) = "\"c Then
                    sb.Remove(i, 1)
                End If
            Next

            Chaine = sb.ToString
        End If

        Return Chaine
    End Function

#End Region

#Region " String "

    ''' <summary>
    ''' Extrait tous les caractères numériques contenu dans la chaine de caractère 
    ''' et retourne la valeur conversible en entier s'ils respectent cette condition, sinon 0.
    ''' </summary>
    ''' <param name="Texte">Texte où extraire le nombre.</param>
    ''' <remarks>Si plusieurs blocs de valeur numérique son trouvé dans la chaine,
    '''  le premier bloc respectant la condition d'un entier valide est retourner.</remarks>
    Public Shared Function StringVersInteger(Texte As String) As Integer
        Dim Valeur As Integer
        Dim i As Integer
        Dim IndexDebutNumerique As Integer
        Dim IndexFinNumerique As Integer

        'Tentative de conversion directe (chaine ne contenant que des caractères valide)
        If Integer.TryParse(Texte, Valeur) Then
            Return Valeur
        End If

        'Obtention de l'information numérique dans la chaine de caractères
        IndexDebutNumerique = -1
        ' Only the first run of digits is kept, and any sign before it is lost: "ab-12c34" gives
        ' 12.
        For i = 0 To Texte.Length - 1
            If (Texte.Chars(i) >= "0"c AndAlso Texte.Chars(i) <= "9"c) Then
                If IndexDebutNumerique = -1 Then
                    IndexDebutNumerique = i
                End If
                IndexFinNumerique = i
            Else
                If Not IndexDebutNumerique = -1 Then
                    Exit For
                End If
            End If
        Next

        'Tentative de conversion avec la partie numérique trouvée
        If Not IndexDebutNumerique = -1 Then
            ' Only the first run is tried. If it overflows Integer, TryParse leaves 0 and no later
            ' run is tried: "x99999999999 y5" gives 0.
            Integer.TryParse( _
                    Texte.Substring(IndexDebutNumerique, IndexFinNumerique - IndexDebutNumerique + 1),
                    Valeur)
        End If

        Return Valeur
    End Function

#End Region

#Region " Math "

    ''' <summary>
    ''' Tronque un <see cref="Double"/> à une décimale spécifiée.
    ''' </summary>
    ''' <param name="Valeur">Valeur à tronquer.</param>
    ''' <param name="Decimale">Nombre de décimale à conserver.</param>
    Public Shared Function Tronquer(Valeur As Double, Decimale As Integer) As Double
        ' This truncates toward zero: (2.567, 2) gives 2.56 and (-2.567, 1) gives -2.5. A negative
        ' Decimale cuts integer digits: (1234, -2) gives 1200. Results follow the Double rounding
        ' of Valeur * Diviseur.
        Dim Diviseur As Double = 10 ^ Decimale
        Return Math.Truncate(Valeur * Diviseur) / Diviseur
    End Function

#End Region

End Class
