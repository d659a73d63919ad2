Partial Class FormSelectDirectory
    Inherits FormBase

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tvSelect As System.Windows.Forms.TreeView
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents ImageList As System.Windows.Forms.ImageList

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents lblCreate As System.Windows.Forms.Label
    Friend WithEvents txtCreate As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormSelectDirectory))
        Me.tvSelect = New System.Windows.Forms.TreeView
        Me.ImageList = New System.Windows.Forms.ImageList
        Me.lblCaption = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.btnCreate = New System.Windows.Forms.Button
        Me.lblCreate = New System.Windows.Forms.Label
        Me.txtCreate = New System.Windows.Forms.TextBox
        '
        'tvSelect
        '
        Me.tvSelect.ImageList = Me.ImageList
        Me.tvSelect.Location = New System.Drawing.Point(16, 80)
        Me.tvSelect.ShowRootLines = False
        Me.tvSelect.Size = New System.Drawing.Size(208, 144)
        '
        'ImageList
        '
        Me.ImageList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lblCaption
        '
        Me.lblCaption.Location = New System.Drawing.Point(16, 64)
        Me.lblCaption.Size = New System.Drawing.Size(208, 16)
        Me.lblCaption.Text = "Verzeichnis auswählen:"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(128, 232)
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(16, 232)
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnCreate
        '
        Me.btnCreate.Enabled = False
        Me.btnCreate.Location = New System.Drawing.Point(144, 32)
        Me.btnCreate.Size = New System.Drawing.Size(80, 24)
        Me.btnCreate.Text = "Anlegen"
        '
        'lblCreate
        '
        Me.lblCreate.Location = New System.Drawing.Point(16, 16)
        Me.lblCreate.Size = New System.Drawing.Size(208, 16)
        Me.lblCreate.Text = "Neuen Ordner anlegen:"
        '
        'txtCreate
        '
        Me.txtCreate.Location = New System.Drawing.Point(16, 32)
        Me.txtCreate.Size = New System.Drawing.Size(120, 20)
        Me.txtCreate.Text = ""
        '
        'FormSelectDirectory
        '
        Me.ClientSize = New System.Drawing.Size(238, 287)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.lblCreate)
        Me.Controls.Add(Me.txtCreate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.tvSelect)
        Me.Menu = Me.MainMenu
        Me.Text = "FormSelectDirectory"

    End Sub

    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
