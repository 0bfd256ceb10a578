<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConnexionReseau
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormConnexionReseau))
        Me.btOK = New System.Windows.Forms.Button()
        Me.btAnnuler = New System.Windows.Forms.Button()
        Me.gbConnexionReseau = New Syvivex.MyControls.GroupBox()
        Me.ipAdresseIp = New Syvivex.MyControls.IpAddressControl()
        Me.numPort = New System.Windows.Forms.NumericUpDown()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.lblAdresseIP = New System.Windows.Forms.Label()
        Me.gbConnexionReseau.SuspendLayout()
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btOK
        '
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Location = New System.Drawing.Point(230, 124)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "btOK"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'btAnnuler
        '
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btAnnuler.Location = New System.Drawing.Point(311, 124)
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btAnnuler.TabIndex = 3
        Me.btAnnuler.Text = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'gbConnexionReseau
        '
        Me.gbConnexionReseau.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbConnexionReseau.Controls.Add(Me.ipAdresseIp)
        Me.gbConnexionReseau.Controls.Add(Me.lblAdresseIP)
        Me.gbConnexionReseau.Controls.Add(Me.numPort)
        Me.gbConnexionReseau.Controls.Add(Me.lblPort)
        Me.gbConnexionReseau.DoubleBuffered = False
        Me.gbConnexionReseau.Image = My.Resources.Resources.ServeurClient24x24
        Me.gbConnexionReseau.Location = New System.Drawing.Point(12, 12)
        Me.gbConnexionReseau.Name = "gbConnexionReseau"
        Me.gbConnexionReseau.Padding = New System.Windows.Forms.Padding(21, 28, 0, 0)
        Me.gbConnexionReseau.Size = New System.Drawing.Size(374, 106)
        Me.gbConnexionReseau.TabIndex = 192
        Me.gbConnexionReseau.Text = "gbConnexionReseau"
        Me.gbConnexionReseau.TextColor = System.Drawing.Color.Black
        Me.gbConnexionReseau.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'ipAdresseIp
        '
        Me.ipAdresseIp.DoubleBuffered = False
        Me.ipAdresseIp.InterceptArrowKeys = False
        Me.ipAdresseIp.Location = New System.Drawing.Point(158, 29)
        Me.ipAdresseIp.Name = "ipAdresseIp"
        Me.ipAdresseIp.Size = New System.Drawing.Size(126, 20)
        Me.ipAdresseIp.TabIndex = 0
        Me.ipAdresseIp.Text = "000 . 000 . 000 . 000"
        Me.ipAdresseIp.Value = CType(resources.GetObject("ipAdresseIp.Value"), System.Net.IPAddress)
        '
        'numPort
        '
        Me.numPort.Location = New System.Drawing.Point(158, 61)
        Me.numPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPort.Name = "numPort"
        Me.numPort.Size = New System.Drawing.Size(75, 20)
        Me.numPort.TabIndex = 1
        Me.numPort.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(24, 63)
        Me.lblPort.Margin = New System.Windows.Forms.Padding(3)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(128, 26)
        Me.lblPort.TabIndex = 188
        Me.lblPort.Text = "lblPort"
        '
        'lblAdresseIP
        '
        Me.lblAdresseIP.Location = New System.Drawing.Point(24, 31)
        Me.lblAdresseIP.Margin = New System.Windows.Forms.Padding(3)
        Me.lblAdresseIP.Name = "lblAdresseIP"
        Me.lblAdresseIP.Size = New System.Drawing.Size(128, 26)
        Me.lblAdresseIP.TabIndex = 189
        Me.lblAdresseIP.Text = "lblAdresseIP"
        '
        'FormConnexionReseau
        '
        Me.AcceptButton = Me.btOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.ClientSize = New System.Drawing.Size(398, 156)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.gbConnexionReseau)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConnexionReseau"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormConnexion"
        Me.gbConnexionReseau.ResumeLayout(False)
        CType(Me.numPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btOK As Button
    Friend WithEvents btAnnuler As Button
    Friend WithEvents gbConnexionReseau As Syvivex.MyControls.GroupBox
    Friend WithEvents ipAdresseIp As Syvivex.MyControls.IpAddressControl
    Friend WithEvents numPort As NumericUpDown
    Friend WithEvents lblPort As Label
#Disable Warning IDE1006 ' Styles d'affectation de noms
    Friend WithEvents lblAdresseIP As Label
#Enable Warning IDE1006 ' Styles d'affectation de noms
End Class
