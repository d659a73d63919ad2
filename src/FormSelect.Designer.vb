Partial Class FormSelect
    Inherits FormBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.btnAbbrechen = New System.Windows.Forms.Button
        Me.btnSelect = New System.Windows.Forms.Button
        Me.lblHead = New System.Windows.Forms.Label
        Me.ListView = New System.Windows.Forms.ListView
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Location = New System.Drawing.Point(8, 232)
        Me.btnAbbrechen.Size = New System.Drawing.Size(96, 24)
        Me.btnAbbrechen.Text = "Abbrechen"
        '
        'btnSelect
        '
        Me.btnSelect.Enabled = False
        Me.btnSelect.Location = New System.Drawing.Point(136, 232)
        Me.btnSelect.Size = New System.Drawing.Size(96, 24)
        Me.btnSelect.Text = "Auswählen"
        '
        'lblHead
        '
        Me.lblHead.Location = New System.Drawing.Point(16, 8)
        Me.lblHead.Size = New System.Drawing.Size(208, 16)
        Me.lblHead.Text = "Bitte wählen sie:"
        '
        'ListView
        '
        Me.ListView.FullRowSelect = True
        Me.ListView.Location = New System.Drawing.Point(8, 32)
        Me.ListView.Size = New System.Drawing.Size(224, 192)
        Me.ListView.View = System.Windows.Forms.View.Details
        '
        'FormSelect
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListView)
        Me.Controls.Add(Me.lblHead)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.btnSelect)
        Me.Menu = Me.MainMenu
        Me.Text = "FormSelect"

    End Sub

    Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents lblHead As System.Windows.Forms.Label
    Friend WithEvents ListView As System.Windows.Forms.ListView

End Class
