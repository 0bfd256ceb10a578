<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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

        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.msMenu = New System.Windows.Forms.MenuStrip()
        Me.tsmiParametres = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConnexionReseau = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeparateur1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRepertoireMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeparateur2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiLangue = New System.Windows.Forms.ToolStripMenuItem()
        Me.ssInformations = New System.Windows.Forms.StatusStrip()
        Me.tsslConnexionReseau = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslConnexionReseauValeur = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ttInfoBulle = New System.Windows.Forms.ToolTip(Me.components)
        Me.tcMenu = New System.Windows.Forms.TabControl()
        Me.tpEnvoiMessage = New System.Windows.Forms.TabPage()
        Me.gbEnvoiMessage = New Syvivex.MyControls.GroupBox()
        Me.lblMessagesEnregistres = New System.Windows.Forms.Label()
        Me.lblMessageEnvoyer = New System.Windows.Forms.Label()
        Me.btEnvoyer = New System.Windows.Forms.Button()
        Me.btUrgent = New System.Windows.Forms.Button()
        Me.btCacher = New System.Windows.Forms.Button()
        Me.chkEnregistrerMessage = New System.Windows.Forms.CheckBox()
        Me.cbMessagesEnregistres = New Syvivex.MyControls.ComboBox()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.gbEffacerMessage = New Syvivex.MyControls.GroupBox()
        Me.lblNumeroLigne = New System.Windows.Forms.Label()
        Me.btEffacerLigne = New System.Windows.Forms.Button()
        Me.numEffacerLigne = New System.Windows.Forms.NumericUpDown()
        Me.tpHistoriqueMessages = New System.Windows.Forms.TabPage()
        Me.gbHistoriqueMessages = New Syvivex.MyControls.GroupBox()
        Me.lblFichierHistoriqueMessages = New System.Windows.Forms.Label()
        Me.btEnregistrerSousHistoriqueMessages = New System.Windows.Forms.Button()
        Me.dgvHistoriqueMessages = New System.Windows.Forms.DataGridView()
        Me.colHistoriqueMessagesHeure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHistoriqueMessagesType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHistoriqueMessagesMessage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tpHistoriqueTemps = New System.Windows.Forms.TabPage()
        Me.gbHistoriqueTemps = New Syvivex.MyControls.GroupBox()
        Me.lblFichierHistoriqueTemps = New System.Windows.Forms.Label()
        Me.btEnregistrerSousHistoriqueTemps = New System.Windows.Forms.Button()
        Me.dgvHistoriqueTemps = New System.Windows.Forms.DataGridView()
        Me.colHistoriqueTempsHeure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHistoriqueTempsSecteur = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHistoriqueTempsInfo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FileSystemWatcher = New System.IO.FileSystemWatcher()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.msMenu.SuspendLayout()
        Me.ssInformations.SuspendLayout()
        Me.tcMenu.SuspendLayout()
        Me.tpEnvoiMessage.SuspendLayout()
        Me.gbEnvoiMessage.SuspendLayout()
        Me.gbEffacerMessage.SuspendLayout()
        CType(Me.numEffacerLigne, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpHistoriqueMessages.SuspendLayout()
        Me.gbHistoriqueMessages.SuspendLayout()
        CType(Me.dgvHistoriqueMessages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpHistoriqueTemps.SuspendLayout()
        Me.gbHistoriqueTemps.SuspendLayout()
        CType(Me.dgvHistoriqueTemps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'msMenu
        '
        Me.msMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiParametres})
        Me.msMenu.Location = New System.Drawing.Point(0, 0)
        Me.msMenu.Name = "msMenu"
        Me.msMenu.Size = New System.Drawing.Size(634, 24)
        Me.msMenu.TabIndex = 0
        Me.msMenu.Text = "MenuStrip1"
        '
        'tsmiParametres
        '
        Me.tsmiParametres.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiConnexionReseau, Me.tsmiSeparateur1, Me.tsmiMessages, Me.tsmiRepertoireMessages, Me.tsmiSeparateur2, Me.tsmiLangue})
        Me.tsmiParametres.Name = "tsmiParametres"
        Me.tsmiParametres.Size = New System.Drawing.Size(101, 20)
        Me.tsmiParametres.Text = "tsmiParametres"
        '
        'tsmiConnexionReseau
        '
        Me.tsmiConnexionReseau.Image = My.Resources.Resources.ServeurClient16x16
        Me.tsmiConnexionReseau.Name = "tsmiConnexionReseau"
        Me.tsmiConnexionReseau.Size = New System.Drawing.Size(202, 22)
        Me.tsmiConnexionReseau.Text = "tsmiConnexionReseau"
        '
        'tsmiSeparateur1
        '
        Me.tsmiSeparateur1.Name = "tsmiSeparateur1"
        Me.tsmiSeparateur1.Size = New System.Drawing.Size(199, 6)
        '
        'tsmiMessages
        '
        Me.tsmiMessages.Image = My.Resources.Resources.Message16x16
        Me.tsmiMessages.Name = "tsmiMessages"
        Me.tsmiMessages.Size = New System.Drawing.Size(202, 22)
        Me.tsmiMessages.Text = "tsmiMessages"
        '
        'tsmiRepertoireMessages
        '
        Me.tsmiRepertoireMessages.Image = My.Resources.Resources.Dossier16x16
        Me.tsmiRepertoireMessages.Name = "tsmiRepertoireMessages"
        Me.tsmiRepertoireMessages.Size = New System.Drawing.Size(202, 22)
        Me.tsmiRepertoireMessages.Text = "tsmiRepertoireMessages"
        '
        'tsmiSeparateur2
        '
        Me.tsmiSeparateur2.Name = "tsmiSeparateur2"
        Me.tsmiSeparateur2.Size = New System.Drawing.Size(199, 6)
        '
        'tsmiLangue
        '
        Me.tsmiLangue.Name = "tsmiLangue"
        Me.tsmiLangue.Size = New System.Drawing.Size(202, 22)
        Me.tsmiLangue.Text = "tsmiLangue"
        '
        'ssInformations
        '
        Me.ssInformations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslConnexionReseau, Me.tsslConnexionReseauValeur})
        Me.ssInformations.Location = New System.Drawing.Point(0, 429)
        Me.ssInformations.Name = "ssInformations"
        Me.ssInformations.Size = New System.Drawing.Size(634, 22)
        Me.ssInformations.SizingGrip = False
        Me.ssInformations.TabIndex = 172
        Me.ssInformations.Text = "StatusStrip1"
        '
        'tsslConnexionReseau
        '
        Me.tsslConnexionReseau.Name = "tsslConnexionReseau"
        Me.tsslConnexionReseau.Size = New System.Drawing.Size(118, 17)
        Me.tsslConnexionReseau.Text = "tsslConnexionReseau"
        '
        'tsslConnexionReseauValeur
        '
        Me.tsslConnexionReseauValeur.Name = "tsslConnexionReseauValeur"
        Me.tsslConnexionReseauValeur.Size = New System.Drawing.Size(0, 17)
        '
        'ttInfoBulle
        '
        Me.ttInfoBulle.AutoPopDelay = 10000
        Me.ttInfoBulle.InitialDelay = 500
        Me.ttInfoBulle.ReshowDelay = 100
        '
        'tcMenu
        '
        Me.tcMenu.Controls.Add(Me.tpEnvoiMessage)
        Me.tcMenu.Controls.Add(Me.tpHistoriqueMessages)
        Me.tcMenu.Controls.Add(Me.tpHistoriqueTemps)
        Me.tcMenu.Location = New System.Drawing.Point(12, 36)
        Me.tcMenu.Name = "tcMenu"
        Me.tcMenu.SelectedIndex = 0
        Me.tcMenu.Size = New System.Drawing.Size(610, 381)
        Me.tcMenu.TabIndex = 1
        '
        'tpEnvoiMessage
        '
        Me.tpEnvoiMessage.Controls.Add(Me.gbEnvoiMessage)
        Me.tpEnvoiMessage.Controls.Add(Me.gbEffacerMessage)
        Me.tpEnvoiMessage.Location = New System.Drawing.Point(4, 22)
        Me.tpEnvoiMessage.Name = "tpEnvoiMessage"
        Me.tpEnvoiMessage.Padding = New System.Windows.Forms.Padding(3)
        Me.tpEnvoiMessage.Size = New System.Drawing.Size(602, 355)
        Me.tpEnvoiMessage.TabIndex = 0
        Me.tpEnvoiMessage.Text = "tpEnvoiMessage"
        Me.tpEnvoiMessage.UseVisualStyleBackColor = True
        '
        'gbEnvoiMessage
        '
        Me.gbEnvoiMessage.Controls.Add(Me.lblMessagesEnregistres)
        Me.gbEnvoiMessage.Controls.Add(Me.lblMessageEnvoyer)
        Me.gbEnvoiMessage.Controls.Add(Me.btEnvoyer)
        Me.gbEnvoiMessage.Controls.Add(Me.btUrgent)
        Me.gbEnvoiMessage.Controls.Add(Me.btCacher)
        Me.gbEnvoiMessage.Controls.Add(Me.chkEnregistrerMessage)
        Me.gbEnvoiMessage.Controls.Add(Me.cbMessagesEnregistres)
        Me.gbEnvoiMessage.Controls.Add(Me.txtMessage)
        Me.gbEnvoiMessage.DoubleBuffered = False
        Me.gbEnvoiMessage.Image = My.Resources.Resources.Message24x24
        Me.gbEnvoiMessage.Location = New System.Drawing.Point(6, 6)
        Me.gbEnvoiMessage.Name = "gbEnvoiMessage"
        Me.gbEnvoiMessage.Padding = New System.Windows.Forms.Padding(21, 21, 13, 0)
        Me.gbEnvoiMessage.Size = New System.Drawing.Size(590, 213)
        Me.gbEnvoiMessage.TabIndex = 1
        Me.gbEnvoiMessage.Text = "gbEnvoiMessage"
        Me.gbEnvoiMessage.TextColor = System.Drawing.Color.Black
        Me.gbEnvoiMessage.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblMessagesEnregistres
        '
        Me.lblMessagesEnregistres.AutoSize = True
        Me.lblMessagesEnregistres.Location = New System.Drawing.Point(24, 24)
        Me.lblMessagesEnregistres.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMessagesEnregistres.Name = "lblMessagesEnregistres"
        Me.lblMessagesEnregistres.Size = New System.Drawing.Size(117, 13)
        Me.lblMessagesEnregistres.TabIndex = 168
        Me.lblMessagesEnregistres.Text = "lblMessagesEnregistres"
        '
        'lblMessageEnvoyer
        '
        Me.lblMessageEnvoyer.AutoSize = True
        Me.lblMessageEnvoyer.Location = New System.Drawing.Point(24, 82)
        Me.lblMessageEnvoyer.Margin = New System.Windows.Forms.Padding(3)
        Me.lblMessageEnvoyer.Name = "lblMessageEnvoyer"
        Me.lblMessageEnvoyer.Size = New System.Drawing.Size(99, 13)
        Me.lblMessageEnvoyer.TabIndex = 166
        Me.lblMessageEnvoyer.Text = "lblMessageEnvoyer"
        '
        'btEnvoyer
        '
        Me.btEnvoyer.Location = New System.Drawing.Point(499, 101)
        Me.btEnvoyer.Name = "btEnvoyer"
        Me.btEnvoyer.Size = New System.Drawing.Size(75, 23)
        Me.btEnvoyer.TabIndex = 2
        Me.btEnvoyer.Text = "btEnvoyer"
        Me.btEnvoyer.UseVisualStyleBackColor = True
        '
        'btUrgent
        '
        Me.btUrgent.Location = New System.Drawing.Point(499, 130)
        Me.btUrgent.Name = "btUrgent"
        Me.btUrgent.Size = New System.Drawing.Size(75, 23)
        Me.btUrgent.TabIndex = 3
        Me.btUrgent.Text = "btUrgent"
        Me.btUrgent.UseVisualStyleBackColor = True
        '
        'btCacher
        '
        Me.btCacher.Location = New System.Drawing.Point(499, 159)
        Me.btCacher.Name = "btCacher"
        Me.btCacher.Size = New System.Drawing.Size(75, 23)
        Me.btCacher.TabIndex = 4
        Me.btCacher.Text = "btCacher"
        Me.btCacher.UseVisualStyleBackColor = True
        '
        'chkEnregistrerMessage
        '
        Me.chkEnregistrerMessage.AutoSize = True
        Me.chkEnregistrerMessage.Location = New System.Drawing.Point(24, 188)
        Me.chkEnregistrerMessage.Name = "chkEnregistrerMessage"
        Me.chkEnregistrerMessage.Size = New System.Drawing.Size(137, 17)
        Me.chkEnregistrerMessage.TabIndex = 4
        Me.chkEnregistrerMessage.Text = "chkEnregistrerMessage"
        Me.chkEnregistrerMessage.UseVisualStyleBackColor = True
        '
        'cbMessagesEnregistres
        '
        Me.cbMessagesEnregistres.ActiverTexteInformation = False
        Me.cbMessagesEnregistres.CouleurTexte = System.Drawing.SystemColors.WindowText
        Me.cbMessagesEnregistres.CouleurTexteInformation = System.Drawing.Color.Gray
        Me.cbMessagesEnregistres.DoubleBuffered = False
        Me.cbMessagesEnregistres.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMessagesEnregistres.FormattingEnabled = True
        Me.cbMessagesEnregistres.ImageList = Nothing
        Me.cbMessagesEnregistres.ItemHeight = 13
        Me.cbMessagesEnregistres.Location = New System.Drawing.Point(24, 43)
        Me.cbMessagesEnregistres.MaxDropDownItems = 30
        Me.cbMessagesEnregistres.Name = "cbMessagesEnregistres"
        Me.cbMessagesEnregistres.Size = New System.Drawing.Size(550, 21)
        Me.cbMessagesEnregistres.TabIndex = 0
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(24, 101)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMessage.Size = New System.Drawing.Size(457, 81)
        Me.txtMessage.TabIndex = 1
        '
        'gbEffacerMessage
        '
        Me.gbEffacerMessage.Controls.Add(Me.lblNumeroLigne)
        Me.gbEffacerMessage.Controls.Add(Me.btEffacerLigne)
        Me.gbEffacerMessage.Controls.Add(Me.numEffacerLigne)
        Me.gbEffacerMessage.DoubleBuffered = False
        Me.gbEffacerMessage.Image = My.Resources.Resources.MessageSupprimer24x24
        Me.gbEffacerMessage.Location = New System.Drawing.Point(6, 225)
        Me.gbEffacerMessage.Name = "gbEffacerMessage"
        Me.gbEffacerMessage.Padding = New System.Windows.Forms.Padding(21, 21, 13, 0)
        Me.gbEffacerMessage.Size = New System.Drawing.Size(590, 58)
        Me.gbEffacerMessage.TabIndex = 0
        Me.gbEffacerMessage.Text = "gbEffacerMessage"
        Me.gbEffacerMessage.TextColor = System.Drawing.Color.Black
        Me.gbEffacerMessage.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblNumeroLigne
        '
        Me.lblNumeroLigne.Location = New System.Drawing.Point(24, 24)
        Me.lblNumeroLigne.Margin = New System.Windows.Forms.Padding(3)
        Me.lblNumeroLigne.Name = "lblNumeroLigne"
        Me.lblNumeroLigne.Size = New System.Drawing.Size(150, 26)
        Me.lblNumeroLigne.TabIndex = 174
        Me.lblNumeroLigne.Text = "lblNumeroLigne"
        '
        'btEffacerLigne
        '
        Me.btEffacerLigne.Location = New System.Drawing.Point(285, 21)
        Me.btEffacerLigne.Name = "btEffacerLigne"
        Me.btEffacerLigne.Size = New System.Drawing.Size(75, 23)
        Me.btEffacerLigne.TabIndex = 1
        Me.btEffacerLigne.Text = "btEffacerLigne"
        Me.btEffacerLigne.UseVisualStyleBackColor = True
        '
        'numEffacerLigne
        '
        Me.numEffacerLigne.Location = New System.Drawing.Point(180, 22)
        Me.numEffacerLigne.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numEffacerLigne.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numEffacerLigne.Name = "numEffacerLigne"
        Me.numEffacerLigne.Size = New System.Drawing.Size(58, 20)
        Me.numEffacerLigne.TabIndex = 0
        Me.numEffacerLigne.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'tpHistoriqueMessages
        '
        Me.tpHistoriqueMessages.Controls.Add(Me.gbHistoriqueMessages)
        Me.tpHistoriqueMessages.Location = New System.Drawing.Point(4, 22)
        Me.tpHistoriqueMessages.Name = "tpHistoriqueMessages"
        Me.tpHistoriqueMessages.Padding = New System.Windows.Forms.Padding(3)
        Me.tpHistoriqueMessages.Size = New System.Drawing.Size(602, 355)
        Me.tpHistoriqueMessages.TabIndex = 1
        Me.tpHistoriqueMessages.Text = "tpHistoriqueMessages"
        Me.tpHistoriqueMessages.UseVisualStyleBackColor = True
        '
        'gbHistoriqueMessages
        '
        Me.gbHistoriqueMessages.Controls.Add(Me.lblFichierHistoriqueMessages)
        Me.gbHistoriqueMessages.Controls.Add(Me.btEnregistrerSousHistoriqueMessages)
        Me.gbHistoriqueMessages.Controls.Add(Me.dgvHistoriqueMessages)
        Me.gbHistoriqueMessages.DoubleBuffered = False
        Me.gbHistoriqueMessages.Image = My.Resources.Resources.Historique24x24
        Me.gbHistoriqueMessages.Location = New System.Drawing.Point(6, 6)
        Me.gbHistoriqueMessages.Name = "gbHistoriqueMessages"
        Me.gbHistoriqueMessages.Padding = New System.Windows.Forms.Padding(21, 21, 13, 0)
        Me.gbHistoriqueMessages.Size = New System.Drawing.Size(590, 343)
        Me.gbHistoriqueMessages.TabIndex = 0
        Me.gbHistoriqueMessages.Text = "gbHistoriqueMessages"
        Me.gbHistoriqueMessages.TextColor = System.Drawing.Color.Black
        Me.gbHistoriqueMessages.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblFichierHistoriqueMessages
        '
        Me.lblFichierHistoriqueMessages.Location = New System.Drawing.Point(19, 21)
        Me.lblFichierHistoriqueMessages.Name = "lblFichierHistoriqueMessages"
        Me.lblFichierHistoriqueMessages.Size = New System.Drawing.Size(518, 27)
        Me.lblFichierHistoriqueMessages.TabIndex = 199
        Me.lblFichierHistoriqueMessages.Text = "lblFichierHistoriqueMessages"
        Me.lblFichierHistoriqueMessages.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btEnregistrerSousHistoriqueMessages
        '
        Me.btEnregistrerSousHistoriqueMessages.Image = My.Resources.Resources.EnregistrerSous16x16
        Me.btEnregistrerSousHistoriqueMessages.Location = New System.Drawing.Point(542, 19)
        Me.btEnregistrerSousHistoriqueMessages.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btEnregistrerSousHistoriqueMessages.Name = "btEnregistrerSousHistoriqueMessages"
        Me.btEnregistrerSousHistoriqueMessages.Size = New System.Drawing.Size(32, 24)
        Me.btEnregistrerSousHistoriqueMessages.TabIndex = 2
        Me.btEnregistrerSousHistoriqueMessages.UseVisualStyleBackColor = True
        '
        'dgvHistoriqueMessages
        '
        Me.dgvHistoriqueMessages.AllowUserToAddRows = False
        Me.dgvHistoriqueMessages.AllowUserToDeleteRows = False
        Me.dgvHistoriqueMessages.AllowUserToResizeColumns = False
        Me.dgvHistoriqueMessages.AllowUserToResizeRows = False
        Me.dgvHistoriqueMessages.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvHistoriqueMessages.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvHistoriqueMessages.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvHistoriqueMessages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHistoriqueMessages.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHistoriqueMessagesHeure, Me.colHistoriqueMessagesType, Me.colHistoriqueMessagesMessage})
        Me.dgvHistoriqueMessages.Location = New System.Drawing.Point(19, 51)
        Me.dgvHistoriqueMessages.MultiSelect = False
        Me.dgvHistoriqueMessages.Name = "dgvHistoriqueMessages"
        Me.dgvHistoriqueMessages.ReadOnly = True
        Me.dgvHistoriqueMessages.RowHeadersVisible = False
        Me.dgvHistoriqueMessages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHistoriqueMessages.ShowCellErrors = False
        Me.dgvHistoriqueMessages.ShowCellToolTips = False
        Me.dgvHistoriqueMessages.ShowEditingIcon = False
        Me.dgvHistoriqueMessages.ShowRowErrors = False
        Me.dgvHistoriqueMessages.Size = New System.Drawing.Size(555, 278)
        Me.dgvHistoriqueMessages.TabIndex = 3
        '
        'colHistoriqueMessagesHeure
        '
        Me.colHistoriqueMessagesHeure.FillWeight = 30.0!
        Me.colHistoriqueMessagesHeure.HeaderText = "colHistoriqueMessagesHeure"
        Me.colHistoriqueMessagesHeure.Name = "colHistoriqueMessagesHeure"
        Me.colHistoriqueMessagesHeure.ReadOnly = True
        '
        'colHistoriqueMessagesType
        '
        Me.colHistoriqueMessagesType.FillWeight = 30.0!
        Me.colHistoriqueMessagesType.HeaderText = "colHistoriqueMessagesType"
        Me.colHistoriqueMessagesType.Name = "colHistoriqueMessagesType"
        Me.colHistoriqueMessagesType.ReadOnly = True
        '
        'colHistoriqueMessagesMessage
        '
        Me.colHistoriqueMessagesMessage.HeaderText = "colHistoriqueMessagesMessage"
        Me.colHistoriqueMessagesMessage.Name = "colHistoriqueMessagesMessage"
        Me.colHistoriqueMessagesMessage.ReadOnly = True
        '
        'tpHistoriqueTemps
        '
        Me.tpHistoriqueTemps.Controls.Add(Me.gbHistoriqueTemps)
        Me.tpHistoriqueTemps.Location = New System.Drawing.Point(4, 22)
        Me.tpHistoriqueTemps.Name = "tpHistoriqueTemps"
        Me.tpHistoriqueTemps.Padding = New System.Windows.Forms.Padding(3)
        Me.tpHistoriqueTemps.Size = New System.Drawing.Size(602, 355)
        Me.tpHistoriqueTemps.TabIndex = 2
        Me.tpHistoriqueTemps.Text = "tpHistoriqueTemps"
        Me.tpHistoriqueTemps.UseVisualStyleBackColor = True
        '
        'gbHistoriqueTemps
        '
        Me.gbHistoriqueTemps.Controls.Add(Me.lblFichierHistoriqueTemps)
        Me.gbHistoriqueTemps.Controls.Add(Me.btEnregistrerSousHistoriqueTemps)
        Me.gbHistoriqueTemps.Controls.Add(Me.dgvHistoriqueTemps)
        Me.gbHistoriqueTemps.DoubleBuffered = False
        Me.gbHistoriqueTemps.Image = My.Resources.Resources.Historique24x24
        Me.gbHistoriqueTemps.Location = New System.Drawing.Point(6, 6)
        Me.gbHistoriqueTemps.Name = "gbHistoriqueTemps"
        Me.gbHistoriqueTemps.Padding = New System.Windows.Forms.Padding(21, 21, 13, 0)
        Me.gbHistoriqueTemps.Size = New System.Drawing.Size(590, 343)
        Me.gbHistoriqueTemps.TabIndex = 1
        Me.gbHistoriqueTemps.Text = "gbHistoriqueTemps"
        Me.gbHistoriqueTemps.TextColor = System.Drawing.Color.Black
        Me.gbHistoriqueTemps.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'lblFichierHistoriqueTemps
        '
        Me.lblFichierHistoriqueTemps.Location = New System.Drawing.Point(19, 21)
        Me.lblFichierHistoriqueTemps.Name = "lblFichierHistoriqueTemps"
        Me.lblFichierHistoriqueTemps.Size = New System.Drawing.Size(518, 27)
        Me.lblFichierHistoriqueTemps.TabIndex = 199
        Me.lblFichierHistoriqueTemps.Text = "lblFichierHistoriqueTemps"
        Me.lblFichierHistoriqueTemps.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btEnregistrerSousHistoriqueTemps
        '
        Me.btEnregistrerSousHistoriqueTemps.Image = My.Resources.Resources.EnregistrerSous16x16
        Me.btEnregistrerSousHistoriqueTemps.Location = New System.Drawing.Point(542, 19)
        Me.btEnregistrerSousHistoriqueTemps.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.btEnregistrerSousHistoriqueTemps.Name = "btEnregistrerSousHistoriqueTemps"
        Me.btEnregistrerSousHistoriqueTemps.Size = New System.Drawing.Size(32, 24)
        Me.btEnregistrerSousHistoriqueTemps.TabIndex = 2
        Me.btEnregistrerSousHistoriqueTemps.UseVisualStyleBackColor = True
        '
        'dgvHistoriqueTemps
        '
        Me.dgvHistoriqueTemps.AllowUserToAddRows = False
        Me.dgvHistoriqueTemps.AllowUserToDeleteRows = False
        Me.dgvHistoriqueTemps.AllowUserToResizeColumns = False
        Me.dgvHistoriqueTemps.AllowUserToResizeRows = False
        Me.dgvHistoriqueTemps.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvHistoriqueTemps.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvHistoriqueTemps.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvHistoriqueTemps.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHistoriqueTemps.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colHistoriqueTempsHeure, Me.colHistoriqueTempsSecteur, Me.colHistoriqueTempsInfo})
        Me.dgvHistoriqueTemps.Location = New System.Drawing.Point(19, 51)
        Me.dgvHistoriqueTemps.MultiSelect = False
        Me.dgvHistoriqueTemps.Name = "dgvHistoriqueTemps"
        Me.dgvHistoriqueTemps.ReadOnly = True
        Me.dgvHistoriqueTemps.RowHeadersVisible = False
        Me.dgvHistoriqueTemps.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvHistoriqueTemps.ShowCellErrors = False
        Me.dgvHistoriqueTemps.ShowCellToolTips = False
        Me.dgvHistoriqueTemps.ShowEditingIcon = False
        Me.dgvHistoriqueTemps.ShowRowErrors = False
        Me.dgvHistoriqueTemps.Size = New System.Drawing.Size(555, 278)
        Me.dgvHistoriqueTemps.TabIndex = 3
        '
        'colHistoriqueTempsHeure
        '
        Me.colHistoriqueTempsHeure.FillWeight = 30.0!
        Me.colHistoriqueTempsHeure.HeaderText = "colHistoriqueTempsHeure"
        Me.colHistoriqueTempsHeure.Name = "colHistoriqueTempsHeure"
        Me.colHistoriqueTempsHeure.ReadOnly = True
        '
        'colHistoriqueTempsSecteur
        '
        Me.colHistoriqueTempsSecteur.FillWeight = 30.0!
        Me.colHistoriqueTempsSecteur.HeaderText = "colHistoriqueTempsSecteur"
        Me.colHistoriqueTempsSecteur.Name = "colHistoriqueTempsSecteur"
        Me.colHistoriqueTempsSecteur.ReadOnly = True
        '
        'colHistoriqueTempsInfo
        '
        Me.colHistoriqueTempsInfo.HeaderText = "colHistoriqueTempsInfo"
        Me.colHistoriqueTempsInfo.Name = "colHistoriqueTempsInfo"
        Me.colHistoriqueTempsInfo.ReadOnly = True
        '
        'FileSystemWatcher
        '
        Me.FileSystemWatcher.SynchronizingObject = Me
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 451)
        Me.Controls.Add(Me.tcMenu)
        Me.Controls.Add(Me.ssInformations)
        Me.Controls.Add(Me.msMenu)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.msMenu.ResumeLayout(False)
        Me.msMenu.PerformLayout()
        Me.ssInformations.ResumeLayout(False)
        Me.ssInformations.PerformLayout()
        Me.tcMenu.ResumeLayout(False)
        Me.tpEnvoiMessage.ResumeLayout(False)
        Me.gbEnvoiMessage.ResumeLayout(False)
        Me.gbEnvoiMessage.PerformLayout()
        Me.gbEffacerMessage.ResumeLayout(False)
        CType(Me.numEffacerLigne, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpHistoriqueMessages.ResumeLayout(False)
        Me.gbHistoriqueMessages.ResumeLayout(False)
        CType(Me.dgvHistoriqueMessages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpHistoriqueTemps.ResumeLayout(False)
        Me.gbHistoriqueTemps.ResumeLayout(False)
        CType(Me.dgvHistoriqueTemps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents msMenu As MenuStrip
    Friend WithEvents tsmiParametres As ToolStripMenuItem
    Friend WithEvents tsmiLangue As ToolStripMenuItem
    Friend WithEvents txtMessage As TextBox
    Friend WithEvents lblMessageEnvoyer As Label
    Friend WithEvents btEnvoyer As Button
    Friend WithEvents lblMessagesEnregistres As Label
    Friend WithEvents cbMessagesEnregistres As Syvivex.MyControls.ComboBox
    Friend WithEvents ssInformations As StatusStrip
    Friend WithEvents tsslConnexionReseau As ToolStripStatusLabel
    Friend WithEvents tsslConnexionReseauValeur As ToolStripStatusLabel
    Friend WithEvents tsmiConnexionReseau As ToolStripMenuItem
    Friend WithEvents tsmiSeparateur1 As ToolStripSeparator
    Friend WithEvents tsmiSeparateur2 As ToolStripSeparator
    Friend WithEvents tsmiMessages As ToolStripMenuItem
    Friend WithEvents chkEnregistrerMessage As CheckBox
    Friend WithEvents btCacher As Button
    Friend WithEvents btEffacerLigne As Button
    Friend WithEvents lblNumeroLigne As Label
    Friend WithEvents numEffacerLigne As NumericUpDown
    Friend WithEvents gbEnvoiMessage As Syvivex.MyControls.GroupBox
    Friend WithEvents ttInfoBulle As ToolTip
    Friend WithEvents gbEffacerMessage As Syvivex.MyControls.GroupBox
    Friend WithEvents tcMenu As TabControl
    Friend WithEvents tpEnvoiMessage As TabPage
    Friend WithEvents tpHistoriqueMessages As TabPage
    Friend WithEvents dgvHistoriqueMessages As DataGridView
    Friend WithEvents gbHistoriqueMessages As Syvivex.MyControls.GroupBox
    Friend WithEvents FileSystemWatcher As IO.FileSystemWatcher
    Friend WithEvents btEnregistrerSousHistoriqueMessages As Button
    Friend WithEvents FolderBrowserDialog As FolderBrowserDialog
    Friend WithEvents SaveFileDialog As SaveFileDialog
    Friend WithEvents lblFichierHistoriqueMessages As Label
    Friend WithEvents btUrgent As Button
    Friend WithEvents tsmiRepertoireMessages As ToolStripMenuItem
    Friend WithEvents tpHistoriqueTemps As TabPage
    Friend WithEvents gbHistoriqueTemps As Syvivex.MyControls.GroupBox
    Friend WithEvents lblFichierHistoriqueTemps As Label
    Friend WithEvents btEnregistrerSousHistoriqueTemps As Button
    Friend WithEvents dgvHistoriqueTemps As DataGridView
    Friend WithEvents colHistoriqueMessagesHeure As DataGridViewTextBoxColumn
    Friend WithEvents colHistoriqueMessagesType As DataGridViewTextBoxColumn
    Friend WithEvents colHistoriqueMessagesMessage As DataGridViewTextBoxColumn
    Friend WithEvents colHistoriqueTempsHeure As DataGridViewTextBoxColumn
    Friend WithEvents colHistoriqueTempsSecteur As DataGridViewTextBoxColumn
    Friend WithEvents colHistoriqueTempsInfo As DataGridViewTextBoxColumn
End Class
