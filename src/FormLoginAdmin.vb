Option Strict On
Option Explicit On
Partial Public Class FormLoginAdmin
    Inherits FormBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Dakapo! Mobil"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only the administrator password opens the administration; a wrong entry stays on screen.
        If txtPasswort.Text.Equals(cnstAdminPasswort) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MsgBox("Das Passwort ist falsch.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Administration...")
            txtPasswort.Text = ""
        End If
    End Sub

    Private Sub txtPasswort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPasswort.GotFocus
        ModuleMain.SetInputPanel(Me.InputPanel, True)
    End Sub

    Private Sub txtPasswort_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPasswort.KeyUp
        If e.KeyCode = Keys.Enter Then btnOK_Click(btnOK, New System.EventArgs)
    End Sub

    Private Sub txtPasswort_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPasswort.LostFocus
        ModuleMain.SetInputPanel(Me.InputPanel, False)
    End Sub

End Class
