''' <summary>
''' Computes a 16-bit CRC with no final XOR, in a left-shifting normal form and a right-shifting
''' reflected form.
''' </summary>
Public Class CRC

    ''' <summary>
    ''' Calcule le code de controle de redondance cyclique sur 16 bits en mode normal.
    ''' </summary>    
    ''' <param name="Chaine">Chaine de caractère sur laquelle appliquer le CRC sur ces <paramref name="IndexDebut"/> à <paramref name="IndexFin"/>.</param>
    ''' <param name="Polynome">Polynôme générateur (16 bits).</param>
    ''' <param name="Initialisation">Valeur d’initialisation (16 bit).</param>
    ''' <param name="IndexDebut">Index du premier caractère de <paramref name="Chaine"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer à partir du premier caractère.</param>
    ''' <param name="IndexFin">Index du dernier caractère de <paramref name="Chaine"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer jusqu'au caractère final.</param>
    ''' <returns>CRC sur 16 bit de type <see cref="Integer"/>.</returns>
    Public Shared Function CalculerCrc(Chaine As String, Polynome As UInteger, Initialisation As UInteger, Optional IndexDebut As Integer = -1, Optional IndexFin As Integer = -1) As Integer
        ' Code page 1252 gives one byte per character, so string indexes map directly to byte
        ' indexes. Characters outside that code page are replaced.
        Return CalculerCrc(Text.Encoding.GetEncoding(1252).GetBytes(Chaine), Polynome, Initialisation, IndexDebut, IndexFin)
    End Function

    ''' <summary>
    ''' Calcule le code de controle de redondance cyclique sur 16 bits en mode normal.
    ''' </summary>    
    ''' <param name="Donnees">Tableau de byte sur lequel appliquer le CRC sur ces <paramref name="IndexDebut"/> à <paramref name="IndexFin"/>.</param>
    ''' <param name="Polynome">Polynôme générateur (16 bits).</param>
    ''' <param name="Initialisation">Valeur d’initialisation (16 bit).</param>
    ''' <param name="IndexDebut">Index du premier byte de <paramref name="Donnees"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer à partir du premier byte.</param>
    ''' <param name="IndexFin">Index du dernier byte de <paramref name="Donnees"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer jusqu'au byte final.</param>
    ''' <returns>CRC sur 16 bit de type <see cref="Integer"/>.</returns>
    Public Shared Function CalculerCrc(Donnees() As Byte, Polynome As UInteger, Initialisation As UInteger, Optional IndexDebut As Integer = -1, Optional IndexFin As Integer = -1) As Integer
        ' Only the low 16 bits of Initialisation are used. Indexes are inclusive. With an empty
        ' array and the defaults, or when IndexDebut is past IndexFin, the loop does not run and
        ' this value is returned. Any other out-of-range index throws IndexOutOfRangeException.
        Dim CRC As Integer = Initialisation And &HFFFF&
        Dim Donnee As Integer
        Dim i As Integer
        Dim j As Integer

        If IndexDebut = -1 Then
            IndexDebut = 0
        End If
        If IndexFin = -1 Then
            IndexFin = Donnees.Length - 1
        End If

        'Calcul CRC
        For i = IndexDebut To IndexFin
            ' Example: Polynome &H1021 over the bytes of "123456789" gives &H29B1 with
            ' Initialisation &HFFFF, and &H31C3 with 0.
            Donnee = Donnees(i)

            'Transfert sur 16 bit gauche
            CRC = CRC Xor (Donnee << 8)

            'Boucle de decalage
            For j = 0 To 7
                'Test bit16
                If (CRC And &H8000) Then   'Le bit le plus à gauche est un 1
                    ' Bit 15 is tested before the shift. The bits pushed past bit 15 are cleared
                    ' by the mask after the If.
                    CRC = (CRC << 1) Xor Polynome
                Else  'Le bit le plus à gauche est un 0
                    CRC <<= 1
                End If

                'Force sur 16 bits
                CRC = CRC And &HFFFF
            Next j
        Next i

        'Retourne le signe à UNSIGN et met sur 16 bit
        Return CRC And &HFFFF
    End Function

    ''' <summary>
    ''' Calcule le code de controle de redondance cyclique sur 16 bit en mode inversé.
    ''' </summary>    
    ''' <param name="Chaine">Chaine de caractère <see cref="String"/> sur laquelle appliquer le CRC sur ces <paramref name="IndexDebut"/> à <paramref name="IndexFin"/>.</param>
    ''' <param name="Polynome">Polynôme générateur (16 bits).</param>
    ''' <param name="Initialisation">Valeur d’initialisation (16 bit).</param>
    ''' <param name="IndexDebut">Index du premier caractère de <paramref name="Chaine"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer à partir du premier caractère.</param>
    ''' <param name="IndexFin">Index du dernier caractère de <paramref name="Chaine"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer jusqu'au caractère final.</param>
    ''' <returns>CRC sur 16 bit de type <see cref="Integer"/>.</returns>
    Public Shared Function CalculerCrcInverser(Chaine As String, Polynome As UInteger, Initialisation As UInteger, Optional IndexDebut As Integer = -1, Optional IndexFin As Integer = -1) As Integer
        Return CalculerCrcInverser(Text.Encoding.GetEncoding(1252).GetBytes(Chaine), Polynome, Initialisation, IndexDebut, IndexFin)
    End Function

    ''' <summary>
    ''' Calcule le code de controle de redondance cyclique sur 16 bit en mode inversé.
    ''' </summary>    
    ''' <param name="Donnees">Tableau de byte sur lequel appliquer le CRC sur ces <paramref name="IndexDebut"/> à <paramref name="IndexFin"/>.</param>
    ''' <param name="Polynome">Polynôme générateur (16 bits).</param>
    ''' <param name="Initialisation">Valeur d’initialisation (16 bit).</param>
    ''' <param name="IndexDebut">Index du premier caractère de <paramref name="Donnees"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer à partir du premier caractère.</param>
    ''' <param name="IndexFin">Index du dernier caractère de <paramref name="Donnees"/> où appliquer le CRC. Passer la valeur -1 si le CRC doit être effectuer jusqu'au caractère final.</param>
    ''' <returns>CRC sur 16 bit de type <see cref="Integer"/>.</returns>
    Public Shared Function CalculerCrcInverser(Donnees() As Byte, Polynome As UInteger, Initialisation As UInteger, Optional IndexDebut As Integer = -1, Optional IndexFin As Integer = -1) As Integer
        ' In reflected form, Polynome must be given bit-reversed, for example &HA001 for &H8005.
        ' Over "123456789" that gives &HBB3D with Initialisation 0 and &H4B37 with &HFFFF.
        Dim CRC As Integer = Initialisation And &HFFFF&
        Dim i As Integer
        Dim j As Integer

        If IndexDebut = -1 Then
            IndexDebut = 0
        End If
        If IndexFin = -1 Then
            IndexFin = Donnees.Length - 1
        End If

        'Calcul CRC
        For i = IndexDebut To IndexFin
            'Transfert sur 16 bit droit
            CRC = CRC Xor Donnees(i)

            'Boucle de decalage
            For j = 0 To 7
                'Test bit16
                If (CRC And &H1) Then   'Le bit le plus à droit est un 1
                    ' Nothing masks CRC inside this loop, so Polynome must fit in 16 bits. Any
                    ' higher bit would be shifted back into the low 16 bits.
                    CRC = (CRC >> 1) Xor Polynome
                Else  'Le bit le plus à droit est un 0
                    CRC >>= 1
                End If
            Next j
        Next i

        'Retourne le signe à UNSIGN et met sur 16 bit
        Return CRC And &HFFFF
    End Function

End Class
