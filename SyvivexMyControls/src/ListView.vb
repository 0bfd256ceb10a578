''' <summary>
''' Extends the ListView so that, with CheckBoxes on, pressing any mouse button on an item's label
''' toggles its check state before normal handling, and message &amp;H203 never reaches the base
''' window procedure; DoubleBuffered is exposed publicly and starts False.
''' </summary>
Public Class ListView
    Inherits System.Windows.Forms.ListView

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

    ''' <summary>
    ''' Ignorer les doubles clics gauches
    ''' </summary>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If m.Msg = &H203 Then
            Return
        End If

        MyBase.WndProc(m)

    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)

        If Me.CheckBoxes Then
            Dim Element As ListViewItem = GetItemAt(e.X, e.Y)
            If Element IsNot Nothing Then
                ' Only the label area counts; presses on the check box itself or outside any item
                ' are left to the base.
                If Element.GetBounds(ItemBoundsPortion.Label).Contains(e.Location) Then
                    'uniquement si on a cliqué sur la ligne
                    Element.Checked = Not Element.Checked
                End If
            End If
        End If

        MyBase.OnMouseDown(e)

    End Sub

End Class
