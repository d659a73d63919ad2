' Dialog that shows a position and headline above an editable comment, reports OK or Cancel
' through DialogResult and exposes the edited text through Comment.
Option Strict On
Option Explicit On 
Partial Public Class FormComment
    Inherits FormBase

    ''' <summary>
    ''' Headline and text default to empty, so only the position must be supplied for a blank
    ''' comment.
    ''' </summary>
    Public Sub New(ByVal strPosition As String, Optional ByVal strHeadline As String = "", Optional ByVal strText As String = "")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(strPosition, strHeadline, strText)
    End Sub

    ''' <summary>
    ''' Runs after InitializeComponent because it fills controls created there.
    ''' </summary>
    Private Sub Init(ByVal strPosition As String, ByVal strHeadline As String, ByVal strText As String)
        Me.Text = "Dakapo! Mobil"
        Me.TextBox.Text = strText
        Me.lblPosition.Text = strPosition
        Me.lblHeadline.Text = strHeadline
    End Sub

    Public Property Comment() As String
        Get
            Return Me.TextBox.Text
        End Get
        Set(ByVal Value As String)
            Me.TextBox.Text = Value
        End Set
    End Property

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' DialogResult is set before Close so the caller can tell which button ended the dialog.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.GotFocus
        ' The input panel is turned on only while the comment box has focus; LostFocus turns it
        ' off again.
        ModuleMain.SetInputPanel(Me.InputPanel, True)

    End Sub


    Private Sub TextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox.LostFocus
        ModuleMain.SetInputPanel(Me.InputPanel, False)
    End Sub


End Class
