''' <summary>
''' Startbildschirm
''' </summary>
Public Class FormStartUp
    Inherits FormBase

    ''' <summary>
    ''' Stays False until CloseForm, so every other attempt to close the form is cancelled.
    ''' </summary>
    Private booClosing As Boolean = False

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New(ByVal Text As String)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierung durchführen
        Init(Text)
    End Sub

    ''' <summary>
    ''' Initialisieren des Formulars
    ''' </summary>
    Private Sub Init(ByVal Text As String)
        'Text
        Me.lblText.Text = Text
    End Sub

    ''' <summary>
    ''' Start-Text
    ''' </summary>
    Public Property StartUpText() As String
        Get
            Return Me.lblText.Text
        End Get
        Set(ByVal Value As String)
            Me.lblText.Text = Value
            ' DoEvents repaints the new text while startup work keeps the UI thread busy.
            Application.DoEvents()
        End Set
    End Property

    ''' <summary>
    ''' Schließen des Formulars
    ''' </summary>
    Public Sub CloseForm()
        ' The flag must be set before Close, or the Closing handler cancels it.
        booClosing = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Schließen des Formulars
    ''' </summary>
    Private Sub FormStartUp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = Not (booClosing)
    End Sub

End Class
