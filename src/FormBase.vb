''' <summary>
''' Keeps ModuleMain.ActiveForm pointing at the most recently loaded form. On load it saves the
''' previous active form and takes its place; on dispose it restores the saved form. After either
''' step, and whenever it gains focus, it focuses whatever ModuleMain.ActiveForm holds.
''' </summary>
Public Class FormBase

	''' <summary>
	''' The form that was active before this one loaded; it is restored on dispose, so nested forms
	''' unwind like a stack.
	''' </summary>
	Private frmActiveBackup As Form = Nothing
	Public Sub New()
		MyBase.New()

		'This call is required by the Win Form Designer.
		InitializeComponent()

	End Sub

	Private Sub SetActive()
		If Not IsNothing(ModuleMain.ActiveForm) Then
			ModuleMain.ActiveForm.Focus()
		End If
	End Sub
	Private Sub FormBase_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		TraceMemory(Me.GetType.ToString & ".OnDispose")
		ModuleMain.ActiveForm = frmActiveBackup
		SetActive()
	End Sub
	''' <summary>
	''' Focus is passed on to ModuleMain.ActiveForm, which may be another form rather than this one.
	''' </summary>
	Private Sub FormBase_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
		SetActive()
	End Sub
	Private Sub FormBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		TraceMemory(Me.GetType.ToString & ".OnLoad")
		frmActiveBackup = ModuleMain.ActiveForm
		ModuleMain.ActiveForm = Me
		SetActive()
	End Sub

End Class
