Partial Class FormSynonymList

    Friend WithEvents lvSynonym As System.Windows.Forms.ListView
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSynonym As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblSpeciesLatin As System.Windows.Forms.Label
    Friend WithEvents lblSpeciesGerman As System.Windows.Forms.Label
    Friend WithEvents lblSpeciesLatinValue As System.Windows.Forms.Label
    Friend WithEvents lblSpeciesGermanValue As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu

    'Das Formular überschreibt den Löschvorgang der Basisklasse zum Bereinigen der Komponentenliste.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lvSynonym = New System.Windows.Forms.ListView()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.chSynonym = New System.Windows.Forms.ColumnHeader()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.lblSpeciesLatin = New System.Windows.Forms.Label()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.lblSpeciesGerman = New System.Windows.Forms.Label()
        Me.lblSpeciesLatinValue = New System.Windows.Forms.Label()
        Me.lblSpeciesGermanValue = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        '
        'lvSynonym
        '
        Me.lvSynonym.Columns.Add(Me.chType)
        Me.lvSynonym.Columns.Add(Me.chSynonym)
        Me.lvSynonym.Location = New System.Drawing.Point(8, 64)
        Me.lvSynonym.Size = New System.Drawing.Size(224, 160)
        Me.lvSynonym.View = System.Windows.Forms.View.Details
        '
        'chType
        '
        Me.chType.Text = "Typ"
        Me.chType.Width = 100
        '
        'chSynonym
        '
        Me.chSynonym.Text = "Synonym"
        Me.chSynonym.Width = 124
        '
        'lblSpeciesLatin
        '
        Me.lblSpeciesLatin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic)
        Me.lblSpeciesLatin.Location = New System.Drawing.Point(16, 24)
        Me.lblSpeciesLatin.Size = New System.Drawing.Size(80, 16)
        Me.lblSpeciesLatin.Text = "Art - lateinisch:"
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "Synonymliste"
        '
        'lblSpeciesGerman
        '
        Me.lblSpeciesGerman.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic)
        Me.lblSpeciesGerman.Location = New System.Drawing.Point(16, 40)
        Me.lblSpeciesGerman.Size = New System.Drawing.Size(80, 16)
        Me.lblSpeciesGerman.Text = "Art - deutsch:"
        '
        'lblSpeciesLatinValue
        '
        Me.lblSpeciesLatinValue.Location = New System.Drawing.Point(96, 24)
        Me.lblSpeciesLatinValue.Size = New System.Drawing.Size(136, 16)
        Me.lblSpeciesLatinValue.Text = "[lateinisch]"
        '
        'lblSpeciesGermanValue
        '
        Me.lblSpeciesGermanValue.Location = New System.Drawing.Point(96, 40)
        Me.lblSpeciesGermanValue.Size = New System.Drawing.Size(136, 16)
        Me.lblSpeciesGermanValue.Text = "[deutsch]"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(136, 232)
        Me.btnClose.Size = New System.Drawing.Size(96, 24)
        Me.btnClose.Text = "Schließen"
        '
        'FormSynonymList
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblSpeciesGermanValue)
        Me.Controls.Add(Me.lblSpeciesLatinValue)
        Me.Controls.Add(Me.lblSpeciesGerman)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.lblSpeciesLatin)
        Me.Controls.Add(Me.lvSynonym)
        Me.Menu = Me.MainMenu
        Me.Text = "FormSynonymList"

    End Sub

End Class
