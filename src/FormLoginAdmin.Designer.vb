Partial Public Class FormLoginAdmin

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblPasswort As System.Windows.Forms.Label
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents txtPasswort As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblPosition = New System.Windows.Forms.Label
        Me.lblPasswort = New System.Windows.Forms.Label
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.txtPasswort = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "Administration"
        '
        'lblPasswort
        '
        Me.lblPasswort.Location = New System.Drawing.Point(8, 40)
        Me.lblPasswort.Size = New System.Drawing.Size(56, 16)
        Me.lblPasswort.Text = "Passwort:"
        '
        'txtPasswort
        '
        Me.txtPasswort.Location = New System.Drawing.Point(64, 40)
        Me.txtPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswort.Size = New System.Drawing.Size(164, 20)
        Me.txtPasswort.Text = ""
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 72)
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(136, 72)
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.Text = "OK"
        '
        'FormLoginAdmin
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtPasswort)
        Me.Controls.Add(Me.lblPasswort)
        Me.Controls.Add(Me.lblPosition)
        Me.Menu = Me.MainMenu
        Me.Text = "FormLoginAdmin"

    End Sub

End Class
