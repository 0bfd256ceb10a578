' Defines small value-and-label pairs for list controls: each class holds an Id of a fixed type
' and a display string Valeur, and ToString returns Valeur so controls that show items through
' ToString display the label. Most classes nest a Comparer that orders items by Valeur alone with
' an ordinal string comparison, ascending or descending as chosen in its constructor, and never
' looks at Id. ColorItem's Comparer instead reads Id as a packed ARGB integer and orders by alpha,
' hue, saturation and brightness. ImageItem also carries an IndexImage and a Retrait value, and
' has no comparer.
Namespace BoxItem
Public Class ImageItem

#Region "Constructeur"
    ''' <summary>
    ''' Leaves Id and Valeur as Nothing and both integers at 0, whereas the shorter overloads below
    ''' default IndexImage to -1.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Property Id As Object
    Public Property Valeur As String
    Public Property IndexImage As Integer
    Public Property Retrait As Integer
#End Region

#Region "Constructeurs"
    ''' <summary>
    ''' Both shorter overloads chain to the four-argument constructor, supplying -1 for a missing
    ''' IndexImage and 0 for a missing Retrait.
    ''' </summary>
    Public Sub New(Id As Object, Valeur As String)
        Me.New(Id, Valeur, -1, 0)
    End Sub
    Public Sub New(Id As Object, Valeur As String, IndexImage As Integer)
        Me.New(Id, Valeur, IndexImage, 0)
    End Sub
    Public Sub New(Id As Object, Valeur As String, IndexImage As Integer, Retrait As Integer)
        Me.Id = Id
        Me.Valeur = Valeur
        Me.IndexImage = IndexImage
        Me.Retrait = Retrait
    End Sub
#End Region

#Region "Méthodes"
    ''' <summary>
    ''' Returning Valeur rather than Id makes the label what a ListBox or ComboBox shows when it
    ''' displays items through ToString.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
End Class

''' <summary>
''' Pairs a Boolean Id with a label; because Comparer ignores Id, two items with the same Valeur
''' compare equal whatever their Ids.
''' </summary>
Public Class BoolItem

#Region "Constructeur"
    Public Sub New(Id As Boolean, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Boolean
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of BoolItem)

#Region "Constructeur"
        ''' <summary>
        ''' _Tri becomes 1 for ascending or -1 for descending; multiplying the comparison result by
        ''' it reverses the order without a second code path.
        ''' </summary>
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As BoolItem, y As BoolItem) As Integer _
            Implements IComparer(Of BoolItem).Compare

            ' CompareOrdinal compares character codes, so uppercase sorts before lowercase:
            ' ascending puts "Zebra" before "apple" because 'Z' is 90 and 'a' is 97. A Nothing
            ' Valeur sorts before any string, while a Nothing item makes x.Valeur throw.
            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Its Comparer orders by label only, never numerically by Id, so labels "10" and "9" sort
''' ascending as "10" then "9".
''' </summary>
Public Class IntItem

#Region "Constructeur"
    Public Sub New(Id As Integer, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Integer
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of IntItem)

#Region "Constructeur"
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As IntItem, y As IntItem) As Integer _
            Implements IComparer(Of IntItem).Compare

            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Same label-only ordinal ordering as the other item classes; the Byte type limits Id to 0 through
''' 255.
''' </summary>
Public Class ByteItem

#Region "Constructeur"
    Public Sub New(Id As Byte, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Byte
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of ByteItem)

#Region "Constructeur"
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As ByteItem, y As ByteItem) As Integer _
            Implements IComparer(Of ByteItem).Compare

            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Long-keyed pair whose Comparer, like the others, sorts by Valeur and ignores Id.
''' </summary>
Public Class LongItem

#Region "Constructeur"
    Public Sub New(Id As Long, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Long
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of LongItem)

#Region "Constructeur"
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As LongItem, y As LongItem) As Integer _
            Implements IComparer(Of LongItem).Compare

            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Guid-keyed pair; sorting follows Valeur, since Guid values carry no useful order here.
''' </summary>
Public Class GuidItem

#Region "Constructeur"
    Public Sub New(Id As Guid, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Guid
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of GuidItem)

#Region "Constructeur"
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As GuidItem, y As GuidItem) As Integer _
            Implements IComparer(Of GuidItem).Compare

            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Both Id and Valeur are strings, yet the Comparer still uses Valeur only, so items sharing a
''' label but differing in Id are ties.
''' </summary>
Public Class StringItem

#Region "Constructeur"
    Public Sub New(Id As String, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As String
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of StringItem)

#Region "Constructeur"
        Public Sub New(Optional TriAscendant As Boolean = True)
            If TriAscendant Then
                _Tri = 1
            Else
                _Tri = -1
            End If
        End Sub
#End Region

#Region "Champs privés"
        Private _Tri As Integer
#End Region

#Region "Implémentation IComparer"
        Function Compare(x As StringItem, y As StringItem) As Integer _
            Implements IComparer(Of StringItem).Compare

            Return _Tri * String.CompareOrdinal(x.Valeur, y.Valeur)
        End Function
#End Region
    End Class
#End Region
End Class

''' <summary>
''' Id holds a colour as a packed 32-bit ARGB Integer, the form Color.ToArgb returns and
''' Color.FromArgb accepts; Valeur is its label.
''' </summary>
Public Class ColorItem

#Region "Constructeur"
    Public Sub New(Id As Integer, Valeur As String)
        Me.Id = Id
        Me.Valeur = Valeur
    End Sub
#End Region

#Region "Propriétés publiques"
    Public Overloads Property Id As Integer
    Public Overloads Property Valeur As String
#End Region

#Region "Méthodes"
    Public Overrides Function ToString() As String
        Return Valeur
    End Function
#End Region
#Region "Classe de tri"
    Public Class Comparer : Implements Collections.Generic.IComparer(Of ColorItem)

#Region "Constructeur"
        ''' <summary>
        ''' Takes no direction argument, so this comparer only sorts in one fixed order.
        ''' </summary>
        Public Sub New()
        End Sub
#End Region

#Region "Implémentation IComparer"
        Public Function Compare(x As ColorItem, y As ColorItem) As Integer _
            Implements IComparer(Of ColorItem).Compare
            ' Keys are compared in turn and the first difference decides: alpha, then hue (0 to
            ' 360), saturation, brightness. Opaque red (hue 0) sorts before opaque blue (hue 240),
            ' and any partly transparent colour sorts before every fully opaque one because its
            ' alpha is lower.
            Dim Couleur1 As Color = Color.FromArgb(x.Id)
            Dim Couleur2 As Color = Color.FromArgb(y.Id)

            If Couleur1.A < Couleur2.A Then
                Return -1
            ElseIf Couleur1.A > Couleur2.A Then
                Return 1
            ElseIf Couleur1.GetHue < Couleur2.GetHue Then
                Return -1
            ElseIf Couleur1.GetHue > Couleur2.GetHue Then
                Return 1
            ElseIf Couleur1.GetSaturation < Couleur2.GetSaturation Then
                Return -1
            ElseIf Couleur1.GetSaturation > Couleur2.GetSaturation Then
                Return 1
            ElseIf Couleur1.GetBrightness < Couleur2.GetBrightness Then
                Return -1
            ElseIf Couleur1.GetBrightness > Couleur2.GetBrightness Then
                Return 1
            End If

            ' Only colours matching on all four keys tie; Valeur is never consulted, so the label
            ' plays no part in the ordering.
            Return 0
        End Function
#End Region
    End Class
#End Region
End Class
End Namespace
