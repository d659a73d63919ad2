Imports System.Text.RegularExpressions

<TestFixture>
Public Class AdminTests

    <Test>
    Public Sub BackupFolderIsChosenSavedAndFallsBackWhenGone()
        Program.Clean()
        Dim strPreselected As String = Nothing
        Ui.OnForm(Of FormAdmin)(Sub(f)
                                    f.TabControlAdmin.SelectedTab = f.TabPagePath
                                    f.btnBackupSelect.PerformClick()
                                    f.Close()
                                End Sub)
        Ui.OnForm(Of FormSelectDirectory)(Sub(f)
                                              strPreselected = f.tvSelect.SelectedNode.Text
                                              f.txtCreate.Text = "Neu"
                                              f.btnCreate.PerformClick()
                                              f.btnOK.PerformClick()
                                          End Sub)
        Dim frmAdmin As New FormAdmin
        frmAdmin.ShowDialog()
        Ui.Check()
        Dim strChosen As String = Program.Folder & "Backup/Neu/"
        Assert.That(strPreselected, [Is].EqualTo("Backup"))
        Assert.That(PathBackup, [Is].EqualTo(strChosen))
        Assert.That(File.ReadAllText(Program.Folder & cnstConfigFile), Does.Contain(strChosen))
        Directory.Delete(strChosen)
        ConfigLoad()
        Assert.That(PathBackup, [Is].EqualTo(Path.GetTempPath))
    End Sub

    <Test>
    Public Sub TracingWritesTheChosenLevelsToTheChosenFiles()
        Program.Clean()
        Ui.OnForm(Of FormAdmin)(Sub(f)
                                    f.TabControlAdmin.SelectedTab = f.TabPageDebug
                                    f.cmbDebugLevel.SelectedIndex = ModuleTrace.TraceLevel.LevelWarning
                                    f.cmbDebugType.SelectedIndex = ModuleTrace.TraceType.TypeDaily
                                    f.Close()
                                End Sub)
        Dim frmAdmin As New FormAdmin
        frmAdmin.ShowDialog()
        Ui.Check()
        ModuleTrace.Level = ModuleTrace.TraceLevel.LevelDisabled
        ConfigLoad()
        TraceInformation("AdminTests", "Information")
        TraceWarning("AdminTests", "Warnung")
        TraceError("AdminTests", New ApplicationException("Fehler"))
        Dim arrFiles() As String = Directory.GetFiles(Program.Folder & "Debug")
        Assert.That(arrFiles, Has.Length.EqualTo(1))
        Assert.That(Path.GetFileName(arrFiles(0)), Does.Match("^Trace \d{4}-\d\d-\d\d\.xel$"))
        Dim strTrace As String = File.ReadAllText(arrFiles(0))
        Assert.That(strTrace, Does.Contain("Warnung").And.Contain("Fehler").And.Not.Contain(">Information<"))

        File.WriteAllText(Program.Folder & cnstConfigFile, "<AppSettings><Category Name=""Path""><Setting Name=""TraceLevel"">LevelLaut</Setting><Setting Name=""TraceType"">TypeWeekly</Setting></Category></AppSettings>")
        ConfigLoad()
        Assert.That(ModuleTrace.Level, [Is].EqualTo(ModuleTrace.TraceLevel.LevelDisabled))
        Assert.That(ModuleTrace.Type, [Is].EqualTo(ModuleTrace.TraceType.TypeSingle))

        ModuleTrace.Level = ModuleTrace.TraceLevel.LevelInformation
        For Each enmType As ModuleTrace.TraceType In {ModuleTrace.TraceType.TypeSingle, ModuleTrace.TraceType.TypeMonthly, ModuleTrace.TraceType.TypeSession}
            ModuleTrace.Type = enmType
            Dim frmComment As New FormComment("Test")
            frmComment.Show()
            frmComment.Dispose()
        Next
        Dim arrNames As New List(Of String)
        For Each strFile As String In Directory.GetFiles(Program.Folder & "Debug")
            arrNames.Add(Path.GetFileName(strFile))
        Next
        Assert.That(arrNames, Has.Member("Trace.xel"))
        Assert.That(arrNames, Has.Some.Match("^Trace \d{4}-\d\d\.xel$"))
        Assert.That(arrNames, Has.Some.Match("^Trace \d{4}-\d\d-\d\d-\d\d-\d\d-\d\d\.xel$"))
        Dim objMemory As Match = Regex.Match(File.ReadAllText(Program.Folder & "Debug/Trace.xel"), "TotalPhysical=(\d+)")
        Assert.That(Long.Parse(objMemory.Groups(1).Value), [Is].GreaterThan(0))
    End Sub

    <Test>
    Public Sub ClearingRemovesMasterDataOnly()
        Program.Fresh()
        Program.MasterData()
        Program.Login(1, "anna", "libelle")
        Program.Execute("INSERT INTO TE_Beobachtungen (ArtID, Kartierbogen) VALUES (501, 1)")
        Dim frmDatabase As New FormDatabase(FormDatabase.enumDatabaseIssue.DataClear)
        frmDatabase.Show()
        frmDatabase.ProcessIssue()
        Assert.That(frmDatabase.ListBox.Items, Has.Count.EqualTo(8).And.All.EndsWith(": OK"))
        frmDatabase.Dispose()
        For Each strTable As String In {"TE_Arten", "TE_Fundorte", "TE_Gruppen", "TE_Projekte", "TE_SE", "TE_Stadium_Verhalten", "TE_Synonyme", "TE_Synonymtypen"}
            Assert.That(Program.Scalar("SELECT COUNT(*) FROM " & strTable), [Is].EqualTo(0), strTable)
        Next
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen"), [Is].EqualTo(1))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Accounts"), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub RecoveryRestoresLostRowsAndRelinksTheirSheet()
        Program.Fresh()
        Program.MasterData()
        Program.Login(1, "anna", "libelle")
        Program.OnCollectTwoSpecies()
        Program.ShowMain(Sub(f)
                             Program.ChooseSite(f, "Altarm")
                             f.btnCollect.PerformClick()
                         End Sub)
        Program.Execute("DELETE FROM TE_Beobachtungen")
        Program.Execute("DELETE FROM TE_Kartierboegen")
        Program.Execute("INSERT INTO TE_Beobachtungen (Anzahl, ArtID, Kartierbogen, Datum, Fundort, Gruppe, Mitarbeiter, ProjektNr, SE, Sonstiges, Stadium, Verhalten, Vorlaeufiger_Fundort, Vorlaeufiger_Beschreibung) VALUES (5, 502, 9, '', '', '', 1, 101, '', '', '', '', '', '')")

        Dim frmDatabase As New FormDatabase(FormDatabase.enumDatabaseIssue.DataRecover)
        frmDatabase.Show()
        frmDatabase.ProcessIssue()
        frmDatabase.Dispose()

        Assert.That(Program.Scalar("SELECT ID FROM TE_Kartierboegen WHERE Fundort='Altarm'"), [Is].EqualTo(2))
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen WHERE Kartierbogen=2"), [Is].EqualTo(2))
        Dim arrFiles As New List(Of String)
        For Each strFile As String In Directory.GetFiles(PathBackup)
            arrFiles.Add(Path.GetFileName(strFile))
        Next
        Assert.That(arrFiles, [Is].EquivalentTo({"Kartierbogen_2.xml", "Beobachtung_3.xml", "Beobachtung_4.xml", "Beobachtung_5.xml"}))
    End Sub

    <Test>
    Public Sub RecoveryIntoANewDatabaseKeepsEachObservationOnItsSheet()
        Program.Fresh()
        For intID As Integer = 1 To 3
            File.WriteAllText(PathBackup & "Kartierbogen_" & intID & ".xml", "<Kartierbogen ID=""" & intID & """><Daten Nr=""" & intID & """ Fundort=""Altarm"" /></Kartierbogen>")
            File.WriteAllText(PathBackup & "Beobachtung_" & intID & ".xml", "<Beobachtung ID=""" & intID & """><Daten Anzahl=""" & intID & """ Kartierbogen=""" & intID & """ /></Beobachtung>")
        Next

        Dim frmDatabase As New FormDatabase(FormDatabase.enumDatabaseIssue.DataRecover)
        frmDatabase.Show()
        frmDatabase.ProcessIssue()
        frmDatabase.Dispose()

        Assert.That(Ui.Messages, [Is].Empty)
        Assert.That(Program.Scalar("SELECT COUNT(*) FROM TE_Beobachtungen b JOIN TE_Kartierboegen k ON b.Kartierbogen=k.ID WHERE b.Anzahl=k.Nr"), [Is].EqualTo(3))
        For intID As Integer = 1 To 3
            Assert.That(File.Exists(PathBackup & "Kartierbogen_" & intID & ".xml"))
            Assert.That(File.ReadAllText(PathBackup & "Beobachtung_" & intID & ".xml"), Does.Contain("Kartierbogen=""" & CStr(Program.Scalar("SELECT Kartierbogen FROM TE_Beobachtungen WHERE ID=" & intID)) & """"))
        Next
    End Sub

    <Test>
    Public Sub BackupsLeftInTheTempFolderAreMovedDeletedOrKept()
        Program.Clean()
        Dim strTemp As String = Path.GetTempPath
        For Each enmAnswer As DialogResult In {DialogResult.Cancel, DialogResult.Yes, DialogResult.No}
            File.WriteAllText(strTemp & "Beobachtung_901.xml", "<Beobachtung />")
            File.WriteAllText(strTemp & "Kartierbogen_901.xml", "<Kartierbogen />")
            Ui.Answer(enmAnswer)
            CheckBackupTemp()
            Assert.That(File.Exists(strTemp & "Beobachtung_901.xml"), [Is].EqualTo(enmAnswer = DialogResult.Cancel), enmAnswer.ToString)
            Assert.That(File.Exists(PathBackup & "Kartierbogen_901.xml"), [Is].EqualTo(enmAnswer = DialogResult.Yes), enmAnswer.ToString)
            File.Delete(PathBackup & "Kartierbogen_901.xml")
            File.Delete(PathBackup & "Beobachtung_901.xml")
        Next
        Assert.That(Ui.Messages, Has.Count.EqualTo(3).And.All.StartsWith("Es befinden sich Backup-Daten"))
    End Sub

    <Test>
    Public Sub LoggingOffReturnsToTheLoginAndQuittingEndsTheProgram()
        Program.Fresh()
        Program.Login(1, "anna", "libelle")
        PathWebservice = "http://127.0.0.1:9/dakapo.asmx"
        ConfigSave()
        DBConnection.Close()
        Dim intLogins As Integer = 0
        Dim objLogin As Action(Of FormLogin) = Sub(f)
                                                   intLogins += 1
                                                   f.txtName.Text = "anna"
                                                   f.txtPasswort.Text = "libelle"
                                                   f.btnAnmelden.PerformClick()
                                               End Sub
        Ui.OnForm(Of FormMain)(Sub(f) f.mnuProgramLogOff.PerformClick())
        Ui.OnForm(Of FormLogin)(objLogin)
        Ui.OnForm(Of FormMain)(Sub(f) f.mnuProgramQuit.PerformClick())
        Program.Start(objLogin)
        Assert.That(intLogins, [Is].EqualTo(2))
        Assert.That(File.ReadAllText(Program.Folder & cnstConfigFile), Does.Contain("http://127.0.0.1:9/dakapo.asmx"))
    End Sub

End Class
