Imports System.Xml
Imports System.Data.SqlServerCe
Imports System.ComponentModel
Partial Public Class FormLogin

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Init()

  End Sub

#Region " MyVariables "
  Private booClosing As Boolean = False
  Private xmlAccount As XmlDocument
#End Region

#Region " MySubs "
  Private Sub Authenticate()
    Dim booOK As Boolean = False
    Dim strLogin As String = txtName.Text.ToUpper
    Dim strPassword As String = txtPasswort.Text
    Dim xneUser As XmlElement

    xneUser = xmlAccount.FirstChild.FirstChild
    While xneUser IsNot Nothing
      If xneUser.GetAttribute("Login").ToUpper.Equals(strLogin) Then
        Exit While
      End If
      xneUser = xneUser.NextSibling
    End While
    If xneUser IsNot Nothing Then
      booOK = xneUser.GetAttribute("Passwort").Equals(strPassword)
    End If

    If booOK Then
      UserLogin = xneUser.GetAttribute("Login")
      UserName = xneUser.GetAttribute("VollerName")
      UserNr = CInt(xneUser.GetAttribute("ID"))
      UserPasswort = xneUser.GetAttribute("Passwort")

      booClosing = True
      Me.DialogResult = DialogResult.OK
      Me.Close()
    Else
      MsgBox("Der gewählte Benutzer konnte nicht angemeldet werden." & vbCrLf & _
             "Bitte überprüfen sie Name und Passwort.", _
             MsgBoxStyle.Exclamation Or MsgBoxStyle.OKOnly, "Anmeldung...")
      txtPasswort.Text = ""
    End If

  End Sub

  Private Sub CheckConfig()
    lblWarning.Visible = False
    lblWarning.Text = "Warnungen und Fehler:" & vbCrLf

    If Not xmlAccount.FirstChild.HasChildNodes Then
      lblWarning.Text &= " - Benutzerdatenbank leer." & vbCrLf
      lblWarning.Visible = True
    End If

    If Not BackupAvailable Then
      lblWarning.Text &= " - Backup-Pfad nicht verfügbar." & vbCrLf
      lblWarning.Visible = True
    End If

    If PathWebservice.Length = 0 Then
      lblWarning.Text &= " - Webservice nicht spezifiziert." & vbCrLf
      lblWarning.Visible = True
    End If

  End Sub

  Private Sub Init()
    Me.Text = "Dakapo! Mobil"

    lblVersion.Text = Version
    LoadAccounts()
    CheckConfig()
  End Sub

  Private Sub LoadAccounts()
    Dim sqlCom As SqlCeCommand
    Dim sqlRes As SqlCeDataReader
    Dim xneUser As XmlElement
    Dim xneAccounts As XmlElement

    xmlAccount = New XmlDocument
    xneAccounts = xmlAccount.CreateElement("Accounts")
    xmlAccount.AppendChild(xneAccounts)

    sqlCom = New SqlCeCommand("SELECT * FROM TE_Accounts", DBConnection)
    sqlRes = sqlCom.ExecuteReader

    While sqlRes.Read
      xneUser = xmlAccount.CreateElement("User")
      xneUser.SetAttribute("ID", CStr(sqlRes.GetInt32(sqlRes.GetOrdinal("ID"))))
      xneUser.SetAttribute("Login", sqlRes.GetString(sqlRes.GetOrdinal("Login")))
      xneUser.SetAttribute("Passwort", sqlRes.GetString(sqlRes.GetOrdinal("Passwort")))
      xneUser.SetAttribute("VollerName", sqlRes.GetString(sqlRes.GetOrdinal("VollerName")))
      xneUser.SetAttribute("Buero", sqlRes.GetString(sqlRes.GetOrdinal("Buero")))
      xneAccounts.AppendChild(xneUser)
    End While

    sqlRes.Close()
    sqlRes.Dispose()
    sqlRes = Nothing
    sqlCom.Dispose()
    sqlCom = Nothing

    SetButtons()

    xneAccounts = Nothing
    xneUser = Nothing
  End Sub

  Private Sub SetButtons()
    btnAnmelden.Enabled = xmlAccount.FirstChild.HasChildNodes AndAlso _
                          txtName.Text.Length > 0 AndAlso _
                          txtPasswort.Text.Length > 0 AndAlso _
                          PathWebservice.Length > 0
    txtName.Enabled = xmlAccount.FirstChild.HasChildNodes
    txtPasswort.Enabled = txtName.Enabled
  End Sub

  Private Sub UpdateAccounts()
    Dim f As FormConnect

    f = New FormConnect(FormConnect.enumConnectIssue.DownloadAccount, New XmlDocument)
    f.EnableClose = False
    f.Show()
    If f.ProcessIssue() Then
      LoadAccounts()
    End If
    f.Dispose()
    f = Nothing

    CheckConfig()
  End Sub
#End Region

#Region " MyEvents "
  Private Sub btnAnmelden_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnmelden.Click
    Authenticate()
  End Sub

  Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
    booClosing = True
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub FormLogin_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    xmlAccount = Nothing
  End Sub

  Private Sub FormLogin_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    If Not booClosing Then e.Cancel = True
  End Sub

  Private Sub MenuItemExtrasUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExtrasUpdate.Click
    If PathWebservice.Length = 0 Then
      MsgBox("Es ist keine Webservice URL spezifiziert. Bitte ergänzen Sie die Information bevor Sie die Anwendung verwenden.")
    Else
      If MsgBox("Wollen sie die Benutzerdatenbank jetzt mit dem Dakapo System abgleichen?", MsgBoxStyle.YesNo, "Benutzerdatenbank") = MsgBoxResult.Yes Then
        UpdateAccounts()
      End If
    End If
  End Sub

  Private Sub MenuItemExtrasAdmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExtrasAdmin.Click
    Dim f As FormLoginAdmin
    Dim a As FormAdmin

    f = New FormLoginAdmin
    If f.ShowDialog = DialogResult.OK Then
      a = New FormAdmin
      a.ShowDialog()
      ClearObject(a)
      CheckConfig()
    End If
    ClearObject(f)

  End Sub

  Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
    SetInputPanel(InputPanel, True)
  End Sub

  Private Sub txtName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyUp
    If e.KeyCode = Keys.Enter Then txtPasswort.Focus()
  End Sub

  Private Sub txtName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.LostFocus
    SetInputPanel(InputPanel, False)
  End Sub

  Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
    SetButtons()
  End Sub

  Private Sub txtPasswort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPasswort.GotFocus
    SetInputPanel(InputPanel, True)
  End Sub

  Private Sub txtPasswort_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPasswort.KeyUp
    If e.KeyCode = Keys.Enter Then
      btnAnmelden.Focus()
      btnAnmelden_Click(btnAnmelden, New System.EventArgs)
    End If
  End Sub

  Private Sub txtPasswort_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPasswort.LostFocus
    SetInputPanel(InputPanel, False)
  End Sub

  Private Sub txtPasswort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPasswort.TextChanged
    SetButtons()
  End Sub
#End Region

End Class
