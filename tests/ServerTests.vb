<TestFixture>
Public Class ServerTests

    <Test>
    Public Sub AccountsUpdateLetsADownloadedUserLogIn()
        Using objServer As New DakapoServerProcess
            Program.Clean()
            PathWebservice = DakapoServerProcess.Url
            Dim strUser As String = Nothing
            Dim intAccounts As Integer
            Ui.Answer(DialogResult.Yes)
            Ui.OnForm(Of FormMain)(Sub(f)
                                       strUser = f.lblUser.Text
                                       intAccounts = Program.Scalar("SELECT COUNT(*) FROM TE_Accounts")
                                       f.mnuProgramQuit.PerformClick()
                                   End Sub)
            Program.Start(Sub(f)
                              f.MenuItemExtrasUpdate.PerformClick()
                              f.txtName.Text = "ANNA"
                              f.txtPasswort.Text = "falsch"
                              f.btnAnmelden.PerformClick()
                              Assert.That(f.txtPasswort.Text, [Is].Empty)
                              f.txtPasswort.Text = "libelle"
                              f.btnAnmelden.PerformClick()
                          End Sub)
            Assert.That(strUser, [Is].EqualTo("Anna Berger"))
            Assert.That(intAccounts, [Is].EqualTo(3))
            Assert.That(Ui.Messages, Has.Exactly(1).Contains("konnte nicht angemeldet werden"))
        End Using
    End Sub

    <Test>
    Public Sub ConnectionTestsTellWhetherTheServerAnswers()
        Dim frmAdmin As New FormAdmin
        Dim frmWebservice As FormWebservice
        frmAdmin.Show()
        frmAdmin.TabControlAdmin.SelectedTab = frmAdmin.TabPagePath
        frmAdmin.txtWebservice.Text = DakapoServerProcess.Url
        PathWebservice = DakapoServerProcess.Url
        Using objServer As New DakapoServerProcess
            frmAdmin.btnPathWebserviceTest.PerformClick()
            Assert.That(frmAdmin.lblWebserviceTestResult.Text, [Is].EqualTo("Erfolgreich"))
            frmWebservice = New FormWebservice
            frmWebservice.Show()
            frmWebservice.btnTest.PerformClick()
            Assert.That(frmWebservice.lblTestResult.Text, [Is].EqualTo("Erfolgreich"))
        End Using
        frmAdmin.btnPathWebserviceTest.PerformClick()
        Assert.That(frmAdmin.lblWebserviceTestResult.Text, [Is].EqualTo("Fehlgeschlagen"))
        frmWebservice.btnTest.PerformClick()
        Assert.That(frmWebservice.lblTestResult.Text, [Is].EqualTo("Fehlgeschlagen"))
        frmWebservice.Dispose()
        frmAdmin.Dispose()
    End Sub

    <Test>
    Public Sub WebserviceTestFailsWithoutAnAddress()
        Program.Clean()
        Dim strResult As String = Nothing
        Ui.OnForm(Of FormLoginAdmin)(Sub(f)
                                         f.txtPasswort.Text = cnstAdminPasswort
                                         f.btnOK.PerformClick()
                                     End Sub)
        Ui.OnForm(Of FormAdmin)(Sub(f)
                                    f.mnuExtrasWebservice.PerformClick()
                                    f.Close()
                                End Sub)
        Ui.OnForm(Of FormWebservice)(Sub(f)
                                         f.btnTest.PerformClick()
                                         strResult = f.lblTestResult.Text
                                         f.Close()
                                     End Sub)
        Program.Start(Sub(f)
                          f.MenuItemExtrasAdmin.PerformClick()
                          f.btnAbbrechen.PerformClick()
                      End Sub)
        Assert.That(strResult, [Is].EqualTo("Fehlgeschlagen"))
    End Sub

    <Test>
    Public Sub ProjectsAndGroupsAreLoadedIntoTheMainScreen()
        Using objServer As New DakapoServerProcess
            Program.Fresh()
            PathWebservice = DakapoServerProcess.Url
            Program.Login(2, "bernd", "amsel")
            Dim arrSites As New List(Of String)
            Dim booEnabled As Boolean = True
            Ui.OnForm(Of FormSelect)(Sub(f) Program.Choose(f, "102"))
            Ui.OnForm(Of FormSelect)(Sub(f) Program.Choose(f, "Libellen"))
            Ui.OnForm(Of FormSelect)(Sub(f) Program.Choose(f, "Libellen"))
            Ui.OnForm(Of FormSelect)(Sub(f) Program.Choose(f, "102"))
            Program.Execute("INSERT INTO TE_Fundorte (ID, ProjektNr, Text) VALUES (2001, 102, 'Alter Name')")
            Program.ShowMain(Sub(f)
                                 f.mnuExtrasLadeProjekte.PerformClick()
                                 Program.Choose(f.cmbProjekt, "102, Heidemoor")
                                 For Each objItem As Object In f.cmbFundort.Items
                                     arrSites.Add(objItem.ToString)
                                 Next
                                 f.mnuExtrasLadeGruppen.PerformClick()
                                 f.mnuExtrasLadeGruppen.PerformClick()
                                 Program.Choose(f.cmbGruppe, "Libellen")
                                 Program.Choose(f.cmbFundort, "Moorsee")
                                 f.mnuExtrasLadeProjekte.PerformClick()
                                 booEnabled = f.cmbGruppe.Enabled Or f.cmbFundort.Enabled Or f.btnCollect.Enabled
                             End Sub)
            Assert.That(arrSites, [Is].EqualTo({"[Bitte Fundort auswählen]", "[Vorläufiger Fundort]", "Birkenbruch", "Moorsee"}))
            Assert.That(booEnabled, [Is].False)
            Assert.That(Ui.Messages, [Is].Empty)
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Projekte"), [Is].EqualTo(1))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Gruppen"), [Is].EqualTo(1))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Arten"), [Is].EqualTo(4))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_SE WHERE Gruppe='Libellen'"), [Is].EqualTo(2))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Stadium_Verhalten"), [Is].EqualTo(4))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Synonyme"), [Is].EqualTo(3))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Synonymtypen"), [Is].EqualTo(2))
        End Using
    End Sub

    <Test>
    Public Sub SendingUploadsEachSheetAndRemovesItLocally()
        Using objServer As New DakapoServerProcess
            Assert.That(RecordAndSend(DakapoServerProcess.Url), [Is].False)
            Assert.That(objServer.Uploads, Does.Contain("Fundort=""Altarm""").And.Contain("ArtID=""501""").And.Contain("Login=""anna"""))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Kartierboegen"), [Is].EqualTo(0))
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen"), [Is].EqualTo(0))
            Assert.That(Directory.GetFiles(PathBackup, "Kartierbogen_*.xml"), [Is].Empty)
            Assert.That(Directory.GetFiles(PathBackup, "Beobachtung_*.xml"), [Is].Empty)
        End Using
    End Sub

    <Test>
    Public Sub SendingToAMalformedAddressKeepsTheSheets()
        RecordAndSend(DakapoServerProcess.Url.Replace("http://", ""))
        Assert.That(Ui.Messages, [Is].EqualTo({"Fehler bei Übermittlung!"}))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen"), [Is].EqualTo(1))
        Assert.That(File.Exists(PathBackup & "Kartierbogen_1.xml") And File.Exists(PathBackup & "Beobachtung_1.xml"))
    End Sub

    <Test>
    Public Sub RequestsFailWithoutServerOrWithARefusedPassword()
        Program.Fresh()
        PathWebservice = DakapoServerProcess.Url
        Program.Login(1, "anna", "geändert")
        Program.ShowMain(Sub(f) f.mnuExtrasLadeProjekte.PerformClick())
        Using objServer As New DakapoServerProcess
            Program.ShowMain(Sub(f) f.mnuExtrasLadeProjekte.PerformClick())
        End Using
        Assert.That(Ui.Messages, [Is].EqualTo({"Fehler bei Übermittlung!", "Anfrage fehlgeschlagen!"}))
    End Sub

    ''' <summary>Anna records one sheet at Altarm, with its backup file, and sends it to the address; tells whether Daten senden is still offered then.</summary>
    Private Function RecordAndSend(ByVal Address As String) As Boolean
        Dim booOffered As Boolean
        Program.Fresh()
        PathWebservice = Address
        Program.MasterData()
        Program.Login(1, "anna", "libelle")
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "Aeshna cyanea", "Imago", "Flug", "3")
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                             Assert.That(Directory.GetFiles(PathBackup, "Kartierbogen_*.xml"), Has.Length.EqualTo(1))
                             f.mnuExtrasSendeDaten.PerformClick()
                             booOffered = f.mnuExtrasSendeDaten.Enabled
                         End Sub)
        Return booOffered
    End Function

End Class
