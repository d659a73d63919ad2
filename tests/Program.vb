Imports System.Reflection
Imports System.Data.SqlServerCe

''' <summary>Starts the program as its user does, and opens its database for the screens.</summary>
Friend Module Program

    Public ReadOnly Property Folder() As String
        Get
            Return Path.GetDirectoryName(New Uri(GetType(ModuleMain).Assembly.CodeBase).LocalPath) & Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>Removes what earlier runs left beside the exe.</summary>
    Public Sub Clean()
        Ui.Reset()
        AppPath = Folder
        For Each strFile As String In {"Dakapo.sdf", "AppSettings.xml"}
            File.Delete(Folder & strFile)
        Next
        If Directory.Exists(Folder & "Debug") Then Directory.Delete(Folder & "Debug", True)
        ModuleTrace.Level = ModuleTrace.TraceLevel.LevelDisabled
        ModuleTrace.Type = ModuleTrace.TraceType.TypeSingle
        PathWebservice = ""
        If Directory.Exists(Folder & "Backup") Then Directory.Delete(Folder & "Backup", True)
        Directory.CreateDirectory(Folder & "Backup")
        PathBackup = Folder & "Backup"
    End Sub

    ''' <summary>Runs Main; the login screen gets the given action, else it is cancelled.</summary>
    Public Sub Start(Optional ByVal OnLogin As Action(Of FormLogin) = Nothing)
        If OnLogin Is Nothing Then OnLogin = Sub(f) f.btnAbbrechen.PerformClick()
        Ui.OnForm(Of FormLogin)(OnLogin)
        ModuleMain.Main()
        Ui.Check()
    End Sub

    ''' <summary>A new database made by the program's first start, then opened for the screens.</summary>
    Public Sub Fresh()
        Clean()
        Start()
        Dim objConnection As New SqlCeConnection("data source=" & AppPath & cnstDBFile)
        objConnection.Open()
        GetType(ModuleMain).GetField("objDBConnection", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, objConnection)
    End Sub

    ''' <summary>The given account is logged in, as FormLogin leaves it.</summary>
    Public Sub Login(ByVal ID As Integer, ByVal Name As String, ByVal Passwort As String)
        Execute("INSERT INTO TE_Accounts (ID, Login, Passwort, VollerName, Buero) VALUES (" & ID & ", '" & Name & "', '" & Passwort & "', 'Voller " & Name & "', 'Nord')")
        UserNr = ID
        UserLogin = Name
        UserPasswort = Passwort
        UserName = "Voller " & Name
    End Sub

    ''' <summary>Shows the main screen, runs the action on it, then quits it.</summary>
    Public Sub ShowMain(ByVal Action As Action(Of FormMain))
        Ui.OnForm(Of FormMain)(Sub(f)
                                   Action(f)
                                   f.mnuProgramQuit.PerformClick()
                               End Sub)
        Dim frmMain As New FormMain
        frmMain.ShowDialog()
        frmMain.Dispose()
        Ui.Check()
    End Sub

    ''' <summary>Master data as a download leaves it: one project with two sites, one group.</summary>
    Public Sub MasterData()
        Execute("INSERT INTO TE_Projekte (Nr, Text) VALUES (101, 'Auenwald Nord')")
        Execute("INSERT INTO TE_Fundorte (ID, ProjektNr, Text) VALUES (1001, 101, 'Altarm')")
        Execute("INSERT INTO TE_Fundorte (ID, ProjektNr, Text) VALUES (1002, 101, 'Weidengebüsch')")
        Execute("INSERT INTO TE_Gruppen (Text) VALUES ('Libellen')")
        Execute("INSERT INTO TE_SE (Name, Gruppe) VALUES ('Großlibellen', 'Libellen')")
        Execute("INSERT INTO TE_Arten (ID, NameDeutsch, NameLatein, SE) VALUES (501, 'Blaugrüne Mosaikjungfer', 'Aeshna cyanea', 'Großlibellen')")
        Execute("INSERT INTO TE_Arten (ID, NameDeutsch, NameLatein, SE) VALUES (502, 'Große Königslibelle', 'Anax imperator', 'Großlibellen')")
        Execute("INSERT INTO TE_Stadium_Verhalten (Stadium, Verhalten, SE) VALUES ('Imago', 'Flug', 'Großlibellen')")
        Execute("INSERT INTO TE_Stadium_Verhalten (Stadium, Verhalten, SE) VALUES ('Imago', 'Eiablage', 'Großlibellen')")
        Execute("INSERT INTO TE_Synonymtypen (Name) VALUES ('Englisch')")
        Execute("INSERT INTO TE_Synonyme (Text, Synonymtyp, ArtID) VALUES ('Southern Hawker', 'Englisch', 501)")
    End Sub

    ''' <summary>Selects the list entry with this text, as a tap on it does.</summary>
    Public Sub Choose(ByVal Box As ComboBox, ByVal Text As String)
        For Each objItem As Object In Box.Items
            If objItem.ToString = Text Then
                Box.SelectedItem = objItem
                Return
            End If
        Next
        Throw New ArgumentException(Text & " is not in the list")
    End Sub

    Public Sub Choose(ByVal Screen As FormSelect, ByVal Text As String)
        For Each objItem As ListViewItem In Screen.ListView.Items
            If objItem.Text = Text Then objItem.Selected = True
        Next
        Screen.btnSelect.PerformClick()
    End Sub

    ''' <summary>Project 101, group Libellen and the given site on the main screen.</summary>
    Public Sub ChooseSite(ByVal Screen As FormMain, ByVal Site As String)
        Choose(Screen.cmbProjekt, "101, Auenwald Nord")
        Choose(Screen.cmbGruppe, "Libellen")
        Choose(Screen.cmbFundort, Site)
    End Sub

    ''' <summary>Enters one species on the recording screen, looked up by its exact Latin name.</summary>
    Public Sub EnterSpecies(ByVal Screen As FormCollect, ByVal Name As String, ByVal Stadium As String, ByVal Verhalten As String, ByVal Anzahl As String)
        Choose(Screen.cmbSE, "Großlibellen")
        Choose(Screen.cmbSynonymtyp, cnstSelectSynonymArtLatein)
        Screen.txtName.Text = Name
        PressEnter(Screen, "txtName_KeyDown")
        Choose(Screen.cmbStadium, Stadium)
        Choose(Screen.cmbVerhalten, Verhalten)
        Screen.txtAnzahl.Text = Anzahl
    End Sub

    ''' <summary>The next recording screen stores Aeshna cyanea (3) and Anax imperator (1) on one sheet.</summary>
    Public Sub OnCollectTwoSpecies()
        Ui.OnForm(Of FormCollect)(Sub(f)
                                      Program.EnterSpecies(f, "Aeshna cyanea", "Imago", "Flug", "3")
                                      f.btnNeuArt.PerformClick()
                                      Program.EnterSpecies(f, "Anax imperator", "Imago", "Flug", "1")
                                      f.btnNeuFundort.PerformClick()
                                  End Sub)
    End Sub

    Public Sub PressEnter(ByVal Screen As Form, ByVal Handler As String)
        Screen.GetType.GetMethod(Handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Screen, New Object() {Screen, New KeyEventArgs(Keys.Enter)})
    End Sub

    Public Function Scalar(ByVal Sql As String) As Object
        Return New SqlCeCommand(Sql, DBConnection).ExecuteScalar()
    End Function

    Public Sub Execute(ByVal Sql As String)
        Dim objCommand As New SqlCeCommand(Sql, DBConnection)
        objCommand.ExecuteNonQuery()
    End Sub

End Module
