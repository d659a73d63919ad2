Partial Class FormDatabase
    Inherits Dorverex.Dakapo.Mobil.FormBase

    Friend WithEvents lblActionText As System.Windows.Forms.Label
    Friend WithEvents lblAction As System.Windows.Forms.Label
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents ListBox As System.Windows.Forms.ListBox

    'Das Formular überschreibt den Löschvorgang.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblActionText = New System.Windows.Forms.Label
        Me.lblAction = New System.Windows.Forms.Label
        Me.lblProgress = New System.Windows.Forms.Label
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblPosition = New System.Windows.Forms.Label
        Me.ListBox = New System.Windows.Forms.ListBox
        '
        'lblActionText
        '
        Me.lblActionText.Location = New System.Drawing.Point(64, 139)
        Me.lblActionText.Size = New System.Drawing.Size(168, 16)
        Me.lblActionText.Text = "[Aktion]"
        '
        'lblAction
        '
        Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblAction.Location = New System.Drawing.Point(8, 139)
        Me.lblAction.Size = New System.Drawing.Size(56, 16)
        Me.lblAction.Text = "Vorgang:"
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(8, 163)
        Me.lblProgress.Size = New System.Drawing.Size(216, 16)
        Me.lblProgress.Text = "Fortschritt:"
        Me.lblProgress.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(8, 187)
        Me.ProgressBar.Size = New System.Drawing.Size(224, 16)
        Me.ProgressBar.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(136, 235)
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnClose
        '
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(8, 235)
        Me.btnClose.Size = New System.Drawing.Size(96, 24)
        Me.btnClose.Text = "Schließen"
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 11)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "Administration der Datenbank"
        '
        'ListBox
        '
        Me.ListBox.Location = New System.Drawing.Point(16, 32)
        Me.ListBox.Size = New System.Drawing.Size(208, 93)
        '
        'FormDatabase
        '
        Me.ControlBox = False
        Me.Controls.Add(Me.ListBox)
        Me.Controls.Add(Me.lblActionText)
        Me.Controls.Add(Me.lblAction)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblPosition)
        Me.Text = "FormDatabase"

    End Sub


End Class
