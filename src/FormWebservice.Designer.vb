Partial Class FormWebservice

    Friend WithEvents lblURLLabel As System.Windows.Forms.Label
    Friend WithEvents lblURL As System.Windows.Forms.Label
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents lblTestLabel As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblTestResult As System.Windows.Forms.Label
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu

    'Das Formular überschreibt den Löschvorgang der Basisklasse zum Bereinigen der Komponentenliste.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.lblURLLabel = New System.Windows.Forms.Label()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.lblTestLabel = New System.Windows.Forms.Label()
        Me.lblTestResult = New System.Windows.Forms.Label()
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(88, 16)
        Me.lblPosition.Text = "Webservice"
        '
        'lblURLLabel
        '
        Me.lblURLLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblURLLabel.Location = New System.Drawing.Point(8, 216)
        Me.lblURLLabel.Size = New System.Drawing.Size(224, 16)
        Me.lblURLLabel.Text = "URL:"
        '
        'lblURL
        '
        Me.lblURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblURL.Location = New System.Drawing.Point(8, 240)
        Me.lblURL.Size = New System.Drawing.Size(224, 16)
        Me.lblURL.Text = "[URL]"
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(72, 104)
        Me.btnTest.Size = New System.Drawing.Size(96, 24)
        Me.btnTest.Text = "Test"
        '
        'lblTestLabel
        '
        Me.lblTestLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblTestLabel.Location = New System.Drawing.Point(8, 80)
        Me.lblTestLabel.Size = New System.Drawing.Size(224, 16)
        Me.lblTestLabel.Text = "Verbindungstest:"
        Me.lblTestLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTestResult
        '
        Me.lblTestResult.Location = New System.Drawing.Point(72, 144)
        Me.lblTestResult.Size = New System.Drawing.Size(100, 16)
        Me.lblTestResult.Text = "[TestResult]"
        Me.lblTestResult.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FormWebservice
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.Controls.Add(Me.lblTestResult)
        Me.Controls.Add(Me.lblTestLabel)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lblURL)
        Me.Controls.Add(Me.lblURLLabel)
        Me.Controls.Add(Me.lblPosition)
        Me.Menu = Me.MainMenu
        Me.Text = "FormWebservice"

    End Sub

End Class
