Imports System.Data.SqlServerCe
Imports Dorverex.Dakapo.Mobil.WebServiceDakapo

''' <summary>
''' Testen der Verbingung zum Webservice
''' </summary>
Public Class FormWebservice
    Inherits FormBase

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierung durchführen
        Init()
    End Sub

    ''' <summary>
    ''' Initialisieren des Formulars
    ''' </summary>
    Private Sub Init()
        'Setzen der Attribute des Formulars
        Me.Text = "Dakapo! Mobil" 'Titel

        'Testresultat
        Me.lblTestResult.Text = "Ungetestet"
        Me.lblTestResult.ForeColor = System.Drawing.Color.Gray

        'URL
        Me.lblURL.Text = PathWebservice
    End Sub

    ''' <summary>
    ''' Testen der Verbindung zum Webservice
    ''' </summary>
    Private Sub TestConnection()
        Dim service As WebServiceDakapo.Dakapo

        'Webservice instanzieren
        service = New WebServiceDakapo.Dakapo()
        'Timeout einstellen
        service.Timeout = 30000 '30 Sekunden

        'Aktivieren/Deaktivieren von Steuerelementen
        Me.btnTest.Enabled = False
        'Testresultat
        Me.lblTestResult.Text = "Test läuft..."
        ' Text and colour are set before DoEvents below so the running state is painted before the
        ' blocking call. The button is disabled first so a click handled there cannot start a
        ' second test.
        Me.lblTestResult.ForeColor = System.Drawing.Color.Black

        'Refresh
        Application.DoEvents()

        ' The call runs on the UI thread and can block for up to the 30-second timeout, so the
        ' screen does not respond while it waits.
        Try
            'URL einstellen
            service.Url = PathWebservice
            service.Transfer("Test, " & Version)

            'Testresultat
            Me.lblTestResult.Text = "Erfolgreich"
            Me.lblTestResult.ForeColor = System.Drawing.Color.Green

        Catch ex As Exception
            'Testresultat
            Me.lblTestResult.Text = "Fehlgeschlagen"
            ' Timeout, network and server errors all end here and look the same; the cause is not
            ' kept.
            Me.lblTestResult.ForeColor = System.Drawing.Color.Red
        End Try

        'Aktivieren/Deaktivieren von Steuerelementen
        Me.btnTest.Enabled = True

        'Refresh
        Application.DoEvents()
    End Sub

    '#### EVENTS ####

    ''' <summary>
    ''' Testen der Verbindung zum Webservice
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        TestConnection()
    End Sub

End Class
