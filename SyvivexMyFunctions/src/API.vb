Imports System.Runtime.InteropServices

''' <summary>
''' Appels à l'API Windows (user32).
''' </summary>
Public Class API

    ''' <summary>
    ''' Masque le curseur d'insertion (caret) de la fenêtre spécifiée.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="HideCaret")>
    Public Shared Function HideCaret(ByVal hWnd As IntPtr) As Boolean
    End Function

End Class
