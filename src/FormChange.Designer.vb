Partial Class FormChange
    Inherits FormBase

    'Die Form überschreibt den Löschvorgang der Basisklasse und bereinigt die Komponentenliste.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents btnChange As System.Windows.Forms.Button
    Friend WithEvents DataGrid As System.Windows.Forms.DataGrid
    Friend WithEvents lblGruppeValue As System.Windows.Forms.Label
    Friend WithEvents lblFundort As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents DataGridTableStyle As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTextBoxColumnStadium As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnVerhalten As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnAnzahl As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnDatum As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents lblProjekt As System.Windows.Forms.Label
    Friend WithEvents DataGridTextBoxColumnID As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnArtLatein As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnArtDeutsch As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnKartierbogen As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumnSonstiges As System.Windows.Forms.DataGridTextBoxColumn

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.btnChange = New System.Windows.Forms.Button
        Me.DataGrid = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTextBoxColumnDatum = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnKartierbogen = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnArtLatein = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnArtDeutsch = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnStadium = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnVerhalten = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnAnzahl = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumnID = New System.Windows.Forms.DataGridTextBoxColumn
        Me.lblGruppeValue = New System.Windows.Forms.Label
        Me.lblFundort = New System.Windows.Forms.Label
        Me.lblPosition = New System.Windows.Forms.Label
        Me.lblProjekt = New System.Windows.Forms.Label
        Me.DataGridTextBoxColumnSonstiges = New System.Windows.Forms.DataGridTextBoxColumn
        '
        'btnDelete
        '
        Me.btnDelete.Enabled = False
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnDelete.Location = New System.Drawing.Point(168, 240)
        Me.btnDelete.Size = New System.Drawing.Size(64, 24)
        Me.btnDelete.Text = "Löschen"
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnAbbrechen.Location = New System.Drawing.Point(8, 240)
        Me.btnAbbrechen.Size = New System.Drawing.Size(64, 24)
        Me.btnAbbrechen.Text = "Abbrechen"
        '
        'btnChange
        '
        Me.btnChange.Enabled = False
        Me.btnChange.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.btnChange.Location = New System.Drawing.Point(88, 240)
        Me.btnChange.Size = New System.Drawing.Size(64, 24)
        Me.btnChange.Text = "Ändern"
        '
        'DataGrid
        '
        Me.DataGrid.Location = New System.Drawing.Point(8, 80)
        Me.DataGrid.Size = New System.Drawing.Size(224, 144)
        Me.DataGrid.TableStyles.Add(Me.DataGridTableStyle)
        '
        'DataGridTableStyle
        '
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnDatum)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnKartierbogen)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnArtLatein)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnArtDeutsch)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnStadium)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnVerhalten)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnAnzahl)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnSonstiges)
        Me.DataGridTableStyle.GridColumnStyles.Add(Me.DataGridTextBoxColumnID)
        Me.DataGridTableStyle.MappingName = "Beobachtungen"
        '
        'DataGridTextBoxColumnDatum
        '
        Me.DataGridTextBoxColumnDatum.HeaderText = "Datum"
        Me.DataGridTextBoxColumnDatum.MappingName = "Datum"
        Me.DataGridTextBoxColumnDatum.NullText = "(null)"
        Me.DataGridTextBoxColumnDatum.Width = 60
        '
        'DataGridTextBoxColumnKartierbogen
        '
        Me.DataGridTextBoxColumnKartierbogen.HeaderText = "Kartierbogen"
        Me.DataGridTextBoxColumnKartierbogen.MappingName = "BogenNr"
        Me.DataGridTextBoxColumnKartierbogen.NullText = "(null)"
        '
        'DataGridTextBoxColumnArtLatein
        '
        Me.DataGridTextBoxColumnArtLatein.HeaderText = "Lateinisch"
        Me.DataGridTextBoxColumnArtLatein.MappingName = "ArtNameLatein"
        Me.DataGridTextBoxColumnArtLatein.NullText = "(null)"
        '
        'DataGridTextBoxColumnArtDeutsch
        '
        Me.DataGridTextBoxColumnArtDeutsch.HeaderText = "Deutsch"
        Me.DataGridTextBoxColumnArtDeutsch.MappingName = "ArtNameDeutsch"
        Me.DataGridTextBoxColumnArtDeutsch.NullText = "(null)"
        '
        'DataGridTextBoxColumnStadium
        '
        Me.DataGridTextBoxColumnStadium.HeaderText = "Stadium"
        Me.DataGridTextBoxColumnStadium.MappingName = "Stadium"
        Me.DataGridTextBoxColumnStadium.NullText = "(null)"
        '
        'DataGridTextBoxColumnVerhalten
        '
        Me.DataGridTextBoxColumnVerhalten.HeaderText = "Verhalten"
        Me.DataGridTextBoxColumnVerhalten.MappingName = "Verhalten"
        Me.DataGridTextBoxColumnVerhalten.NullText = "(null)"
        '
        'DataGridTextBoxColumnAnzahl
        '
        Me.DataGridTextBoxColumnAnzahl.HeaderText = "Anzahl"
        Me.DataGridTextBoxColumnAnzahl.MappingName = "Anzahl"
        Me.DataGridTextBoxColumnAnzahl.NullText = "(null)"
        '
        'DataGridTextBoxColumnID
        '
        Me.DataGridTextBoxColumnID.HeaderText = "Index"
        Me.DataGridTextBoxColumnID.MappingName = "ID"
        Me.DataGridTextBoxColumnID.NullText = "(null)"
        '
        'lblGruppeValue
        '
        Me.lblGruppeValue.Location = New System.Drawing.Point(8, 56)
        Me.lblGruppeValue.Size = New System.Drawing.Size(224, 16)
        '
        'lblFundort
        '
        Me.lblFundort.Location = New System.Drawing.Point(8, 40)
        Me.lblFundort.Size = New System.Drawing.Size(224, 16)
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(7, 8)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "Erfassungs-Liste"
        '
        'lblProjekt
        '
        Me.lblProjekt.Location = New System.Drawing.Point(8, 24)
        Me.lblProjekt.Size = New System.Drawing.Size(224, 16)
        '
        'DataGridTextBoxColumnSonstiges
        '
        Me.DataGridTextBoxColumnSonstiges.HeaderText = "Sonstiges"
        Me.DataGridTextBoxColumnSonstiges.MappingName = "Sonstiges"
        Me.DataGridTextBoxColumnSonstiges.NullText = ""
        '
        'FormChange
        '
        Me.ClientSize = New System.Drawing.Size(238, 272)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblProjekt)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.lblGruppeValue)
        Me.Controls.Add(Me.lblFundort)
        Me.Controls.Add(Me.DataGrid)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnChange)
        Me.Menu = Me.MainMenu
        Me.Text = "FormChange"

    End Sub

End Class
