' Lists the cultures an application ships resources for and their display names. ListerLangues
' takes the neutral culture from the assembly's NeutralResourcesLanguage attribute, then adds each
' subfolder of the assembly's folder that holds a satellite "<name>.resources.dll". Both public
' functions pass Assembly.GetCallingAssembly, so NoInlining keeps them as real calls and the
' caller's assembly is the one examined.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.CompilerServices

Public Class Langue

    ''' <summary>
    ''' Codes des langues du programme appelant : sa langue neutre, puis chaque répertoire
    ''' satellite qui contient ses ressources.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function ObtenirLangues() As String()
        Return ListerLangues(Assembly.GetCallingAssembly)
    End Function

    ''' <summary>
    ''' Noms natifs des langues, dans l'ordre de <see cref="ObtenirLangues"/>.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function ObtenirNomLangues() As String()
        Dim Codes As String() = ListerLangues(Assembly.GetCallingAssembly)
        Dim Noms(Codes.Length - 1) As String
        Dim Nom As String

        For i As Integer = 0 To Codes.Length - 1
            Nom = CultureInfo.GetCultureInfo(Codes(i)).NativeName
            ' Only the first letter of the native name is capitalised, so "français" becomes
            ' "Français".
            Noms(i) = Nom.Substring(0, 1).ToUpper & Nom.Substring(1)
        Next

        Return Noms
    End Function

    Private Shared Function ListerLangues(Programme As Assembly) As String()
        Dim Langues As New List(Of String)
        ' Without the attribute no neutral code is listed, and only satellite folders count.
        Dim Neutre As NeutralResourcesLanguageAttribute = CType(Attribute.GetCustomAttribute(Programme, GetType(NeutralResourcesLanguageAttribute)), NeutralResourcesLanguageAttribute)
        Dim Ressources As String = Programme.GetName.Name & ".resources.dll"

        If Neutre IsNot Nothing Then
            Langues.Add(Neutre.CultureName)
        End If

        ' The folder name is used unchanged as the culture code, and a folder is kept only if it
        ' contains the satellite file.
        For Each Repertoire As String In Directory.GetDirectories(Path.GetDirectoryName(Programme.Location))
            If File.Exists(Path.Combine(Repertoire, Ressources)) Then
                Langues.Add(Path.GetFileName(Repertoire))
            End If
        Next

        Return Langues.ToArray
    End Function

End Class
