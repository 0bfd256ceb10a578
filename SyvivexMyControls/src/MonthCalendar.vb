''' <summary>
''' Extends the MonthCalendar to expose DoubleBuffered publicly, starting False, and to drop window
''' message &amp;H20A before the base window procedure sees it.
''' </summary>
Public Class MonthCalendar
    Inherits System.Windows.Forms.MonthCalendar

    Public Shadows Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Sub New()
        MyBase.DoubleBuffered = False
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg <> &H20A Then
            MyBase.WndProc(m)
        End If
    End Sub

End Class
