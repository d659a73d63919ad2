Partial Public Class FormMain
  Inherits FormBase

#Region " Vom Windows Form-Designer generierter Code "

  'Das Formular überschreibt den Löschvorgang aus der Basisklasse, um Komponenten zu bereinigen.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist nur mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.MainMenu = New System.Windows.Forms.MainMenu
    Me.MenuItemProgram = New System.Windows.Forms.MenuItem
    Me.mnuProgramLogOff = New System.Windows.Forms.MenuItem
    Me.mnuProgramSeperator1 = New System.Windows.Forms.MenuItem
    Me.mnuProgramQuit = New System.Windows.Forms.MenuItem
    Me.mnuExtras = New System.Windows.Forms.MenuItem
    Me.mnuExtrasSendeDaten = New System.Windows.Forms.MenuItem
    Me.mnuExtrasSep1 = New System.Windows.Forms.MenuItem
    Me.mnuExtrasLadeProjekte = New System.Windows.Forms.MenuItem
    Me.mnuExtrasLadeGruppen = New System.Windows.Forms.MenuItem
    Me.lblPosition = New System.Windows.Forms.Label
    Me.lblUser = New System.Windows.Forms.Label
    Me.lblProjekt = New System.Windows.Forms.Label
    Me.cmbProjekt = New System.Windows.Forms.ComboBox
    Me.lblGruppe = New System.Windows.Forms.Label
    Me.lblFundort = New System.Windows.Forms.Label
    Me.lblVorFundort = New System.Windows.Forms.Label
    Me.lblDatum = New System.Windows.Forms.Label
    Me.cmbGruppe = New System.Windows.Forms.ComboBox
    Me.cmbFundort = New System.Windows.Forms.ComboBox
    Me.txtVorFundort = New System.Windows.Forms.TextBox
    Me.txtDatum = New System.Windows.Forms.TextBox
    Me.lblUserText = New System.Windows.Forms.Label
    Me.btnCollect = New System.Windows.Forms.Button
    Me.btnChange = New System.Windows.Forms.Button
    Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
    Me.btnVorBeschreibung = New System.Windows.Forms.Button
    '
    'MainMenu
    '
    Me.MainMenu.MenuItems.Add(Me.MenuItemProgram)
    Me.MainMenu.MenuItems.Add(Me.mnuExtras)
    '
    'MenuItemProgram
    '
    Me.MenuItemProgram.MenuItems.Add(Me.mnuProgramLogOff)
    Me.MenuItemProgram.MenuItems.Add(Me.mnuProgramSeperator1)
    Me.MenuItemProgram.MenuItems.Add(Me.mnuProgramQuit)
    Me.MenuItemProgram.Text = "Programm"
    '
    'mnuProgramLogOff
    '
    Me.mnuProgramLogOff.Text = "Abmelden"
    '
    'mnuProgramSeperator1
    '
    Me.mnuProgramSeperator1.Text = "-"
    '
    'mnuProgramQuit
    '
    Me.mnuProgramQuit.Text = "Beenden"
    '
    'mnuExtras
    '
    Me.mnuExtras.MenuItems.Add(Me.mnuExtrasSendeDaten)
    Me.mnuExtras.MenuItems.Add(Me.mnuExtrasSep1)
    Me.mnuExtras.MenuItems.Add(Me.mnuExtrasLadeProjekte)
    Me.mnuExtras.MenuItems.Add(Me.mnuExtrasLadeGruppen)
    Me.mnuExtras.Text = "Extras"
    '
    'mnuExtrasSendeDaten
    '
    Me.mnuExtrasSendeDaten.Enabled = False
    Me.mnuExtrasSendeDaten.Text = "Daten senden..."
    '
    'mnuExtrasSep1
    '
    Me.mnuExtrasSep1.Text = "-"
    '
    'mnuExtrasLadeProjekte
    '
    Me.mnuExtrasLadeProjekte.Text = "Projekte laden..."
    '
    'mnuExtrasLadeGruppen
    '
    Me.mnuExtrasLadeGruppen.Text = "Gruppen laden..."
    '
    'lblPosition
    '
    Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
    Me.lblPosition.Location = New System.Drawing.Point(8, 8)
    Me.lblPosition.Size = New System.Drawing.Size(224, 16)
    Me.lblPosition.Text = "Projekt-Auswahl"
    '
    'lblUser
    '
    Me.lblUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
    Me.lblUser.Location = New System.Drawing.Point(72, 232)
    Me.lblUser.Size = New System.Drawing.Size(160, 16)
    '
    'lblProjekt
    '
    Me.lblProjekt.Location = New System.Drawing.Point(8, 32)
    Me.lblProjekt.Size = New System.Drawing.Size(48, 16)
    Me.lblProjekt.Text = "Projekt:"
    '
    'cmbProjekt
    '
    Me.cmbProjekt.Location = New System.Drawing.Point(64, 32)
    Me.cmbProjekt.Size = New System.Drawing.Size(168, 21)
    '
    'lblGruppe
    '
    Me.lblGruppe.Enabled = False
    Me.lblGruppe.Location = New System.Drawing.Point(8, 56)
    Me.lblGruppe.Size = New System.Drawing.Size(48, 16)
    Me.lblGruppe.Text = "Gruppe:"
    '
    'lblFundort
    '
    Me.lblFundort.Enabled = False
    Me.lblFundort.Location = New System.Drawing.Point(8, 80)
    Me.lblFundort.Size = New System.Drawing.Size(48, 16)
    Me.lblFundort.Text = "Fundort:"
    '
    'lblVorFundort
    '
    Me.lblVorFundort.Enabled = False
    Me.lblVorFundort.Location = New System.Drawing.Point(8, 112)
    Me.lblVorFundort.Size = New System.Drawing.Size(216, 16)
    Me.lblVorFundort.Text = "Vorläufiger Fundort:"
    '
    'lblDatum
    '
    Me.lblDatum.Enabled = False
    Me.lblDatum.Location = New System.Drawing.Point(8, 160)
    Me.lblDatum.Size = New System.Drawing.Size(48, 16)
    Me.lblDatum.Text = "Datum:"
    '
    'cmbGruppe
    '
    Me.cmbGruppe.Enabled = False
    Me.cmbGruppe.Location = New System.Drawing.Point(64, 56)
    Me.cmbGruppe.Size = New System.Drawing.Size(168, 21)
    '
    'cmbFundort
    '
    Me.cmbFundort.Enabled = False
    Me.cmbFundort.Location = New System.Drawing.Point(64, 80)
    Me.cmbFundort.Size = New System.Drawing.Size(168, 21)
    '
    'txtVorFundort
    '
    Me.txtVorFundort.Enabled = False
    Me.txtVorFundort.Location = New System.Drawing.Point(8, 128)
    Me.txtVorFundort.Size = New System.Drawing.Size(144, 20)
    Me.txtVorFundort.Text = ""
    '
    'txtDatum
    '
    Me.txtDatum.Enabled = False
    Me.txtDatum.Location = New System.Drawing.Point(64, 160)
    Me.txtDatum.Size = New System.Drawing.Size(160, 20)
    Me.txtDatum.Text = ""
    '
    'lblUserText
    '
    Me.lblUserText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle))
    Me.lblUserText.Location = New System.Drawing.Point(8, 232)
    Me.lblUserText.Size = New System.Drawing.Size(56, 16)
    Me.lblUserText.Text = "Benutzer:"
    '
    'btnCollect
    '
    Me.btnCollect.Enabled = False
    Me.btnCollect.Location = New System.Drawing.Point(136, 192)
    Me.btnCollect.Size = New System.Drawing.Size(96, 24)
    Me.btnCollect.Text = "Erfassen"
    '
    'btnChange
    '
    Me.btnChange.Enabled = False
    Me.btnChange.Location = New System.Drawing.Point(8, 192)
    Me.btnChange.Size = New System.Drawing.Size(96, 24)
    Me.btnChange.Text = "Ändern"
    '
    'btnVorBeschreibung
    '
    Me.btnVorBeschreibung.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
    Me.btnVorBeschreibung.Location = New System.Drawing.Point(160, 128)
    Me.btnVorBeschreibung.Text = "Beschreibung"
    '
    'FormMain
    '
    Me.ClientSize = New System.Drawing.Size(238, 264)
    Me.Controls.Add(Me.btnVorBeschreibung)
    Me.Controls.Add(Me.btnCollect)
    Me.Controls.Add(Me.btnChange)
    Me.Controls.Add(Me.lblUserText)
    Me.Controls.Add(Me.txtDatum)
    Me.Controls.Add(Me.txtVorFundort)
    Me.Controls.Add(Me.cmbFundort)
    Me.Controls.Add(Me.cmbGruppe)
    Me.Controls.Add(Me.lblDatum)
    Me.Controls.Add(Me.lblVorFundort)
    Me.Controls.Add(Me.lblFundort)
    Me.Controls.Add(Me.lblGruppe)
    Me.Controls.Add(Me.cmbProjekt)
    Me.Controls.Add(Me.lblProjekt)
    Me.Controls.Add(Me.lblUser)
    Me.Controls.Add(Me.lblPosition)
    Me.MaximizeBox = False
    Me.Menu = Me.MainMenu
    Me.MinimizeBox = False
    Me.Text = "FormMain"

  End Sub

#End Region

  Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
  Friend WithEvents mnuExtras As System.Windows.Forms.MenuItem
  Friend WithEvents mnuExtrasSendeDaten As System.Windows.Forms.MenuItem
  Friend WithEvents mnuExtrasLadeProjekte As System.Windows.Forms.MenuItem
  Friend WithEvents mnuExtrasLadeGruppen As System.Windows.Forms.MenuItem
  Friend WithEvents lblPosition As System.Windows.Forms.Label
  Friend WithEvents lblUser As System.Windows.Forms.Label
  Friend WithEvents lblProjekt As System.Windows.Forms.Label
  Friend WithEvents cmbProjekt As System.Windows.Forms.ComboBox
  Friend WithEvents lblGruppe As System.Windows.Forms.Label
  Friend WithEvents lblFundort As System.Windows.Forms.Label
  Friend WithEvents lblDatum As System.Windows.Forms.Label
  Friend WithEvents cmbGruppe As System.Windows.Forms.ComboBox
  Friend WithEvents cmbFundort As System.Windows.Forms.ComboBox
  Friend WithEvents txtVorFundort As System.Windows.Forms.TextBox
  Friend WithEvents txtDatum As System.Windows.Forms.TextBox
  Friend WithEvents lblUserText As System.Windows.Forms.Label
  Friend WithEvents lblVorFundort As System.Windows.Forms.Label
  Friend WithEvents btnCollect As System.Windows.Forms.Button
  Friend WithEvents btnChange As System.Windows.Forms.Button
  Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
  Friend WithEvents btnVorBeschreibung As System.Windows.Forms.Button
  Friend WithEvents mnuExtrasSep1 As System.Windows.Forms.MenuItem
  Friend WithEvents MenuItemProgram As System.Windows.Forms.MenuItem
  Friend WithEvents mnuProgramLogOff As System.Windows.Forms.MenuItem
  Friend WithEvents mnuProgramSeperator1 As System.Windows.Forms.MenuItem
  Friend WithEvents mnuProgramQuit As System.Windows.Forms.MenuItem
End Class
