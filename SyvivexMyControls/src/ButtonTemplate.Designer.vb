<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ButtonTemplate
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btModele = New System.Windows.Forms.Button()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCharger = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSauvegarder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSupprimer = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsFichierModele = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tssSeparateur = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiNouveauModele = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsMenu.SuspendLayout()
        Me.cmsFichierModele.SuspendLayout()
        Me.SuspendLayout()
        '
        'btModele
        '
        Me.btModele.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btModele.Location = New System.Drawing.Point(0, 0)
        Me.btModele.Name = "btModele"
        Me.btModele.Size = New System.Drawing.Size(75, 23)
        Me.btModele.TabIndex = 0
        Me.btModele.Text = "btModele"
        Me.btModele.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.btModele.UseVisualStyleBackColor = True
        '
        'cmsMenu
        '
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCharger, Me.tsmiSauvegarder, Me.tsmiSupprimer})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.ShowImageMargin = False
        Me.cmsMenu.Size = New System.Drawing.Size(138, 70)
        '
        'tsmiCharger
        '
        Me.tsmiCharger.Name = "tsmiCharger"
        Me.tsmiCharger.Size = New System.Drawing.Size(137, 22)
        Me.tsmiCharger.Text = "tsmiCharger"
        '
        'tsmiSauvegarder
        '
        Me.tsmiSauvegarder.Name = "tsmiSauvegarder"
        Me.tsmiSauvegarder.Size = New System.Drawing.Size(137, 22)
        Me.tsmiSauvegarder.Text = "tsmiSauvegarder"
        '
        'tsmiSupprimer
        '
        Me.tsmiSupprimer.Name = "tsmiSupprimer"
        Me.tsmiSupprimer.Size = New System.Drawing.Size(137, 22)
        Me.tsmiSupprimer.Text = "tsmiSupprimer"
        '
        'cmsFichierModele
        '
        Me.cmsFichierModele.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssSeparateur, Me.tsmiNouveauModele})
        Me.cmsFichierModele.Name = "cmsFichierModele"
        Me.cmsFichierModele.ShowImageMargin = False
        Me.cmsFichierModele.Size = New System.Drawing.Size(161, 32)
        '
        'tssSeparateur
        '
        Me.tssSeparateur.Name = "tssSeparateur"
        Me.tssSeparateur.Size = New System.Drawing.Size(157, 6)
        '
        'tsmiNouveauModele
        '
        Me.tsmiNouveauModele.Name = "tsmiNouveauModele"
        Me.tsmiNouveauModele.Size = New System.Drawing.Size(160, 22)
        Me.tsmiNouveauModele.Text = "tsmiNouveauModele"
        '
        'SyvivexBoutonModele
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btModele)
        Me.Name = "SyvivexBoutonModele"
        Me.Size = New System.Drawing.Size(75, 23)
        Me.cmsMenu.ResumeLayout(False)
        Me.cmsFichierModele.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents btModele As System.Windows.Forms.Button
    Private WithEvents cmsMenu As ContextMenuStrip
    Private WithEvents tsmiCharger As ToolStripMenuItem
    Private WithEvents tsmiSauvegarder As ToolStripMenuItem
    Private WithEvents tsmiSupprimer As ToolStripMenuItem
    Private WithEvents cmsFichierModele As ContextMenuStrip
    Private WithEvents tssSeparateur As ToolStripSeparator
    Private WithEvents tsmiNouveauModele As ToolStripMenuItem
End Class
