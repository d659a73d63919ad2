Partial Public Class FormComment

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TextBox As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lblHeadline As System.Windows.Forms.Label
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form. 
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextBox = New System.Windows.Forms.TextBox
        Me.lblPosition = New System.Windows.Forms.Label
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.lblHeadline = New System.Windows.Forms.Label
        '
        'TextBox
        '
        Me.TextBox.Location = New System.Drawing.Point(8, 56)
        Me.TextBox.Multiline = True
        Me.TextBox.Size = New System.Drawing.Size(224, 168)
        Me.TextBox.Text = ""
        '
        'lblPosition
        '
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Location = New System.Drawing.Point(8, 8)
        Me.lblPosition.Size = New System.Drawing.Size(224, 16)
        Me.lblPosition.Text = "[Position]"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(8, 232)
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(136, 232)
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.Text = "OK"
        '
        'lblHeadline
        '
        Me.lblHeadline.Location = New System.Drawing.Point(8, 32)
        Me.lblHeadline.Size = New System.Drawing.Size(224, 16)
        Me.lblHeadline.Text = "[Headline]"
        '
        'FormComment
        '
        Me.ClientSize = New System.Drawing.Size(238, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblHeadline)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.TextBox)
        Me.Menu = Me.MainMenu
        Me.Text = "FormComment"

    End Sub

End Class
