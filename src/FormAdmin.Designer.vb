Partial Public Class FormAdmin
	Inherits FormBase

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
	Friend WithEvents lblPosition As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.mnuExtras = New System.Windows.Forms.MenuItem
        Me.mnuExtrasWebservice = New System.Windows.Forms.MenuItem
        Me.lblPosition = New System.Windows.Forms.Label
        Me.TabControlAdmin = New System.Windows.Forms.TabControl
        Me.TabPageData = New System.Windows.Forms.TabPage
        Me.lblRecoverText = New System.Windows.Forms.Label
        Me.btnRecover = New System.Windows.Forms.Button
        Me.lblRecover = New System.Windows.Forms.Label
        Me.lblClearText = New System.Windows.Forms.Label
        Me.btnClear = New System.Windows.Forms.Button
        Me.lblClear = New System.Windows.Forms.Label
        Me.TabPagePath = New System.Windows.Forms.TabPage
        Me.lblWebserviceTestResult = New System.Windows.Forms.Label
        Me.btnPathWebserviceTest = New System.Windows.Forms.Button
        Me.btnBackupSelect = New System.Windows.Forms.Button
        Me.txtBackup = New System.Windows.Forms.TextBox
        Me.lblBackup = New System.Windows.Forms.Label
        Me.txtWebservice = New System.Windows.Forms.TextBox
        Me.lblWebservice = New System.Windows.Forms.Label
        Me.TabPageDebug = New System.Windows.Forms.TabPage
        Me.cmbDebugType = New System.Windows.Forms.ComboBox
        Me.lblDebugType = New System.Windows.Forms.Label
        Me.cmbDebugLevel = New System.Windows.Forms.ComboBox
        Me.lblDebugLevel = New System.Windows.Forms.Label
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu.MenuItems.Add(Me.mnuExtras)
        Me.mnuExtras.MenuItems.Add(Me.mnuExtrasWebservice)
        Me.mnuExtras.Text = "Extras"
        '
        'mnuExtrasWebservice
        '
        Me.mnuExtrasWebservice.Text = "Webservice..."
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 240)
        Me.lblPosition.Size = New System.Drawing.Size(88, 16)
        Me.lblPosition.Text = "Administration"
        '
        'TabControlAdmin
        '
        Me.TabControlAdmin.Controls.Add(Me.TabPageData)
        Me.TabControlAdmin.Controls.Add(Me.TabPagePath)
        Me.TabControlAdmin.Controls.Add(Me.TabPageDebug)
        Me.TabControlAdmin.SelectedIndex = 0
        Me.TabControlAdmin.Size = New System.Drawing.Size(238, 232)
        '
        'TabPageData
        '
        Me.TabPageData.Controls.Add(Me.lblRecoverText)
        Me.TabPageData.Controls.Add(Me.btnRecover)
        Me.TabPageData.Controls.Add(Me.lblRecover)
        Me.TabPageData.Controls.Add(Me.lblClearText)
        Me.TabPageData.Controls.Add(Me.btnClear)
        Me.TabPageData.Controls.Add(Me.lblClear)
        Me.TabPageData.Location = New System.Drawing.Point(4, 4)
        Me.TabPageData.Size = New System.Drawing.Size(230, 206)
        Me.TabPageData.Text = "Daten"
        '
        'lblRecoverText
        '
        Me.lblRecoverText.Location = New System.Drawing.Point(8, 128)
        Me.lblRecoverText.Size = New System.Drawing.Size(216, 48)
        Me.lblRecoverText.Text = "Zurückspielen von verlorenen Beobachtungsdaten mihilfe der Sicherungsdateien."
        '
        'btnRecover
        '
        Me.btnRecover.Location = New System.Drawing.Point(128, 176)
        Me.btnRecover.Size = New System.Drawing.Size(96, 24)
        Me.btnRecover.Text = "Ausführen"
        '
        'lblRecover
        '
        Me.lblRecover.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblRecover.Location = New System.Drawing.Point(8, 112)
        Me.lblRecover.Size = New System.Drawing.Size(216, 16)
        Me.lblRecover.Text = "Beobachtungsdaten wiederherstellen:"
        '
        'lblClearText
        '
        Me.lblClearText.Location = New System.Drawing.Point(8, 24)
        Me.lblClearText.Size = New System.Drawing.Size(216, 48)
        Me.lblClearText.Text = "Entfernt alle geladenen Stammdaten von dem Gerät. Beobachtungsdaten und Anmeldeda" & _
            "ten bleiben erhalten."
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(128, 72)
        Me.btnClear.Size = New System.Drawing.Size(96, 24)
        Me.btnClear.Text = "Ausführen"
        '
        'lblClear
        '
        Me.lblClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblClear.Location = New System.Drawing.Point(8, 8)
        Me.lblClear.Size = New System.Drawing.Size(216, 16)
        Me.lblClear.Text = "Daten löschen:"
        '
        'TabPagePath
        '
        Me.TabPagePath.Controls.Add(Me.lblWebserviceTestResult)
        Me.TabPagePath.Controls.Add(Me.btnPathWebserviceTest)
        Me.TabPagePath.Controls.Add(Me.btnBackupSelect)
        Me.TabPagePath.Controls.Add(Me.txtBackup)
        Me.TabPagePath.Controls.Add(Me.lblBackup)
        Me.TabPagePath.Controls.Add(Me.txtWebservice)
        Me.TabPagePath.Controls.Add(Me.lblWebservice)
        Me.TabPagePath.Location = New System.Drawing.Point(4, 4)
        Me.TabPagePath.Size = New System.Drawing.Size(230, 206)
        Me.TabPagePath.Text = "Pfade"
        '
        'lblWebserviceTestResult
        '
        Me.lblWebserviceTestResult.Location = New System.Drawing.Point(16, 64)
        Me.lblWebserviceTestResult.Size = New System.Drawing.Size(100, 16)
        Me.lblWebserviceTestResult.Text = "[TestResult]"
        Me.lblWebserviceTestResult.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnPathWebserviceTest
        '
        Me.btnPathWebserviceTest.Location = New System.Drawing.Point(128, 64)
        Me.btnPathWebserviceTest.Size = New System.Drawing.Size(96, 24)
        Me.btnPathWebserviceTest.Text = "Test"
        '
        'btnBackupSelect
        '
        Me.btnBackupSelect.Location = New System.Drawing.Point(128, 176)
        Me.btnBackupSelect.Size = New System.Drawing.Size(96, 24)
        Me.btnBackupSelect.Text = "Auswählen"
        '
        'txtBackup
        '
        Me.txtBackup.Location = New System.Drawing.Point(7, 144)
        Me.txtBackup.ReadOnly = True
        Me.txtBackup.Size = New System.Drawing.Size(216, 20)
        Me.txtBackup.Text = "[Backup]"
        '
        'lblBackup
        '
        Me.lblBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblBackup.Location = New System.Drawing.Point(8, 128)
        Me.lblBackup.Size = New System.Drawing.Size(216, 16)
        Me.lblBackup.Text = "Backup Pfad:"
        '
        'txtWebservice
        '
        Me.txtWebservice.Location = New System.Drawing.Point(8, 32)
        Me.txtWebservice.Size = New System.Drawing.Size(216, 20)
        Me.txtWebservice.Text = "[Webservice URL]"
        '
        'lblWebservice
        '
        Me.lblWebservice.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblWebservice.Location = New System.Drawing.Point(8, 8)
        Me.lblWebservice.Size = New System.Drawing.Size(216, 16)
        Me.lblWebservice.Text = "Webservice URL:"
        '
        'TabPageDebug
        '
        Me.TabPageDebug.Controls.Add(Me.cmbDebugType)
        Me.TabPageDebug.Controls.Add(Me.lblDebugType)
        Me.TabPageDebug.Controls.Add(Me.cmbDebugLevel)
        Me.TabPageDebug.Controls.Add(Me.lblDebugLevel)
        Me.TabPageDebug.Location = New System.Drawing.Point(4, 4)
        Me.TabPageDebug.Size = New System.Drawing.Size(230, 206)
        Me.TabPageDebug.Text = "Debugging"
        '
        'cmbDebugType
        '
        Me.cmbDebugType.Items.Add("Eine einzelne Log-Datei")
        Me.cmbDebugType.Items.Add("Eine Log-Datei pro Monat")
        Me.cmbDebugType.Items.Add("Eine Log-Datei pro Tag")
        Me.cmbDebugType.Items.Add("Eine Log-Datei pro Programmstart")
        Me.cmbDebugType.Location = New System.Drawing.Point(8, 120)
        Me.cmbDebugType.Size = New System.Drawing.Size(216, 21)
        '
        'lblDebugType
        '
        Me.lblDebugType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblDebugType.Location = New System.Drawing.Point(8, 95)
        Me.lblDebugType.Size = New System.Drawing.Size(216, 16)
        Me.lblDebugType.Text = "Tracing Log:"
        '
        'cmbDebugLevel
        '
        Me.cmbDebugLevel.Items.Add("0 - Tracing ausgeschaltet")
        Me.cmbDebugLevel.Items.Add("1 - Fehler tracen")
        Me.cmbDebugLevel.Items.Add("2 - Warnungen tracen")
        Me.cmbDebugLevel.Items.Add("3 - Informationen tracen")
        Me.cmbDebugLevel.Items.Add("4 - Erweitertes Debugging tracen")
        Me.cmbDebugLevel.Location = New System.Drawing.Point(8, 32)
        Me.cmbDebugLevel.Size = New System.Drawing.Size(216, 21)
        '
        'lblDebugLevel
        '
        Me.lblDebugLevel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblDebugLevel.Location = New System.Drawing.Point(8, 8)
        Me.lblDebugLevel.Size = New System.Drawing.Size(216, 16)
        Me.lblDebugLevel.Text = "Tracing Level:"
        '
        'FormAdmin
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.Controls.Add(Me.TabControlAdmin)
        Me.Controls.Add(Me.lblPosition)
        Me.Menu = Me.MainMenu
        Me.Text = "FormAdmin"

    End Sub
	Friend WithEvents mnuExtras As System.Windows.Forms.MenuItem
	Friend WithEvents mnuExtrasWebservice As System.Windows.Forms.MenuItem
	Friend WithEvents TabControlAdmin As System.Windows.Forms.TabControl
	Friend WithEvents TabPageData As System.Windows.Forms.TabPage
	Friend WithEvents TabPagePath As System.Windows.Forms.TabPage
	Friend WithEvents lblRecoverText As System.Windows.Forms.Label
	Friend WithEvents btnRecover As System.Windows.Forms.Button
	Friend WithEvents lblRecover As System.Windows.Forms.Label
	Friend WithEvents lblClearText As System.Windows.Forms.Label
	Friend WithEvents btnClear As System.Windows.Forms.Button
	Friend WithEvents lblClear As System.Windows.Forms.Label
	Friend WithEvents lblWebservice As System.Windows.Forms.Label
	Friend WithEvents lblBackup As System.Windows.Forms.Label
	Friend WithEvents txtWebservice As System.Windows.Forms.TextBox
	Friend WithEvents txtBackup As System.Windows.Forms.TextBox
	Friend WithEvents btnBackupSelect As System.Windows.Forms.Button
	Friend WithEvents lblWebserviceTestResult As System.Windows.Forms.Label
	Friend WithEvents btnPathWebserviceTest As System.Windows.Forms.Button
	Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
	Friend WithEvents TabPageDebug As System.Windows.Forms.TabPage
	Friend WithEvents lblDebugLevel As System.Windows.Forms.Label
	Friend WithEvents cmbDebugLevel As System.Windows.Forms.ComboBox
	Friend WithEvents lblDebugType As System.Windows.Forms.Label
	Friend WithEvents cmbDebugType As System.Windows.Forms.ComboBox

End Class
