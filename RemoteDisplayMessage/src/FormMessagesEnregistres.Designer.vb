<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMessagesEnregistres
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.btOK = New System.Windows.Forms.Button()
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.gbMessagesEnregistres = New Syvivex.MyControls.GroupBox()
        Me.txtMessages = New System.Windows.Forms.TextBox()
        Me.gbMessagesEnregistres.SuspendLayout()
        Me.SuspendLayout()
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(390, 274)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 1
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btAnnuler
        '
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(471, 274)
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btAnnuler.TabIndex = 2
        Me.btAnnuler.Text = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'gbMessagesEnregistres
        '
        Me.gbMessagesEnregistres.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMessagesEnregistres.Controls.Add(Me.txtMessages)
        Me.gbMessagesEnregistres.DoubleBuffered = False
        Me.gbMessagesEnregistres.Image = My.Resources.Resources.Message24x24
        Me.gbMessagesEnregistres.Location = New System.Drawing.Point(12, 12)
        Me.gbMessagesEnregistres.Name = "gbMessagesEnregistres"
        Me.gbMessagesEnregistres.Padding = New System.Windows.Forms.Padding(21, 28, 0, 0)
        Me.gbMessagesEnregistres.Size = New System.Drawing.Size(534, 256)
        Me.gbMessagesEnregistres.TabIndex = 0
        Me.gbMessagesEnregistres.Text = "gbMessagesEnregistres"
        Me.gbMessagesEnregistres.TextColor = System.Drawing.Color.Black
        Me.gbMessagesEnregistres.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'txtMessages
        '
        Me.txtMessages.AcceptsReturn = True
        Me.txtMessages.Location = New System.Drawing.Point(24, 31)
        Me.txtMessages.Multiline = True
        Me.txtMessages.Name = "txtMessages"
        Me.txtMessages.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMessages.Size = New System.Drawing.Size(494, 215)
        Me.txtMessages.TabIndex = 0
        Me.txtMessages.WordWrap = False
        '
        'FormMessagesEnregistres
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(558, 306)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbMessagesEnregistres)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMessagesEnregistres"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormMessagesEnregistres"
        Me.gbMessagesEnregistres.ResumeLayout(False)
        Me.gbMessagesEnregistres.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btOK As Button
    Friend WithEvents btAnnuler As Button
    Friend WithEvents gbMessagesEnregistres As Syvivex.MyControls.GroupBox
    Friend WithEvents txtMessages As TextBox
End Class
