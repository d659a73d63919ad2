<TestFixture>
Public Class FieldWorkTests

    <SetUp>
    Public Sub Prepare()
        Program.Fresh()
        Program.MasterData()
        Program.Login(1, "anna", "libelle")
    End Sub

    <Test>
    Public Sub DateAndCountInputIsCleaned()
        Assert.That(CheckDate("5."), [Is].EqualTo("05-"))
        Assert.That(CheckDate("05/3/"), [Is].EqualTo("05-03-"))
        Assert.That(CheckDate("1a.12.2026"), [Is].EqualTo("1-12-2026"))
        Assert.That(CheckDate("31.13.2026"), [Is].EqualTo("31-" & Format(Today, "MM") & "-2026"))
        Assert.That(CheckDate("01.02.20261"), [Is].EqualTo("01-02-2026"))
        Assert.That(CheckNumber("-12,5x"), [Is].EqualTo("125"))
    End Sub

    <Test>
    Public Sub MainScreenEnablesRecordingAndWarnsOfAReusedProvisionalSite()
        Program.Execute("INSERT INTO TE_Beobachtungen (Mitarbeiter, ProjektNr, Vorlaeufiger_Fundort, Kartierbogen, ArtID) VALUES (1, 101, 'Teich', 1, 501)")
        Dim strBeschreibung As String = Nothing
        Ui.OnForm(Of FormComment)(Sub(f)
                                      f.TextBox.Text = "Am Waldrand"
                                      f.btnOK.PerformClick()
                                  End Sub)
        Ui.Answer(DialogResult.OK, DialogResult.Cancel)
        Program.ShowMain(Sub(f)
                             Program.Choose(f.cmbProjekt, "101, Auenwald Nord")
                             Assert.That(f.cmbFundort.Enabled, [Is].False)
                             Program.Choose(f.cmbGruppe, "Libellen")
                             Program.Choose(f.cmbFundort, "[Vorläufiger Fundort]")
                             f.txtDatum.Text = "1.3."
                             Assert.That(f.txtDatum.Text, [Is].EqualTo("1-3-"))
                             Assert.That(f.txtDatum.Enabled, [Is].False)
                             f.txtVorFundort.Text = "teich"
                             f.txtDatum.Text = "01.03.2026"
                             Assert.That(f.txtDatum.Text, [Is].EqualTo("01-03-2026"))
                             Assert.That(f.btnCollect.Enabled And f.btnChange.Enabled)
                             f.btnVorBeschreibung.PerformClick()
                             strBeschreibung = GetType(FormMain).GetField("strVorBeschreibung", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                             f.btnCollect.PerformClick()
                         End Sub)
        Assert.That(strBeschreibung, [Is].EqualTo("Am Waldrand"))
        Assert.That(Ui.Messages, [Is].EqualTo({"Diesen vorläufigen Fundort haben sie bereits vergeben!", "Diesen vorläufigen Fundort haben sie bereits vergeben!"}))
    End Sub

    <Test>
    Public Sub RecordingStoresObservationsOnSheetsWithBackups()
        Dim arrSheets As New List(Of String)
        Dim arrSynonyms As New List(Of String)
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "aeshna CYANEA", "Imago", "Flug", "3")
                                      f.MenuItemSynonymliste.PerformClick()
                                      f.btnNeuArt.PerformClick()
                                      Program.EnterSpecies(f, "Aeshna cyanea", "Imago", "Flug", "1")
                                      f.btnNeuArt.PerformClick()
                                      f.txtName.Text = "Nix"
                                      Program.PressEnter(f, "txtName_KeyDown")
                                      f.txtName.Text = "An"
                                      f.btnNameLookup.PerformClick()
                                      Program.Choose(f.cmbStadium, "Imago")
                                      Program.Choose(f.cmbVerhalten, "Eiablage")
                                      f.txtAnzahl.Text = "2"
                                      f.mnuExtrasOther.PerformClick()
                                      f.txtSonstiges.Text = "am Ufer"
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
        Ui.OnForm(Of FormSelect)(Sub(f) Program.Choose(f, "Anax imperator"))
        Ui.OnForm(Of FormSynonymList)(Sub(f)
                                          For Each objItem As ListViewItem In f.lvSynonym.Items
                                              arrSynonyms.Add(objItem.SubItems(1).Text)
                                          Next
                                          f.btnClose.PerformClick()
                                      End Sub)
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      For Each objItem As Object In f.cmbKartierbogen.Items
                                          arrSheets.Add(objItem.ToString)
                                      Next
                                      Program.Choose(f.cmbKartierbogen, "Kartierbogen 1")
                                      f.mnuExtrasComment.PerformClick()
                                      Program.Choose(f.cmbKartierbogen, "[Neuer Kartierbogen]")
                                      f.mnuExtrasSaveEmpty.PerformClick()
                                  End Sub)
        Ui.OnForm(Of FormComment)(Sub(f)
                                      f.TextBox.Text = "sonnig"
                                      f.btnOK.PerformClick()
                                  End Sub)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                             f.btnCollect.PerformClick()
                         End Sub)
        Assert.That(Ui.Messages, [Is].EqualTo({"Dieser Eintrag ist bereits vorhanden.", "Der gesuchte Name wurde nicht gefunden!"}))
        Assert.That(arrSynonyms, [Is].EqualTo({"Southern Hawker"}))
        Assert.That(arrSheets, [Is].EqualTo({"[Neuer Kartierbogen]", "Kartierbogen 1"}))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen WHERE Kartierbogen=1"), [Is].EqualTo(2))
        Assert.That(Program.Scalar("SELECT Sonstiges FROM TE_Beobachtungen WHERE ArtID=502"), [Is].EqualTo("am Ufer"))
        Assert.That(Program.Scalar("SELECT Bemerkung FROM TE_Kartierboegen WHERE Nr=1"), [Is].EqualTo("sonnig"))
        Assert.That(Program.Scalar("SELECT Nr FROM TE_Kartierboegen WHERE ID=2"), [Is].EqualTo(2))
        Assert.That(File.ReadAllText(PathBackup & "Beobachtung_2.xml"), Does.Contain("ArtID=""502"""))
        Assert.That(File.ReadAllText(PathBackup & "Kartierbogen_1.xml"), Does.Contain("Bemerkung=""sonnig"""))
        Assert.That(File.Exists(PathBackup & "Kartierbogen_2.xml"))
    End Sub

    <Test, Timeout(60000)>
    Public Sub ABackupWrittenOnTheSecondTryIsWrittenOnce()
        Dim strMoved As String = PathBackup.TrimEnd(Path.DirectorySeparatorChar) & ".weg"
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "Aeshna cyanea", "Imago", "Flug", "7")
                                      Directory.Move(PathBackup, strMoved)
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
        Ui.BeforeAnswer = Sub() Directory.Move(strMoved, PathBackup)
        Ui.Answer(DialogResult.Yes)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                         End Sub)
        Assert.That(Ui.Messages, Has.Exactly(1).StartsWith("Fehler beim Schreiben der Datei"))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen WHERE Anzahl=7"), [Is].EqualTo(1))
        Assert.That(File.Exists(PathBackup & "Kartierbogen_1.xml") And File.Exists(PathBackup & "Beobachtung_1.xml"))
    End Sub

    <Test>
    Public Sub AFailedInsertKeepsTheSpeciesAndWritesNoBackup()
        Program.Execute("CREATE TRIGGER Voll BEFORE INSERT ON TE_Beobachtungen BEGIN SELECT RAISE(ABORT, 'voll'); END")
        Dim strName As String = Nothing
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "Aeshna cyanea", "Imago", "Flug", "3")
                                      f.btnNeuArt.PerformClick()
                                      strName = f.txtName.Text
                                      f.btnAbbrechen.PerformClick()
                                  End Sub)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                         End Sub)
        Assert.That(Ui.Messages, Has.Exactly(1).StartsWith("Es ist ein Fehler"))
        Assert.That(strName, [Is].EqualTo("Aeshna cyanea"))
        Assert.That(Directory.GetFiles(PathBackup, "Beobachtung_*.xml"), [Is].Empty)
    End Sub

    <Test>
    Public Sub VorkartierungKeepsProvisionalSheetsApart()
        Program.Execute("INSERT INTO TE_Kartierboegen (Nr, Bemerkung, Datum, Fundort, Gruppe, Mitarbeiter, Projekt, Vorlaeufig) VALUES (4, '', '" & Format(Today, "dd-MM-yyyy") & "', 'kein', 'Libellen', 1, 101, 0)")
        Dim arrSheets As New List(Of String)
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      For Each objItem As Object In f.cmbKartierbogen.Items
                                          arrSheets.Add(objItem.ToString)
                                      Next
                                      f.mnuExtrasVorkartierung.PerformClick()
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "[Vorläufiger Fundort]")
                             f.txtVorFundort.Text = "Tümpel"
                             f.btnCollect.PerformClick()
                         End Sub)
        PreferredVorkartierung = False
        Assert.That(arrSheets, [Is].EqualTo({"[Neuer Kartierbogen]"}))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen WHERE ArtID=-1 AND Anzahl=-1 AND Vorlaeufiger_Fundort='Tümpel'"), [Is].EqualTo(1))
        Assert.That(Program.Scalar("SELECT Nr FROM TE_Kartierboegen WHERE Vorlaeufig=1"), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub ObservationsAreChangedAndDeleted()
        Program.OnCollectTwoSpecies()
        Ui.OnForm(Of FormChange)(Sub(f)
                                     Assert.That(f.DataGrid.VisibleRowCount, [Is].GreaterThanOrEqualTo(2))
                                     f.DataGrid.CurrentRowIndex = 0
                                     f.btnChange.PerformClick()
                                     f.btnChange.PerformClick()
                                     f.DataGrid.CurrentRowIndex = 1
                                     f.btnDelete.PerformClick()
                                     f.btnAbbrechen.PerformClick()
                                 End Sub)
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Assert.That(f.txtName.Text, [Is].EqualTo("Aeshna cyanea"))
                                      f.txtAnzahl.Text = "7"
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "Anax imperator", "Imago", "Flug", "7")
                                      f.btnNeuFundort.PerformClick()
                                      f.btnAbbrechen.PerformClick()
                                  End Sub)
        Ui.Answer(DialogResult.OK, DialogResult.Yes)
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                             f.btnChange.PerformClick()
                         End Sub)
        Assert.That(Ui.Messages, [Is].EqualTo({"Dieser Eintrag ist bereits vorhanden.", "Die gewählte Beobachtung wird endgültig gelöscht." & vbCrLf & "Sind sie sicher?"}))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen"), [Is].EqualTo(1))
        Assert.That(Program.Scalar("SELECT Anzahl FROM TE_Beobachtungen WHERE ArtID=501"), [Is].EqualTo(7))
        Assert.That(File.ReadAllText(PathBackup & "Beobachtung_1.xml"), Does.Contain("Anzahl=""7"""))
        Assert.That(File.Exists(PathBackup & "Beobachtung_2.xml"), [Is].False)
    End Sub

End Class
