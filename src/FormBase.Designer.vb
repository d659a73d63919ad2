Partial Class FormBase
	Inherits System.Windows.Forms.Form

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub
#Region " Windows Form Designer generated code "

	'NOTE: The following procedure is required by the Win Form Designer
	'It can be modified using the Win Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		'
		'FormBase
		'
		Me.Text = "FormBase"

	End Sub

#End Region

End Class
