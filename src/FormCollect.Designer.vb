Partial Class FormCollect
    Inherits FormBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblSE As System.Windows.Forms.Label
    Friend WithEvents cmbSE As System.Windows.Forms.ComboBox
    Friend WithEvents lblSynonymtyp As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents cmbSynonymtyp As System.Windows.Forms.ComboBox
    Friend WithEvents lblStadium As System.Windows.Forms.Label
    Friend WithEvents lblVerhalten As System.Windows.Forms.Label
    Friend WithEvents lblAnzahl As System.Windows.Forms.Label
    Friend WithEvents txtAnzahl As System.Windows.Forms.TextBox
    Friend WithEvents lblGruppeValue As System.Windows.Forms.Label
    Friend WithEvents cmbStadium As System.Windows.Forms.ComboBox
    Friend WithEvents cmbVerhalten As System.Windows.Forms.ComboBox
    Friend WithEvents btnNeuArt As System.Windows.Forms.Button
    Friend WithEvents btnNeuFundort As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnNameLookup As System.Windows.Forms.Button
    Friend WithEvents MenuItemExtras As System.Windows.Forms.MenuItem
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuExtrasVorkartierung As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExtrasSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmbKartierbogen As System.Windows.Forms.ComboBox
    Friend WithEvents lblKartierbogen As System.Windows.Forms.Label
    Friend WithEvents mnuExtrasSaveEmpty As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExtrasOther As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExtrasComment As System.Windows.Forms.MenuItem
    Friend WithEvents txtSonstiges As System.Windows.Forms.TextBox
    Friend WithEvents lblSonstiges As System.Windows.Forms.Label
    Friend WithEvents MenuItemSynonymliste As System.Windows.Forms.MenuItem
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents lblFundort As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuItemExtras = New System.Windows.Forms.MenuItem
        Me.mnuExtrasVorkartierung = New System.Windows.Forms.MenuItem
        Me.mnuExtrasOther = New System.Windows.Forms.MenuItem
        Me.mnuExtrasSaveEmpty = New System.Windows.Forms.MenuItem
        Me.mnuExtrasSep1 = New System.Windows.Forms.MenuItem
        Me.mnuExtrasComment = New System.Windows.Forms.MenuItem
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.btnNeuArt = New System.Windows.Forms.Button
        Me.lblSE = New System.Windows.Forms.Label
        Me.cmbSE = New System.Windows.Forms.ComboBox
        Me.lblSynonymtyp = New System.Windows.Forms.Label
        Me.lblPosition = New System.Windows.Forms.Label
        Me.cmbSynonymtyp = New System.Windows.Forms.ComboBox
        Me.lblName = New System.Windows.Forms.Label
        Me.lblStadium = New System.Windows.Forms.Label
        Me.lblVerhalten = New System.Windows.Forms.Label
        Me.lblAnzahl = New System.Windows.Forms.Label
        Me.txtAnzahl = New System.Windows.Forms.TextBox
        Me.lblFundort = New System.Windows.Forms.Label
        Me.lblGruppeValue = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.btnNameLookup = New System.Windows.Forms.Button
        Me.cmbStadium = New System.Windows.Forms.ComboBox
        Me.cmbVerhalten = New System.Windows.Forms.ComboBox
        Me.btnNeuFundort = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.cmbKartierbogen = New System.Windows.Forms.ComboBox
        Me.lblKartierbogen = New System.Windows.Forms.Label
        Me.txtSonstiges = New System.Windows.Forms.TextBox
        Me.lblSonstiges = New System.Windows.Forms.Label
        Me.MenuItemSynonymliste = New System.Windows.Forms.MenuItem
        Me.MainMenu.MenuItems.Add(Me.MenuItemExtras)
        Me.MainMenu.MenuItems.Add(Me.MenuItemSynonymliste)
        Me.MenuItemExtras.MenuItems.Add(Me.mnuExtrasVorkartierung)
        Me.MenuItemExtras.MenuItems.Add(Me.mnuExtrasOther)
        Me.MenuItemExtras.MenuItems.Add(Me.mnuExtrasSaveEmpty)
        Me.MenuItemExtras.MenuItems.Add(Me.mnuExtrasSep1)
        Me.MenuItemExtras.MenuItems.Add(Me.mnuExtrasComment)
        Me.MenuItemExtras.Text = "Extras"
        Me.mnuExtrasVorkartierung.Text = "Vorkartierung"
        Me.mnuExtrasOther.Text = "Sonstiges"
        Me.mnuExtrasSaveEmpty.Text = "Leeren Bogen speichern"
        Me.mnuExtrasSep1.Text = "-"
        Me.mnuExtrasComment.Text = "Bemerkung..."
        Me.btnAbbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnAbbrechen.Location = New System.Drawing.Point(8, 232)
        Me.btnAbbrechen.Size = New System.Drawing.Size(64, 24)
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnNeuArt.Enabled = False
        Me.btnNeuArt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnNeuArt.Location = New System.Drawing.Point(88, 232)
        Me.btnNeuArt.Size = New System.Drawing.Size(64, 24)
        Me.btnNeuArt.Text = "Neue Art"
        Me.lblSE.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblSE.Location = New System.Drawing.Point(8, 80)
        Me.lblSE.Size = New System.Drawing.Size(80, 16)
        Me.lblSE.Text = "2. SE:"
        Me.cmbSE.Enabled = False
        Me.cmbSE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbSE.Location = New System.Drawing.Point(88, 80)
        Me.cmbSE.Size = New System.Drawing.Size(144, 23)
        Me.lblSynonymtyp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblSynonymtyp.Location = New System.Drawing.Point(8, 104)
        Me.lblSynonymtyp.Size = New System.Drawing.Size(80, 16)
        Me.lblSynonymtyp.Text = "3. Synonymtyp:"
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(112, 16)
        Me.lblPosition.Text = "Arten-Erfassung"
        Me.cmbSynonymtyp.Enabled = False
        Me.cmbSynonymtyp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbSynonymtyp.Location = New System.Drawing.Point(88, 104)
        Me.cmbSynonymtyp.Size = New System.Drawing.Size(144, 23)
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblName.Location = New System.Drawing.Point(8, 128)
        Me.lblName.Size = New System.Drawing.Size(80, 16)
        Me.lblName.Text = "4. Art:"
        Me.lblStadium.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblStadium.Location = New System.Drawing.Point(8, 176)
        Me.lblStadium.Size = New System.Drawing.Size(80, 16)
        Me.lblStadium.Text = "5. Stadium:"
        Me.lblVerhalten.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblVerhalten.Location = New System.Drawing.Point(8, 200)
        Me.lblVerhalten.Size = New System.Drawing.Size(80, 16)
        Me.lblVerhalten.Text = "6. Verhalten:"
        Me.lblAnzahl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblAnzahl.Location = New System.Drawing.Point(8, 152)
        Me.lblAnzahl.Size = New System.Drawing.Size(80, 16)
        Me.lblAnzahl.Text = "7. Anzahl:"
        Me.txtAnzahl.Enabled = False
        Me.txtAnzahl.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtAnzahl.Location = New System.Drawing.Point(88, 152)
        Me.txtAnzahl.Size = New System.Drawing.Size(144, 21)
        Me.txtAnzahl.Text = ""
        Me.lblFundort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Italic)
        Me.lblFundort.Location = New System.Drawing.Point(8, 22)
        Me.lblFundort.Size = New System.Drawing.Size(112, 14)
        Me.lblFundort.Text = "[Fundort]"
        Me.lblGruppeValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Italic)
        Me.lblGruppeValue.Location = New System.Drawing.Point(8, 38)
        Me.lblGruppeValue.Size = New System.Drawing.Size(112, 14)
        Me.lblGruppeValue.Text = "[Gruppe]"
        Me.txtName.Enabled = False
        Me.txtName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtName.Location = New System.Drawing.Point(88, 128)
        Me.txtName.Size = New System.Drawing.Size(104, 21)
        Me.txtName.Text = ""
        Me.btnNameLookup.Enabled = False
        Me.btnNameLookup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnNameLookup.Location = New System.Drawing.Point(200, 128)
        Me.btnNameLookup.Size = New System.Drawing.Size(32, 20)
        Me.btnNameLookup.Text = "=>"
        Me.cmbStadium.Enabled = False
        Me.cmbStadium.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbStadium.Location = New System.Drawing.Point(88, 176)
        Me.cmbStadium.Size = New System.Drawing.Size(144, 23)
        Me.cmbVerhalten.Enabled = False
        Me.cmbVerhalten.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbVerhalten.Location = New System.Drawing.Point(88, 200)
        Me.cmbVerhalten.Size = New System.Drawing.Size(144, 23)
        Me.btnNeuFundort.Enabled = False
        Me.btnNeuFundort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnNeuFundort.Location = New System.Drawing.Point(168, 232)
        Me.btnNeuFundort.Size = New System.Drawing.Size(64, 24)
        Me.btnNeuFundort.Text = "Neuer Ort"
        Me.cmbKartierbogen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmbKartierbogen.Location = New System.Drawing.Point(88, 56)
        Me.cmbKartierbogen.Size = New System.Drawing.Size(144, 23)
        Me.lblKartierbogen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblKartierbogen.Location = New System.Drawing.Point(8, 56)
        Me.lblKartierbogen.Size = New System.Drawing.Size(80, 16)
        Me.lblKartierbogen.Text = "1. Kartierbogen:"
        Me.txtSonstiges.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtSonstiges.Location = New System.Drawing.Point(120, 24)
        Me.txtSonstiges.MaxLength = 50
        Me.txtSonstiges.Multiline = True
        Me.txtSonstiges.Size = New System.Drawing.Size(112, 21)
        Me.txtSonstiges.Text = ""
        Me.lblSonstiges.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblSonstiges.Location = New System.Drawing.Point(120, 8)
        Me.lblSonstiges.Size = New System.Drawing.Size(80, 16)
        Me.lblSonstiges.Text = "8. Sonstiges:"
        Me.MenuItemSynonymliste.Text = "Synonymliste"
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSonstiges)
        Me.Controls.Add(Me.txtSonstiges)
        Me.Controls.Add(Me.lblKartierbogen)
        Me.Controls.Add(Me.cmbKartierbogen)
        Me.Controls.Add(Me.btnNeuFundort)
        Me.Controls.Add(Me.cmbVerhalten)
        Me.Controls.Add(Me.cmbStadium)
        Me.Controls.Add(Me.btnNameLookup)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblGruppeValue)
        Me.Controls.Add(Me.lblFundort)
        Me.Controls.Add(Me.txtAnzahl)
        Me.Controls.Add(Me.lblAnzahl)
        Me.Controls.Add(Me.lblVerhalten)
        Me.Controls.Add(Me.lblStadium)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmbSynonymtyp)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.lblSynonymtyp)
        Me.Controls.Add(Me.cmbSE)
        Me.Controls.Add(Me.lblSE)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnNeuArt)
        Me.Menu = Me.MainMenu
        Me.Text = "FormCollect"

    End Sub

End Class
