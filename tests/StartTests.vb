Imports System.Data.SqlServerCe

<TestFixture>
Public Class StartTests

    <Test>
    Public Sub FirstStartCreatesTheDatabaseAndTheNextOpensIt()
        Program.Clean()
        Program.Start()
        Assert.That(File.Exists(Program.Folder & "AppSettings.xml"))
        Using objConnection As New SqlCeConnection("data source=" & Program.Folder & "Dakapo.sdf")
            objConnection.Open()
            Dim objCommand As New SqlCeCommand("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name LIKE 'TE_%'", objConnection)
            Assert.That(objCommand.ExecuteScalar(), [Is].EqualTo(11))
            objCommand = New SqlCeCommand("INSERT INTO TE_Accounts (ID, Login, Passwort, VollerName, Buero) VALUES (7, 'anna', 'pw', 'Anna B', 'Nord')", objConnection)
            objCommand.ExecuteNonQuery()
        End Using

        Dim strWarning As String = Nothing
        Program.Start(Sub(f)
                          strWarning = f.lblWarning.Text
                          f.btnAbbrechen.PerformClick()
                      End Sub)
        Assert.That(strWarning, Does.Not.Contain("Benutzerdatenbank leer"))
        Assert.That(strWarning, Does.Contain("Webservice nicht spezifiziert"))
    End Sub

    <Test>
    Public Sub AdministrationOpensOnlyWithTheAdminPassword()
        Program.Clean()
        Dim booAdmin As Boolean = False
        Ui.OnForm(Of FormLoginAdmin)(Sub(f)
                                         f.txtPasswort.Text = "falsch"
                                         f.btnOK.PerformClick()
                                         Assert.That(f.Visible)
                                         f.txtPasswort.Text = cnstAdminPasswort
                                         f.btnOK.PerformClick()
                                     End Sub)
        Ui.OnForm(Of FormAdmin)(Sub(f)
                                    booAdmin = True
                                    f.Close()
                                End Sub)
        Program.Start(Sub(f)
                          f.MenuItemExtrasAdmin.PerformClick()
                          f.btnAbbrechen.PerformClick()
                      End Sub)
        Assert.That(Ui.Messages, Has.Exactly(1).Contains("Passwort ist falsch"))
        Assert.That(booAdmin)
    End Sub

End Class
