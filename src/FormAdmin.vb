' Admin form for the backup directory, the web service URL and the trace settings. Init fills the
' controls from the shared values PathBackup, PathWebservice and ModuleTrace, and the handlers
' write changes back to them. Clearing and recovering data are handed to a FormDatabase, which is
' shown and then told to process its issue. During a recovery the form's controls are switched off
' and then restored. The test button calls the web service at the stored URL, and ConfigSave runs
' when the form closes.
Imports System.IO

Public Class FormAdmin
	Inherits FormBase

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		InitializeComponent()
		' Init must run after InitializeComponent so the controls exist. Setting the combo indices
		' there can raise their SelectedIndexChanged handlers, which write the same values back to
		' ModuleTrace.
		Call Init()
	End Sub

#End Region

	''' <summary>
	''' Holds only the controls that FormDisable switched off, so FormEnable leaves controls that
	''' were already disabled as they were.
	''' </summary>
	Private arrEnableControls As ArrayList = Nothing

#Region " Designersupport "

	Private Sub btnBackupSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackupSelect.Click
		Call PathBackupSelect()
	End Sub

	Private Sub btnPathWebserviceTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPathWebserviceTest.Click
		Call PathWebserviceTest()
	End Sub

	Private Sub txtWebservice_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWebservice.GotFocus
		SetInputPanel(Me.InputPanel, True)

	End Sub

	Private Sub txtWebservice_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWebservice.LostFocus
		SetInputPanel(Me.InputPanel, False)

		' The URL is stored only when the box loses focus, and PathWebserviceTest reads that
		' stored value.
		PathWebservice = txtWebservice.Text

	End Sub

	Private Sub txtWebservice_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtWebservice.KeyUp
		If (e.KeyCode = Keys.Enter) Then
			' Moving focus to the test button makes the text box lose focus, which stores the
			' typed URL before a test is started.
			btnPathWebserviceTest.Focus()
		End If
	End Sub

	Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
		Call DataClear()
	End Sub

	Private Sub btnRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecover.Click
		Call DataRecover()
	End Sub

	Private Sub FormAdmin_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		ConfigSave()
	End Sub

	Private Sub mnuExtrasWebservice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExtrasWebservice.Click
		Dim frmWebservice As FormWebservice

		frmWebservice = New FormWebservice

		frmWebservice.ShowDialog()

		frmWebservice.Dispose()

		frmWebservice = Nothing
	End Sub

#End Region

#Region " Methoden "

	Private Sub cmbDebugType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDebugType.SelectedIndexChanged
		' The selected index is stored as the trace type unchanged, and Init maps it back the same
		' way, so the order of the list items must match ModuleTrace's values.
		ModuleTrace.Type = cmbDebugType.SelectedIndex
	End Sub

	Private Sub cmbDebugLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDebugLevel.SelectedIndexChanged
		ModuleTrace.Level = cmbDebugLevel.SelectedIndex
	End Sub

	Private Sub DataClear()
		Dim frmDatabase As FormDatabase

		' Only a Yes answer clears the data; any other answer leaves it untouched.
		If MsgBox("Alle Stammdaten aus dem Pocket-PC entfernen." & vbNewLine & "Sind sie sicher?", MsgBoxStyle.YesNo, _
		 "Stammdaten löschen...") = MsgBoxResult.Yes Then
			frmDatabase = New FormDatabase(FormDatabase.enumDatabaseIssue.DataClear)
			frmDatabase.Show()

			' ProcessIssue runs after Show, so the database form is visible while the work runs.
			frmDatabase.ProcessIssue()

			frmDatabase.Dispose()
		End If
	End Sub

	Private Sub DataRecover()
		Dim frmDatabase As FormDatabase

		' Disabling first keeps the user from starting another action while ProcessIssue runs;
		' FormEnable afterwards turns the same controls back on.
		Call FormDisable()

		frmDatabase = New FormDatabase(FormDatabase.enumDatabaseIssue.DataRecover)
		frmDatabase.Show()

		frmDatabase.ProcessIssue()


		' => Aufräumen
		ClearObject(frmDatabase)

		Call FormEnable()
	End Sub

	Private Sub FormDisable()
		arrEnableControls = New ArrayList

		' Only the form's direct child controls are visited.
		For Each ctl As Control In Me.Controls
			If ctl.Enabled Then
				arrEnableControls.Add(ctl)

				ctl.Enabled = False
			End If
		Next

		' => Fenster und Meldungen neu aufbauen
		Application.DoEvents()
	End Sub

	Private Sub FormEnable()

		If Not IsNothing(arrEnableControls) Then
			For Each ctl As Control In arrEnableControls
				ctl.Enabled = True
			Next
		End If

		ClearObject(arrEnableControls)

		' => Fenster und Meldungen neu aufbauen
		Application.DoEvents()
	End Sub

	Private Sub Init()
		Me.Text = "Dakapo! Mobil"

		Me.txtBackup.Text = PathBackup
		Me.txtWebservice.Text = PathWebservice

		Me.lblWebserviceTestResult.Text = "- Ungetestet -"

		Me.cmbDebugLevel.SelectedIndex = ModuleTrace.Level
		Me.cmbDebugType.SelectedIndex = ModuleTrace.Type
	End Sub

	Private Sub PathBackupSelect()
		Dim frmFormSelectDirectory As FormSelectDirectory

		frmFormSelectDirectory = New FormSelectDirectory
		frmFormSelectDirectory.InitialPath = PathBackup

		If frmFormSelectDirectory.ShowDialog() = DialogResult.OK Then
			' GetDirectoryName keeps the parent of the selected path; for example,
			' "\Data\Backup\x" becomes "\Data\Backup".
			PathBackup = Path.GetDirectoryName(frmFormSelectDirectory.SelectedPath)
			Me.txtBackup.Text = PathBackup
		End If

		frmFormSelectDirectory.Dispose()
		frmFormSelectDirectory = Nothing
	End Sub

	Private Sub PathWebserviceTest()
		Dim wb As WebServiceDakapo.Dakapo = Nothing

		btnPathWebserviceTest.Enabled = False
		Me.lblWebserviceTestResult.Text = "Test läuft..."
		Me.lblWebserviceTestResult.ForeColor = Drawing.Color.Black
		Application.DoEvents()

		Try
			wb = New WebServiceDakapo.Dakapo
			wb.Url = PathWebservice
			' Timeout is in milliseconds, so the test waits up to 30 seconds.
			wb.Timeout = 30000

			' Success only means this call returned without an exception. Any exception, whether
			' from the URL, the network or the service, shows "Fehlgeschlagen".
			wb.Transfer("Test, " & Version)

			Me.lblWebserviceTestResult.Text = "Erfolgreich"
			Me.lblWebserviceTestResult.ForeColor = Drawing.Color.Green

		Catch ex As Exception
			Me.lblWebserviceTestResult.Text = "Fehlgeschlagen"
			Me.lblWebserviceTestResult.ForeColor = Drawing.Color.Red

		Finally
			wb = Nothing

			' Re-enabled in Finally so the button comes back on both outcomes.
			btnPathWebserviceTest.Enabled = True
			Application.DoEvents()
		End Try
	End Sub

#End Region

End Class
