Partial Class FormConnect
    Inherits Dorverex.Dakapo.Mobil.FormBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents lblAction As System.Windows.Forms.Label
    Friend WithEvents lblActionText As System.Windows.Forms.Label
    Friend WithEvents lblTaskRequest As System.Windows.Forms.Label
    Friend WithEvents lblTaskReceive As System.Windows.Forms.Label
    Friend WithEvents lblTaskProcess As System.Windows.Forms.Label
    Friend WithEvents lblProgressAction As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblPosition = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.lblProgress = New System.Windows.Forms.Label
        Me.lblAction = New System.Windows.Forms.Label
        Me.lblActionText = New System.Windows.Forms.Label
        Me.lblTaskRequest = New System.Windows.Forms.Label
        Me.lblTaskReceive = New System.Windows.Forms.Label
        Me.lblTaskProcess = New System.Windows.Forms.Label
        Me.lblProgressAction = New System.Windows.Forms.Label
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "Verbindung zu Dakapo!"
        '
        'btnClose
        '
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(136, 232)
        Me.btnClose.Size = New System.Drawing.Size(96, 24)
        Me.btnClose.Text = "Schließen"
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(8, 232)
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.Text = "Abbrechen"
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(8, 184)
        Me.ProgressBar.Size = New System.Drawing.Size(224, 16)
        Me.ProgressBar.Visible = False
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(8, 160)
        Me.lblProgress.Size = New System.Drawing.Size(216, 16)
        Me.lblProgress.Text = "Fortschritt:"
        Me.lblProgress.Visible = False
        '
        'lblAction
        '
        Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline)
        Me.lblAction.Location = New System.Drawing.Point(8, 136)
        Me.lblAction.Size = New System.Drawing.Size(56, 16)
        Me.lblAction.Text = "Vorgang:"
        '
        'lblActionText
        '
        Me.lblActionText.Location = New System.Drawing.Point(64, 136)
        Me.lblActionText.Size = New System.Drawing.Size(168, 16)
        Me.lblActionText.Text = "[Aktion]"
        '
        'lblTaskRequest
        '
        Me.lblTaskRequest.Enabled = False
        Me.lblTaskRequest.Location = New System.Drawing.Point(40, 40)
        Me.lblTaskRequest.Size = New System.Drawing.Size(192, 16)
        Me.lblTaskRequest.Text = "(1) Erstellung der Anfrage"
        '
        'lblTaskReceive
        '
        Me.lblTaskReceive.Enabled = False
        Me.lblTaskReceive.Location = New System.Drawing.Point(40, 64)
        Me.lblTaskReceive.Size = New System.Drawing.Size(192, 16)
        Me.lblTaskReceive.Text = "(2) Übermittlung"
        '
        'lblTaskProcess
        '
        Me.lblTaskProcess.Enabled = False
        Me.lblTaskProcess.Location = New System.Drawing.Point(40, 88)
        Me.lblTaskProcess.Size = New System.Drawing.Size(184, 16)
        Me.lblTaskProcess.Text = "(3) Auswertung"
        '
        'lblProgressAction
        '
        Me.lblProgressAction.Location = New System.Drawing.Point(16, 204)
        Me.lblProgressAction.Size = New System.Drawing.Size(208, 16)
        Me.lblProgressAction.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FormConnect
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblProgressAction)
        Me.Controls.Add(Me.lblTaskProcess)
        Me.Controls.Add(Me.lblTaskReceive)
        Me.Controls.Add(Me.lblTaskRequest)
        Me.Controls.Add(Me.lblActionText)
        Me.Controls.Add(Me.lblAction)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblPosition)
        Me.Menu = Me.MainMenu
        Me.MinimizeBox = False
        Me.Text = "FormConnect"

    End Sub
End Class
