Partial Class FormStartUp

    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox

    'Das Formular überschreibt den Löschvorgang der Basisklasse zum Bereinigen der Komponentenliste.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormStartUp))
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.PictureBox = New System.Windows.Forms.PictureBox()
        Me.lblText = New System.Windows.Forms.Label()
        '
        'PictureBox
        '
        Me.PictureBox.Image = CType(resources.GetObject("PictureBox.Image"), System.Drawing.Image)
        Me.PictureBox.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox.Size = New System.Drawing.Size(224, 232)
        Me.PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'lblText
        '
        Me.lblText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblText.Location = New System.Drawing.Point(8, 216)
        Me.lblText.Text = "[Text]"
        '
        'FormStartUp
        '
        Me.ClientSize = New System.Drawing.Size(238, 287)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.PictureBox)
        Me.Menu = Me.MainMenu
        Me.Text = "FormStartUp"

    End Sub

End Class
