Partial Public Class FormLogin
  Inherits FormBase

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

  Friend WithEvents PictureBoxLogo As System.Windows.Forms.PictureBox
  Friend WithEvents txtName As System.Windows.Forms.TextBox
  Friend WithEvents txtPasswort As System.Windows.Forms.TextBox
  Friend WithEvents btnAnmelden As System.Windows.Forms.Button
  Friend WithEvents lblLogin As System.Windows.Forms.Label
  Friend WithEvents lblPasswort As System.Windows.Forms.Label
  Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
  Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
  Friend WithEvents MenuItemExtras As System.Windows.Forms.MenuItem
  Friend WithEvents MenuItemExtrasUpdate As System.Windows.Forms.MenuItem
  Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
  Friend WithEvents lblTitel As System.Windows.Forms.Label
  Friend WithEvents lblSubTitle As System.Windows.Forms.Label
  Friend WithEvents lblVersion As System.Windows.Forms.Label
  Friend WithEvents MenuItemExtrasSeperator1 As System.Windows.Forms.MenuItem
  Friend WithEvents MenuItemExtrasAdmin As System.Windows.Forms.MenuItem
  Friend WithEvents lblWarning As System.Windows.Forms.Label
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormLogin))
    Me.PictureBoxLogo = New System.Windows.Forms.PictureBox
    Me.txtName = New System.Windows.Forms.TextBox
    Me.txtPasswort = New System.Windows.Forms.TextBox
    Me.btnAnmelden = New System.Windows.Forms.Button
    Me.lblLogin = New System.Windows.Forms.Label
    Me.lblPasswort = New System.Windows.Forms.Label
    Me.btnAbbrechen = New System.Windows.Forms.Button
    Me.MainMenu = New System.Windows.Forms.MainMenu
    Me.MenuItemExtras = New System.Windows.Forms.MenuItem
    Me.MenuItemExtrasUpdate = New System.Windows.Forms.MenuItem
    Me.MenuItemExtrasSeperator1 = New System.Windows.Forms.MenuItem
    Me.MenuItemExtrasAdmin = New System.Windows.Forms.MenuItem
    Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
    Me.lblTitel = New System.Windows.Forms.Label
    Me.lblSubTitle = New System.Windows.Forms.Label
    Me.lblVersion = New System.Windows.Forms.Label
    Me.lblWarning = New System.Windows.Forms.Label
    '
    'PictureBoxLogo
    '
    Me.PictureBoxLogo.Image = CType(resources.GetObject("PictureBoxLogo.Image"), System.Drawing.Image)
    Me.PictureBoxLogo.Location = New System.Drawing.Point(8, 8)
    Me.PictureBoxLogo.Size = New System.Drawing.Size(72, 72)
    Me.PictureBoxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    '
    'txtName
    '
    Me.txtName.Location = New System.Drawing.Point(64, 88)
    Me.txtName.Size = New System.Drawing.Size(164, 20)
    Me.txtName.Text = ""
    '
    'txtPasswort
    '
    Me.txtPasswort.Location = New System.Drawing.Point(64, 120)
    Me.txtPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.txtPasswort.Size = New System.Drawing.Size(164, 20)
    Me.txtPasswort.Text = ""
    '
    'btnAnmelden
    '
    Me.btnAnmelden.Location = New System.Drawing.Point(136, 152)
    Me.btnAnmelden.Size = New System.Drawing.Size(96, 24)
    Me.btnAnmelden.Text = "Anmelden"
    '
    'lblLogin
    '
    Me.lblLogin.Location = New System.Drawing.Point(8, 88)
    Me.lblLogin.Size = New System.Drawing.Size(56, 16)
    Me.lblLogin.Text = "Name:"
    '
    'lblPasswort
    '
    Me.lblPasswort.Location = New System.Drawing.Point(8, 120)
    Me.lblPasswort.Size = New System.Drawing.Size(56, 16)
    Me.lblPasswort.Text = "Passwort:"
    '
    'btnAbbrechen
    '
    Me.btnAbbrechen.Location = New System.Drawing.Point(8, 152)
    Me.btnAbbrechen.Size = New System.Drawing.Size(96, 24)
    Me.btnAbbrechen.Text = "Abbrechen"
    '
    'MainMenu
    '
    Me.MainMenu.MenuItems.Add(Me.MenuItemExtras)
    '
    'MenuItemExtras
    '
    Me.MenuItemExtras.MenuItems.Add(Me.MenuItemExtrasUpdate)
    Me.MenuItemExtras.MenuItems.Add(Me.MenuItemExtrasSeperator1)
    Me.MenuItemExtras.MenuItems.Add(Me.MenuItemExtrasAdmin)
    Me.MenuItemExtras.Text = "Extras"
    '
    'MenuItemExtrasUpdate
    '
    Me.MenuItemExtrasUpdate.Text = "Benutzerdatenbank aktualisieren..."
    '
    'MenuItemExtrasSeperator1
    '
    Me.MenuItemExtrasSeperator1.Text = "-"
    '
    'MenuItemExtrasAdmin
    '
    Me.MenuItemExtrasAdmin.Text = "Administration..."
    '
    'lblTitel
    '
    Me.lblTitel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
    Me.lblTitel.Location = New System.Drawing.Point(96, 16)
    Me.lblTitel.Size = New System.Drawing.Size(128, 16)
    Me.lblTitel.Text = "Dakapo! Mobil"
    '
    'lblSubTitle
    '
    Me.lblSubTitle.Location = New System.Drawing.Point(96, 40)
    Me.lblSubTitle.Size = New System.Drawing.Size(128, 32)
    Me.lblSubTitle.Text = "Mobile Erfassung biologischer Daten"
    '
    'lblVersion
    '
    Me.lblVersion.Location = New System.Drawing.Point(16, 244)
    Me.lblVersion.Size = New System.Drawing.Size(208, 16)
    Me.lblVersion.Text = "[Version]"
    Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
    '
    'lblWarning
    '
    Me.lblWarning.ForeColor = System.Drawing.Color.Red
    Me.lblWarning.Location = New System.Drawing.Point(8, 184)
    Me.lblWarning.Size = New System.Drawing.Size(224, 56)
    Me.lblWarning.Text = "[Warnings]"
    Me.lblWarning.Visible = False
    '
    'FormLogin
    '
    Me.ClientSize = New System.Drawing.Size(238, 264)
    Me.ControlBox = False
    Me.Controls.Add(Me.lblWarning)
    Me.Controls.Add(Me.lblVersion)
    Me.Controls.Add(Me.lblSubTitle)
    Me.Controls.Add(Me.lblTitel)
    Me.Controls.Add(Me.btnAbbrechen)
    Me.Controls.Add(Me.lblPasswort)
    Me.Controls.Add(Me.lblLogin)
    Me.Controls.Add(Me.btnAnmelden)
    Me.Controls.Add(Me.txtPasswort)
    Me.Controls.Add(Me.txtName)
    Me.Controls.Add(Me.PictureBoxLogo)
    Me.MaximizeBox = False
    Me.Menu = Me.MainMenu
    Me.MinimizeBox = False
    Me.Text = "FormLogin"

  End Sub

End Class
