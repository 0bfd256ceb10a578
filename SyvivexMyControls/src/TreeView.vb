Option Explicit On 'doit figurer à la ligne 1
Option Strict On 'doit figurer à la ligne 1

''' <summary>
''' Tree that can keep a single top-level branch open and can refuse selection of nodes that have
''' children.
''' </summary>
Public Class TreeView
    Inherits System.Windows.Forms.TreeView

    Private _DevelopperNoeudReduireAutresNoeuds As Boolean 'les noeuds parents se réduisent les uns les autres s'ils sont déployés
    Private _EmpecherSelectionNoeudParent As Boolean
    Private _EmpecherDevelopperReduireDoubleClic As Boolean 'la valeur True empêche de développer / réduire en double-cliquant sur un noeud
    ''' <summary>
    ''' Set by OnMouseDown so the expand and collapse handlers raised by the same click can tell a
    ''' double click apart.
    ''' </summary>
    Private _DoubleClic As Boolean
    ''' <summary>
    ''' Node painted with highlight colors in OnValidating; its colors are reset on the next
    ''' selection.
    ''' </summary>
    Private _NoeudPrecedentSelectionne As System.Windows.Forms.TreeNode

    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = False   'm'insiper -> False
        Me._DevelopperNoeudReduireAutresNoeuds = False
        Me._EmpecherDevelopperReduireDoubleClic = False
        Me._EmpecherSelectionNoeudParent = False
    End Sub


    Public Shadows Property DoubleBuffered As Boolean
        Get
            Return MyBase.DoubleBuffered
        End Get
        Set(value As Boolean)
            MyBase.DoubleBuffered = value
        End Set
    End Property

    Public Property DevelopperNoeudReduireAutresNoeuds As Boolean
        Get
            Return Me._DevelopperNoeudReduireAutresNoeuds
        End Get
        Set
            ' Clearing the selection, then collapsing everything, starts the new mode from a tree
            ' with no open branch (a selected child would otherwise hand the selection to its
            ' parent, which OnBeforeSelect opens again).
            Me._DevelopperNoeudReduireAutresNoeuds = Value
            MyBase.SelectedNode = Nothing
            MyBase.CollapseAll()
        End Set
    End Property

    Public Property EmpecherDevelopperReduireDoubleClic As Boolean
        Get
            Return Me._EmpecherDevelopperReduireDoubleClic
        End Get
        Set
            Me._EmpecherDevelopperReduireDoubleClic = Value
        End Set
    End Property

    Public Property EmpecherSelectionNoeudParent As Boolean
        Get
            Return Me._EmpecherSelectionNoeudParent
        End Get
        Set
            Me._EmpecherSelectionNoeudParent = Value
        End Set
    End Property

    Protected Overrides Sub OnBeforeSelect(e As System.Windows.Forms.TreeViewCancelEventArgs)
        MyBase.OnBeforeSelect(e)
        If Me._DevelopperNoeudReduireAutresNoeuds AndAlso e.Node.Parent Is Nothing Then 'Seuls les noeuds de premier niveau se replient les uns les autres
            'Réduit le noeud parent déployé et précédemment sélectionné
            If MyBase.SelectedNode IsNot Nothing Then
                ' A selected top-level node collapses unless it is the node being selected again;
                ' a selected child collapses its parent unless that parent is the target.
                If MyBase.SelectedNode.Parent Is Nothing Then 'C'est un noeud parent
                    If MyBase.SelectedNode.GetHashCode <> e.Node.GetHashCode Then 'Le noeud n'a pas été déjà sélectionné
                        MyBase.SelectedNode.Collapse()
                    End If
                ElseIf MyBase.SelectedNode.Parent.GetHashCode <> e.Node.GetHashCode Then 'C'est un noeud enfant de premier niveau
                    'Le noeud parent du noeud enfant de premier niveau n'a pas été déjà sélectionné
                    MyBase.SelectedNode.Parent.Collapse()
                End If
            End If

            'Déploie le noeud parent sélectionné
            If Not e.Node.IsExpanded Then
                e.Node.Expand()
            End If
        End If
        ' Setting SelectedNode to the first child raises OnBeforeSelect again, so the selection
        ' descends until it reaches a node with no children.
        If Me._EmpecherSelectionNoeudParent AndAlso e.Node.Nodes.Count > 0 Then
            e.Cancel = True
            'Sélectionne le premier noeud enfant en cas de noeud parent sélectionné
            MyBase.SelectedNode = e.Node.Nodes(0)
        End If
    End Sub

    Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
        If Me._NoeudPrecedentSelectionne IsNot Nothing Then
            ' Reverts to the tree's own colors what OnValidating painted.
            Me._NoeudPrecedentSelectionne.BackColor = Me.BackColor
            Me._NoeudPrecedentSelectionne.ForeColor = Me.ForeColor
        End If
        MyBase.OnAfterSelect(e)
    End Sub

    Protected Overrides Sub OnBeforeCollapse(e As TreeViewCancelEventArgs)
        ' The flag reflects only the last mouse-down, so keyboard and single-click toggles are
        ' never cancelled here.
        If Me._DoubleClic AndAlso Me._EmpecherDevelopperReduireDoubleClic Then
            e.Cancel = True
        End If
        MyBase.OnBeforeCollapse(e)
    End Sub

    Protected Overrides Sub OnBeforeExpand(e As TreeViewCancelEventArgs)
        If Me._DoubleClic AndAlso Me._EmpecherDevelopperReduireDoubleClic Then
            e.Cancel = True
        End If
        ' Collapses every other expanded top-level node first, so at most one top-level branch
        ' stays open.
        If Me._DevelopperNoeudReduireAutresNoeuds AndAlso e.Node.Parent Is Nothing Then 'Seuls les noeuds de premier niveau se replient les uns les autres
            For i As Integer = 0 To MyBase.Nodes.Count - 1
                If MyBase.Nodes(i).GetHashCode <> e.Node.GetHashCode AndAlso MyBase.Nodes(i).IsExpanded Then
                    MyBase.Nodes(i).Collapse()
                End If
            Next
        End If
        MyBase.OnBeforeExpand(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' Clicks is 2 on the second press of a double click.
        If e.Clicks >= 2 Then
            Me._DoubleClic = True
        Else
            Me._DoubleClic = False
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' A key ends the last double click, so a keyboard toggle is never cancelled.
        Me._DoubleClic = False
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnNodeMouseClick(e As TreeNodeMouseClickEventArgs)
        ' Right-clicking does not move the selection on its own; selecting here lets a context
        ' menu act on the clicked node.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            MyBase.SelectedNode = e.Node
        End If
        MyBase.OnNodeMouseClick(e)
    End Sub

    Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
        ' When focus leaves, the selected node keeps the system highlight colors so the selection
        ' stays visible.
        If MyBase.SelectedNode IsNot Nothing Then
            MyBase.SelectedNode.BackColor = System.Drawing.Color.FromKnownColor(KnownColor.Highlight)
            MyBase.SelectedNode.ForeColor = System.Drawing.Color.FromKnownColor(KnownColor.HighlightText)
            Me._NoeudPrecedentSelectionne = MyBase.SelectedNode
        End If
        MyBase.OnValidating(e)
    End Sub

End Class
