' A progress form that either empties a fixed set of SQL Server Compact tables or restores
' observation and sheet records from per-record XML backup files. The caller constructs it with
' the task and then calls ProcessIssue, which runs all work synchronously on the UI thread; the
' status label, the list log and the progress bar repaint through Application.DoEvents. Each
' recovery method lists backup files, drops those whose ID already exists in the database, inserts
' the rest, deletes their files, and then writes a backup file for every row that lacks one.
' Observations are recovered before sheets, so restored observations can be relinked from old
' sheet IDs to the identities the database gives the restored sheets. An error shows a message box
' and ends the current method, but ProcessIssue still runs the next one and marks the form done.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Diagnostics

''' <summary>
''' Button states are never set directly by the work methods; they follow from AllowCancel,
''' Canceled, Done and EnableClose, whose setters recompute them.
''' </summary>
Public Class FormDatabase
    Inherits FormBase

#Region "Declarations"

    ''' <summary>
    ''' ProcessIssue handles both values; any other value skips all work but still reports
    ''' completion.
    ''' </summary>
    Public Enum enumDatabaseIssue
        DataClear = 1
        DataRecover = 2
    End Enum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only records the task, so the form can be shown first and the work started later through
    ''' ProcessIssue.
    ''' </summary>
    Public Sub New(ByVal Issue As enumDatabaseIssue)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Initializations
        Init(Issue)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set once in Init and read only by ProcessIssue to choose the work.
    ''' </summary>
    Private emumIssue As enumDatabaseIssue

    ''' <summary>
    ''' Write-only status line; DoEvents lets the label repaint before the next blocking database or
    ''' file call, and also lets queued input events run in the middle of a task.
    ''' </summary>
    Private WriteOnly Property Aktion() As String
        Set(ByVal Value As String)

            lblActionText.Text = Value
            Application.DoEvents()

        End Set
    End Property
    Private booAllowCancel As Boolean
    ''' <summary>
    ''' Setting this always resets Canceled to False, so each task starts uncanceled.
    ''' </summary>
    Private Property AllowCancel() As Boolean
        Get
            Return booAllowCancel
        End Get

        Set(ByVal Value As Boolean)

            booAllowCancel = Value

            btnCancel.Enabled = AllowCancel

            'Update Property
            Canceled = False

        End Set
    End Property
    Private booCanceled As Boolean
    ''' <summary>
    ''' Setting True disables Cancel; setting False does not enable it again, that is left to
    ''' AllowCancel.
    ''' </summary>
    Private Property Canceled() As Boolean
        Get
            Return booCanceled
        End Get

        Set(ByVal Value As Boolean)

            booCanceled = Value

            If Canceled Then
                btnCancel.Enabled = False
            End If

        End Set
    End Property
    Private booDone As Boolean
    ''' <summary>
    ''' Close is enabled only when both Done and EnableClose are True; e.g. Done = True with
    ''' EnableClose = False keeps Close disabled.
    ''' </summary>
    Private Property Done() As Boolean
        Get
            Return booDone
        End Get

        Set(ByVal Value As Boolean)

            booDone = Value

            btnClose.Enabled = Done And EnableClose

            If Done Then
                btnCancel.Enabled = False
            End If

        End Set
    End Property

    Private booEnableClose As Boolean
    ''' <summary>
    ''' Recomputes the same expression as Done, so Done and EnableClose can be set in either order.
    ''' </summary>
    Public Property EnableClose() As Boolean
        Get
            Return booEnableClose
        End Get
        Set(ByVal Value As Boolean)

            booEnableClose = Value
            btnClose.Enabled = Done And EnableClose

        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the window caption and stores the task for ProcessIssue.
    ''' </summary>
    Private Sub Init(ByVal Issue As enumDatabaseIssue)

        'Flags
        Me.Text = "Dakapo! Mobil"

        'Issue
        Me.emumIssue = Issue

    End Sub

    ''' <summary>
    ''' Deletes all rows of eight tables one after another, each logged as "&lt;table&gt;: " and
    ''' completed with "OK". A SqlCeException stops at the failing table: earlier tables stay empty,
    ''' later ones keep their rows, and the open log line gets no "OK".
    ''' </summary>
    Private Sub ClearDatabase()

        Dim cmdCom As SqlCeCommand

        Try

            'Init
            Aktion = "Vorbereitung..."

            'Delete data in all  tables
            'Arten
            Aktion = "Lösche Arten..."

            LogAction("Arten Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Arten", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Fundorte
            Aktion = "Lösche Fundorte..."

            LogAction("Fundort Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Fundorte", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Gruppen
            Aktion = "Lösche Gruppen..."

            LogAction("Gruppen Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Gruppen", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Projekte
            Aktion = "Lösche Projekte..."

            LogAction("Projekte Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Projekte", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'SE
            Aktion = "Lösche SE ..."

            LogAction("SE Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_SE", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Stadien & Verhalten
            Aktion = "Lösche Stadien & Verhalten..."

            LogAction("Stadien & Verhalten Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Stadium_Verhalten", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Synonyme
            Aktion = "Lösche Synonyme..."

            LogAction("Synonym Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Synonyme", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

            'Synonymtypen
            Aktion = "Lösche Synonymtypen..."

            LogAction("Synonymtypen Tabelle: ")

            cmdCom = New SqlCeCommand("DELETE FROM TE_Synonymtypen", DBConnection)
            cmdCom.ExecuteNonQuery()
            cmdCom.Dispose()

            LogAction()

        Catch ex As SqlCeException
            MsgBox("Fehler während des Löschvorganges.", MsgBoxStyle.Critical, "Datenbank...")
        End Try

    End Sub

    ''' <summary>
    ''' Builds log lines at the top of the list, newest first. With text it starts a new line, or
    ''' with booAppend extends the top line; without text it appends "OK" to the top line. E.g.
    ''' LogAction("Arten Tabelle: ") then LogAction() gives "Arten Tabelle: OK".
    ''' </summary>
    Private Sub LogAction(Optional ByVal strAction As String = Nothing, Optional ByVal booAppend As Boolean = False)

        If Not IsNothing(strAction) Then

            If booAppend AndAlso (ListBox.Items.Count > 0) Then
                ListBox.Items(0) = CType(ListBox.Items(0), String) & strAction
            Else
                ListBox.Items.Insert(0, strAction)
            End If

        Else
            If (ListBox.Items.Count > 0) Then
                ListBox.Items(0) = CType(ListBox.Items(0), String) & "OK"
            End If
        End If

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Hides the bar and its label until the next ProgressInit.
    ''' </summary>
    Private Sub ProgressFinish()

        ProgressBar.Visible = False
        lblProgress.Visible = False

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Value must lie between intMin and intMax or the ProgressBar throws; callers step once per
    ''' item, so the bar ends exactly at intMax.
    ''' </summary>
    Private Sub ProgressInit(ByVal intMin As Integer, ByVal intMax As Integer, ByVal intValue As Integer)

        ProgressBar.Minimum = intMin
        ProgressBar.Maximum = intMax
        ProgressBar.Value = intValue
        ProgressBar.Visible = True
        lblProgress.Visible = True

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Steps relative to the current value; e.g. after ProgressInit(0, 3, 0), three ProgressStep(1)
    ''' calls reach 3.
    ''' </summary>
    Private Sub ProgressStep(ByVal intStep As Integer)

        SetProgress(ProgressBar.Value + intStep)

    End Sub

    ''' <summary>
    ''' Restores observations whose backup file has no matching row in TE_Beobachtungen, in four
    ''' stages that each need the previous one to succeed; the final stage writes missing backup
    ''' files from the table.
    ''' </summary>
    Private Sub RecoverBeobachtungen()

        'Init
        Aktion = "Vorbereitung..."

        Dim cmbCB As SqlCeCommandBuilder
        Dim adpDA As SqlCeDataAdapter
        Dim colNew As DataColumn
        Dim rowNew As DataRow
        Dim tblData As DataTable

        'Read XML Backup and update
        Dim strFile As String

        Dim strDatei As String
        Dim xatAttribute As XmlAttribute
        Dim xdoDatei As XmlDocument

        Dim xelElement As XmlElement
        Dim xelDaten As XmlElement

        'File stuff...
        Dim xdoFile As New XmlDocument
        ' In-memory list of candidate files; each File child carries the full path, the base name
        ' and the ID taken from the name.
        Dim xelDirectory As XmlElement
        xelDirectory = xdoFile.CreateElement("Directory")
        ' PathBackup is later joined to file names by plain concatenation, so it is expected to
        ' end with a path separator.
        xelDirectory.SetAttribute("Path", PathBackup)
        xdoFile.AppendChild(xelDirectory)

        Aktion = "Suche Backup-Dateien..."
        LogAction("Backup-Dateien ... ")

        Dim intCount As Integer = 0

        Try

            ' Only files named Beobachtung_<ID>.xml are considered.
            For Each strFile In Directory.GetFiles(xelDirectory.GetAttribute("Path"), "Beobachtung_*.xml")

                xelElement = xdoFile.CreateElement("File")
                xelElement.SetAttribute("FullName", strFile)

                strDatei = System.IO.Path.GetFileNameWithoutExtension(strFile)
                xelElement.SetAttribute("Name", strDatei)
                ' The ID is the text after the prefix; e.g. "Beobachtung_17" gives Substring(12,
                ' 2) = "17".
                xelElement.SetAttribute("ID", strDatei.Substring(("Beobachtung_").Length, strDatei.Length - ("Beobachtung_").Length))
                xelDirectory.AppendChild(xelElement)

                'Counter
                intCount = intCount + 1
                Aktion = "Gefundene Dateien: " & intCount.ToString()

            Next

        Catch ex As Exception
            ' Any failure while listing files ends the method before the database is read.
            MsgBox("Fehler bei Filesystemzugriff.", MsgBoxStyle.Critical, "Dateizugriff...")
            Exit Sub
        End Try

        LogAction()

        'Fetch data from database
        adpDA = New SqlCeDataAdapter("SELECT ID FROM TE_Beobachtungen", DBConnection)
        ' Only the ID column is needed to decide which files are already in the database.
        tblData = New DataTable("Beobachtung ID")

        Aktion = "Vergleich mit Datenbank..."
        LogAction("Datenbank ... ")

        Try

            adpDA.Fill(tblData)

            If tblData.Rows.Count > 0 Then

                'Progress
                ProgressInit(0, tblData.Rows.Count, 0)

                ' For every database ID, the matching File element is removed from the list,
                ' leaving only files without a row.
                For Each rowNew In tblData.Rows

                    'Delete ID already existing in database
                    For Each xelElement In xelDirectory.ChildNodes
                        ' The match is textual, so a file ID must equal the ID's string form
                        ' exactly to be skipped.
                        If CType(rowNew.Item("ID"), String).Equals(xelElement.GetAttribute("ID")) Then
                            xelDirectory.RemoveChild(xelElement)
                        End If
                    Next

                    ProgressStep(1)

                Next

                adpDA.Dispose()
                ProgressFinish()

            End If

        Catch ex As SqlCeException
            MsgBox("Fehler bei Datenbankzugriff.", MsgBoxStyle.Critical, "Datenbank...")
            Exit Sub
        End Try

        ' If the table has no rows, no file is removed and every listed file is restored.
        LogAction()

        'Insert remaining records
        If xelDirectory.HasChildNodes Then

            Aktion = "Datenwiederherstellung..."

            'Fetch data from database
            adpDA = New SqlCeDataAdapter("SELECT * FROM TE_Beobachtungen WHERE (1=0)", DBConnection)
            tblData = New DataTable("Beobachtungen")
            ' The command builder derives the INSERT command that Update uses for the added rows.
            cmbCB = New SqlCeCommandBuilder(adpDA)

            Dim xdoBeobachtung As New XmlDocument

            Try

                adpDA.Fill(tblData)

                'Progress
                ProgressInit(0, xelDirectory.ChildNodes.Count, 0)

                'Read and insert xml files
                For Each xelElement In xelDirectory.ChildNodes

                    'User feedback
                    LogAction("Beobachtung ID " & xelElement.GetAttribute("ID") & ": ")

                    'Data
                    xdoBeobachtung.Load(xelElement.GetAttribute("FullName"))
                    ' The record data is the first Daten element below the root; a file without
                    ' one fails on the next loop and is caught by the general handler.
                    xelDaten = CType(CType(xdoBeobachtung.FirstChild, XmlElement).GetElementsByTagName("Daten").Item(0), XmlElement)

                    'New dataset
                    rowNew = tblData.NewRow
                    For Each xatAttribute In xelDaten.Attributes
                        ' Each attribute goes into the column of the same name; an attribute with
                        ' no matching column throws and ends the restore.
                        rowNew.Item(xatAttribute.Name) = xatAttribute.Value
                    Next
                    tblData.Rows.Add(rowNew)

                    LogAction()

                    ProgressStep(1)

                Next

                ProgressFinish()

                'Update DB
                Aktion = "Datenbankupdate..."

                ' Inserts all restored rows in one call; no ID is read back here, since
                ' observations need no relinking.
                adpDA.Update(tblData)
                adpDA.Dispose()
                cmbCB.Dispose()

                'Cleanup
                For Each xelElement In xelDirectory.ChildNodes
                    ' Files are removed only after Update succeeded, so after a failure they stay
                    ' for a later run.
                    FileDelete(xelElement.GetAttribute("FullName"))
                Next

            Catch ex As SqlCeException
                MsgBox("Fehler bei Datenbankupdate.", MsgBoxStyle.Critical, "Datenbankzugriff...")
                Exit Sub
            Catch ex As Exception
                MsgBox("Fehler während der Wiederherstellung.", MsgBoxStyle.Critical, "Fehler...")
                Exit Sub
            End Try

        End If

        'Update XML backup
        adpDA = New SqlCeDataAdapter("SELECT * FROM TE_Beobachtungen ORDER BY ID ASC", DBConnection)
        tblData = New DataTable("Beobachtungen")

        Aktion = "Aktualisiere Backup-Dateien..."

        Try
            adpDA.Fill(tblData)

            If tblData.Rows.Count > 0 Then

                'Progress
                ProgressInit(0, tblData.Rows.Count, 0)

                For Each rowNew In tblData.Rows

                    'De we have a backup file for this table?
                    strDatei = PathBackup & "Beobachtung_" & rowNew.Item("ID") & ".xml"
                    ' Only rows without a file are written; existing files, including those
                    ' relinked later, are left as they are. A row restored above gets a new file
                    ' under its new ID.
                    If Not File.Exists(strDatei) Then

                        LogAction("Beobachtung ID " & rowNew.Item("ID") & ": ")

                        'Create new file
                        xdoDatei = New XmlDocument
                        xelDirectory = xdoDatei.CreateElement("Beobachtung")
                        xelDirectory.SetAttribute("ID", rowNew.Item("ID"))
                        xdoDatei.AppendChild(xelDirectory)

                        'Create Daten
                        xelElement = xdoDatei.CreateElement("Daten")
                        For Each colNew In tblData.Columns
                            ' ID is stored only on the root element and never in "Daten". A
                            ' restore therefore never writes an ID from the file into the table.
                            ' An empty (null) column is left out, and a restore leaves it empty.
                            If Not colNew.ColumnName = "ID" AndAlso Not IsDBNull(rowNew.Item(colNew.ColumnName)) Then
                                xelElement.SetAttribute(colNew.ColumnName, rowNew.Item(colNew.ColumnName))
                            End If
                        Next
                        xelDirectory.AppendChild(xelElement)

                        'Save file
                        xdoDatei.Save(strDatei)

                        LogAction()
                    End If

                    ProgressStep(1)

                Next

                ProgressFinish()

            End If

            adpDA.Dispose()
        Catch ex As SqlCeException
            MsgBox("Fehler bei Datenbankzugriff.", MsgBoxStyle.Critical, "Datenbankzugriff...")
        Catch ex As Exception
            MsgBox("Fehler während der Wiederherstellung.", MsgBoxStyle.Critical, "Fehler...")
        End Try

    End Sub

    ''' <summary>
    ''' Restores sheets the same way as observations, but also reads back each new identity and
    ''' relinks observations from the old sheet ID in the file name to the new one, in the database
    ''' and in observation backup files.
    ''' </summary>
    Private Sub RecoverKartierboegen()

        'Init
        Aktion = "Vorbereitung..."

        Dim cmdCom As SqlCeCommand
        Dim cmbCB As SqlCeCommandBuilder
        Dim adpDA As SqlCeDataAdapter
        Dim colNew As DataColumn
        Dim rowNew As DataRow
        Dim tblData As DataTable

        'Read XML Backup and update
        Dim strFile As String

        Dim strDatei As String
        Dim xatAttribute As XmlAttribute
        Dim xdoDatei As XmlDocument

        Dim xelElement As XmlElement
        Dim xelDaten As XmlElement
        Dim arlParent As ArrayList
        Dim arlChild As ArrayList
        Dim strIDOld As String
        Dim strIDNew As String
        Dim rdrID As SqlCeDataReader

        'File stuff...
        Dim xdoFile As New XmlDocument
        Dim xelDirectory As XmlElement
        xelDirectory = xdoFile.CreateElement("Directory")
        xelDirectory.SetAttribute("Path", PathBackup)
        xdoFile.AppendChild(xelDirectory)

        Aktion = "Suche Backup-Dateien..."
        LogAction("Backup-Dateien ... ")

        Dim intCount As Integer = 0

        Try

            For Each strFile In Directory.GetFiles(xelDirectory.GetAttribute("Path"), "Kartierbogen_*.xml")

                xelElement = xdoFile.CreateElement("File")
                xelElement.SetAttribute("FullName", strFile)

                strDatei = System.IO.Path.GetFileNameWithoutExtension(strFile)
                xelElement.SetAttribute("Name", strDatei)
                ' E.g. "Kartierbogen_5" gives ID "5".
                xelElement.SetAttribute("ID", strDatei.Substring(("Kartierbogen_").Length, strDatei.Length - ("Kartierbogen_").Length))
                xelDirectory.AppendChild(xelElement)

                'Counter
                intCount = intCount + 1
                Aktion = "Gefundene Dateien: " & intCount.ToString()

            Next

        Catch ex As Exception
            MsgBox("Fehler bei Filesystemzugriff.", MsgBoxStyle.Critical, "Dateizugriff...")
            Exit Sub
        End Try

        LogAction()

        'Fetch data from database
        adpDA = New SqlCeDataAdapter("SELECT ID FROM TE_Kartierboegen", DBConnection)
        tblData = New DataTable("Bemerkungen ID")

        Aktion = "Vergleich mit Datenbank..."
        LogAction("Datenbank ... ")

        Try

            adpDA.Fill(tblData)

            If tblData.Rows.Count > 0 Then

                'Progress
                ProgressInit(0, tblData.Rows.Count, 0)

                For Each rowNew In tblData.Rows

                    'Delete ID already existing in database
                    For Each xelElement In xelDirectory.ChildNodes
                        ' Textual comparison, as for observations.
                        If CType(rowNew.Item("ID"), String).Equals(xelElement.GetAttribute("ID")) Then
                            xelDirectory.RemoveChild(xelElement)
                        End If
                    Next

                    ProgressStep(1)

                Next

                adpDA.Dispose()
                ProgressFinish()

            End If

        Catch ex As SqlCeException
            MsgBox("Fehler bei Datenbankzugriff.", MsgBoxStyle.Critical, "Datenbank...")
            Exit Sub
        End Try

        LogAction()

        'Insert remaining records
        If xelDirectory.HasChildNodes Then

            Aktion = "Datenwiederherstellung..."

            'Fetch data from database
            adpDA = New SqlCeDataAdapter("SELECT * FROM TE_Kartierboegen WHERE (1=0)", DBConnection)
            ' The handler writes each inserted row's database identity into its ID column, which
            ' the relinking loop reads after Update.
            AddHandler adpDA.RowUpdated, AddressOf HandleKartierbogenRowUpdated
            tblData = New DataTable("Kartierboegen")
            cmbCB = New SqlCeCommandBuilder(adpDA)

            Dim xdoKartierbogen As New XmlDocument

            Try

                adpDA.Fill(tblData)

                'Progress
                ProgressInit(0, xelDirectory.ChildNodes.Count, 0)

                'New Parent-Child-Relation
                arlParent = New ArrayList()

                'Read and insert xml files
                For Each xelElement In xelDirectory.ChildNodes

                    'User feedback
                    LogAction("Kartierbogen ID " & xelElement.GetAttribute("ID") & ": ")

                    'Data
                    xdoKartierbogen.Load(xelElement.GetAttribute("FullName"))
                    xelDaten = CType(CType(xdoKartierbogen.FirstChild, XmlElement).GetElementsByTagName("Daten").Item(0), XmlElement)

                    'New dataset
                    rowNew = tblData.NewRow
                    For Each xatAttribute In xelDaten.Attributes
                        rowNew.Item(xatAttribute.Name) = xatAttribute.Value
                    Next
                    tblData.Rows.Add(rowNew)

                    'Add to list
                    arlChild = New ArrayList()
                    arlChild.Add(xelElement)
                    arlChild.Add(rowNew)
                    ' Pairs each file entry (old ID) with its new row (new ID after Update) for
                    ' the relinking loop.
                    arlParent.Add(arlChild)

                    LogAction()

                    ProgressStep(1)

                Next

                ProgressFinish()

                'Update DB
                Aktion = "Datenbankupdate..."

                ' After this call every added row holds its new identity through
                ' HandleKartierbogenRowUpdated.
                adpDA.Update(tblData)

                'Relink Kartierbögen in Beobachtungen
                Aktion = "Verknüpfungen..."
                ProgressInit(0, xelDirectory.ChildNodes.Count, 0)

                For Each arlChild In arlParent

                    'alter Wert
                    strIDOld = CType(arlChild.Item(0), XmlElement).GetAttribute("ID")
                    ' Read after Update, so this is the identity assigned by the database, not a
                    ' value from the file.
                    strIDNew = CType(CType(arlChild.Item(1), DataRow).Item("ID"), String)

                    'Feedback
                    LogAction("Kartierbogen ID " & strIDOld & " -> " & strIDNew, False)

                    ' The backup files of these observations get the new sheet ID as well.
                    cmdCom = New SqlCeCommand("SELECT ID FROM TE_Beobachtungen WHERE (Kartierbogen=@KartierbogenAlt)", DBConnection)
                    cmdCom.Parameters.Add(New SqlCeParameter("@KartierbogenAlt", strIDOld))
                    rdrID = cmdCom.ExecuteReader()
                    While rdrID.Read()
                        ' Same naming as the observation backup stage, built from each
                        ' observation's ID.
                        strDatei = PathBackup & "Beobachtung_" & rdrID.Item("ID") & ".xml"
                        If File.Exists(strDatei) Then
                            xdoDatei = New XmlDocument
                            xdoDatei.Load(strDatei)
                            ' The file gets the new ID as a positive value at once; only the table
                            ' uses the negated value until the loop ends.
                            CType(xdoDatei.GetElementsByTagName("Daten").Item(0), XmlElement).SetAttribute("Kartierbogen", strIDNew)
                            xdoDatei.Save(strDatei)
                        End If
                    End While
                    ' The reader is closed before the UPDATE runs on the same connection.
                    rdrID.Close()
                    cmdCom.Dispose()

                    ' Example: Kartierbogen_5.xml is restored as ID 12, so every observation with
                    ' Kartierbogen=5 is set to 12. The cleanup below then deletes
                    ' Kartierbogen_5.xml, and the backup stage writes Kartierbogen_12.xml.
                    ' The new ID is stored negated until all sheets are relinked, so an old ID 12
                    ' later in the list does not take these observations along.
                    cmdCom = New SqlCeCommand("UPDATE TE_Beobachtungen" & _
                                              " SET Kartierbogen=@KartierbogenNeu" & _
                                              " WHERE (Kartierbogen=@KartierbogenAlt)", DBConnection)
                    ' E.g. new ID "12" is stored as -12.
                    cmdCom.Parameters.Add(New SqlCeParameter("@KartierbogenNeu", -CInt(strIDNew)))
                    cmdCom.Parameters.Add(New SqlCeParameter("@KartierbogenAlt", strIDOld))
                    cmdCom.ExecuteNonQuery()
                    cmdCom.Dispose()

                    LogAction()

                    ProgressStep(1)

                Next

                ' Turns every negated link back positive after all sheets are relinked; e.g. -12
                ' becomes 12.
                cmdCom = New SqlCeCommand("UPDATE TE_Beobachtungen SET Kartierbogen=-Kartierbogen WHERE (Kartierbogen<0)", DBConnection)
                cmdCom.ExecuteNonQuery()
                cmdCom.Dispose()

                ProgressFinish()

                'Cleanup
                adpDA.Dispose()
                cmbCB.Dispose()

                ' The old-ID files are deleted only after relinking; the backup stage below then
                ' writes files under the new IDs.
                For Each xelElement In xelDirectory.ChildNodes
                    FileDelete(xelElement.GetAttribute("FullName"))
                Next

            Catch ex As SqlCeException
                MsgBox("Fehler bei Datenbankupdate.", MsgBoxStyle.Critical, "Datenbankzugriff...")
                Exit Sub
            Catch ex As Exception
                MsgBox("Fehler während der Wiederherstellung.", MsgBoxStyle.Critical, "Fehler...")
                Exit Sub
            End Try

        End If

        'Update XML backup
        adpDA = New SqlCeDataAdapter("SELECT * FROM TE_Kartierboegen ORDER BY ID ASC", DBConnection)
        tblData = New DataTable("Kartierboegen")

        Aktion = "Aktualisiere Backup-Dateien..."

        Try
            adpDA.Fill(tblData)

            If tblData.Rows.Count > 0 Then

                'Progress
                ProgressInit(0, tblData.Rows.Count, 0)

                For Each rowNew In tblData.Rows

                    'De we have a backup file for this table?
                    strDatei = PathBackup & "Kartierbogen_" & rowNew.Item("ID") & ".xml"
                    If Not File.Exists(strDatei) Then

                        LogAction("Kartierbogen ID " & rowNew.Item("ID") & ": ")

                        'Create new file
                        xdoDatei = New XmlDocument
                        xelDirectory = xdoDatei.CreateElement("Kartierbogen")
                        xelDirectory.SetAttribute("ID", rowNew.Item("ID"))
                        xdoDatei.AppendChild(xelDirectory)

                        'Create Daten
                        xelElement = xdoDatei.CreateElement("Daten")
                        For Each colNew In tblData.Columns
                            ' Same rule as for observations: ID stays on the root element only and
                            ' null columns are left out.
                            If Not colNew.ColumnName = "ID" AndAlso Not IsDBNull(rowNew.Item(colNew.ColumnName)) Then
                                xelElement.SetAttribute(colNew.ColumnName, rowNew.Item(colNew.ColumnName))
                            End If
                        Next
                        xelDirectory.AppendChild(xelElement)

                        'Save file
                        xdoDatei.Save(strDatei)

                        LogAction()

                    End If

                    ProgressStep(1)

                Next

                ProgressFinish()

            End If

            adpDA.Dispose()
        Catch ex As SqlCeException
            MsgBox("Fehler bei Datenbankzugriff.", MsgBoxStyle.Critical, "Datenbankzugriff...")
        Catch ex As Exception
            MsgBox("Fehler während der Wiederherstellung.", MsgBoxStyle.Critical, "Fehler...")
        End Try

    End Sub

    ''' <summary>
    ''' Sets an absolute value, which must stay within the bar's range, and repaints at once.
    ''' </summary>
    Private Sub SetProgress(ByVal intValue As Integer)

        ProgressBar.Value = intValue
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Runs the stored task to the end before returning. Cancel is disabled for the whole run, and
    ''' the form is marked done even when a step ended with an error message.
    ''' </summary>
    Public Sub ProcessIssue()

        'Cancel green
        AllowCancel = False

        'Process
        Select Case emumIssue

            Case enumDatabaseIssue.DataClear
                ClearDatabase()

            Case enumDatabaseIssue.DataRecover
                ' Observations go first, so restored observations are in the table when sheet
                ' relinking updates their links and backup files.
                RecoverBeobachtungen()
                RecoverKartierboegen()

        End Select

        'Done successfull
        Aktion = "Update komplett."
        ' Enables Close only if EnableClose is also set.
        Done = True

    End Sub

#End Region

#Region "Handler"

    Private Sub HandleKartierbogenRowUpdated(ByVal sender As Object, ByVal e As System.Data.SqlServerCe.SqlCeRowUpdatedEventArgs)

        Dim cmdID As SqlCeCommand

        cmdID = New SqlCeCommand("SELECT @@IDENTITY", DBConnection)

        If e.Status = UpdateStatus.Continue AndAlso e.StatementType = StatementType.Insert Then

            ' Retrieve the identity value and store it in the ID column.
            e.Row("ID") = Int32.Parse(cmdID.ExecuteScalar().ToString())
            ' Accepting the row keeps the ID assignment from leaving it marked as changed, so it
            ' holds the new ID as its current value.
            e.Row.AcceptChanges()

        End If

        cmdID.Dispose()

    End Sub

#End Region

End Class
