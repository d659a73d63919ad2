''' <summary>
''' Runs one synchronous exchange with a web service and mirrors the result into the local SQL
''' Server CE database or into the XML document handed to the constructor. ProcessIssue dispatches
''' on the stored enumConnectIssue to one download or upload method. Each of those builds a request
''' with CreateMessage, sends it through Transfer, checks the Status of the reply's Antwort element
''' and writes rows in batches through UpdateDB. The status labels and the Cancel and Close buttons
''' are driven by properties whose setters pump the message loop, so the form keeps repainting and a
''' Cancel click can land mid-loop. booClosing blocks closing while ProcessIssue runs.
''' </summary>
Public Class FormConnect
    Inherits Dorverex.Dakapo.Mobil.FormBase

#Region "Properties und Variables"

    ''' <summary>
    ''' Selects which operation ProcessIssue runs; the upload has the only positive value and every
    ''' download has a negative one.
    ''' </summary>
    Public Enum enumConnectIssue As Integer
        UploadData = 1
        DownloadProjectList = -1
        DownloadProject = -2
        DownloadGroupList = -3
        DownloadGroup = -4
        DownloadAccount = -5
    End Enum

    ''' <summary>
    ''' Backing field for AllowCancel; only the property setter keeps the Cancel button in step with
    ''' it.
    ''' </summary>
    Private booAllowCancel As Boolean
    ''' <summary>
    ''' Wird als erlaubt angesehen, wenn der aktuelle Vorgang
    ''' durch den Nutzer abgebrochen werden kann.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property AllowCancel() As Boolean
        Get
            Return booAllowCancel
        End Get
        Set(ByVal Value As Boolean)
            booAllowCancel = Value
            ' The button mirrors the flag just stored, read back through the getter.
            btnCancel.Enabled = AllowCancel
            ' Setting AllowCancel always clears Canceled, so enabling cancellation at the start of
            ' a loop discards an earlier click, and disabling it afterwards also wipes the flag; a
            ' caller must read Canceled before setting AllowCancel back to False.
            Canceled = False
        End Set
    End Property

    Private booCanceled As Boolean
    ''' <summary>
    ''' Wird als abgebrochen betrachtet, wenn die Synchronisation
    ''' durch den Nutzer abgebrochen wurde.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Canceled() As Boolean
        Get
            Return booCanceled
        End Get
        Set(ByVal Value As Boolean)
            booCanceled = Value
            ' A cancel is one-shot: once it is set, the button is disabled so it can't be pressed
            ' again, while setting False leaves the button as it is.
            If Canceled Then
                btnCancel.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts True so the form can be closed before any work is done; ProcessIssue sets it False
    ''' for its whole run, and FormConnect_Closing cancels every close request while it is False.
    ''' </summary>
    Private booClosing As Boolean = True
    Private booDone As Boolean
    ''' <summary>
    ''' Wird als fertig betrachtet, wenn die Synchronisation
    ''' beendet ist.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Done() As Boolean
        Get
            Return booDone
        End Get
        Set(ByVal Value As Boolean)
            booDone = Value
            ' Close is enabled only when both Done and EnableClose are True, e.g. Done True with
            ' EnableClose False keeps it disabled; EnableClose's setter applies the same rule, so
            ' the order in which the two are set does not matter.
            btnClose.Enabled = Done And EnableClose
            ' Finishing also locks out Cancel, so a click after completion can't set Canceled.
            If Done Then
                btnCancel.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Operation stored by Init and read only by the Select Case in ProcessIssue.
    ''' </summary>
    Private emumIssue As enumConnectIssue
    ''' <summary>
    ''' Enthält alle zu sendenden Informationen
    ''' </summary>
    ''' <remarks></remarks>
    Private xmlData As Xml.XmlDocument

    ''' <summary>
    ''' Main status line. The setter calls DoEvents so the label repaints while the synchronous work
    ''' keeps the UI thread busy, and so queued clicks such as Cancel are handled between steps.
    ''' </summary>
    Private Property Action() As String
        Get
            Return lblActionText.Text
        End Get
        Set(ByVal Value As String)
            lblActionText.Text = Value
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property
    ''' <summary>
    ''' Second status line for per-record counts such as "Art 3/10"; with the same DoEvents call,
    ''' every loop iteration that updates it also gives the Cancel click a chance to run.
    ''' </summary>
    Private Property ProgressAction() As String
        Get
            Return lblProgressAction.Text
        End Get
        Set(ByVal Value As String)
            lblProgressAction.Text = Value
            Application.DoEvents()
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The only constructor: the form needs an operation, and for list and single-item downloads it
    ''' also needs a document to read the selection from or write the list into.
    ''' </summary>
    Public Sub New(ByVal Issue As enumConnectIssue, ByVal Data As Xml.XmlDocument)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Init(Issue, Data)

    End Sub

    ''' <summary>
    ''' Builds the shared envelope &lt;Dakapo&gt;&lt;Benutzer/&gt;&lt;Anfrage
    ''' Typ="..."/&gt;&lt;Antwort/&gt;&lt;/Dakapo&gt;. Callers then find Benutzer and Anfrage by tag
    ''' name to add credentials and a Daten element, and they read replies through the same Antwort
    ''' tag, so these element names must match what the service returns.
    ''' </summary>
    Private Function CreateMessage(ByVal strRequestType As String) As Xml.XmlDocument
        Dim xmlDakapo, xmlRequest As Xml.XmlElement
        Dim xmlMessage As Xml.XmlDocument

        xmlMessage = New Xml.XmlDocument
        xmlDakapo = xmlMessage.CreateElement("Dakapo")
        xmlMessage.AppendChild(xmlDakapo)

        ' Benutzer is appended empty; credentials are sent only by callers that set Login and
        ' Passwort on it afterwards.
        xmlRequest = xmlMessage.CreateElement("Benutzer")
        xmlDakapo.AppendChild(xmlRequest)

        xmlRequest = xmlMessage.CreateElement("Anfrage")
        xmlRequest.SetAttribute("Typ", strRequestType)
        xmlDakapo.AppendChild(xmlRequest)

        xmlRequest = xmlMessage.CreateElement("Antwort")
        xmlDakapo.AppendChild(xmlRequest)

        xmlRequest = Nothing
        xmlDakapo = Nothing
        Return xmlMessage
    End Function

#Region "Download"

    ''' <summary>
    ''' Replaces the whole TE_Accounts table with the user list from the service. Unlike the other
    ''' requests, its Benutzer element is sent without Login or Passwort. This is the only operation
    ''' whose loop honours Cancel, and booSuccess is only ever set to False here, never back to
    ''' True.
    ''' </summary>
    Private Sub DownloadAccount(ByRef booSuccess As Boolean)
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo
        Dim xmlMessage, xmlResponse As Xml.XmlDocument
        Dim xmlRequest, xmlData, xmlLoop, xmlItem As Xml.XmlElement
        Dim sqlAdapter As SqlServerCe.SqlCeDataAdapter
        Dim sqlBuilder As SqlServerCe.SqlCeCommandBuilder
        Dim sqlCommand As SqlServerCe.SqlCeCommand
        Dim sqlRow As DataRow
        Dim sqlTable As DataTable

        Dim intCount, intCountMax, intCountCumulative As Integer
        Dim booHasData As Boolean

        SetStep(1)

        'Frage zusammenstellen
        Action = "Erstellung der Anfrage..."
        xmlMessage = CreateMessage("Download")

        ' FirstChild of the message is the Dakapo root, so this finds the Anfrage element that
        ' CreateMessage added.
        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)

        xmlData = xmlMessage.CreateElement("Daten")
        xmlData.SetAttribute("Typ", "Benutzer")
        xmlRequest.AppendChild(xmlData)

        'Verschickung
        Action = "Versand der Nachricht..."
        SetStep(2)
        ' Transfer returns Nothing for any network or parse failure, and that is the only case
        ' checked before the reply is read.
        xmlResponse = Transfer(wsDakapo, xmlMessage)

        If xmlResponse Is Nothing Then
            MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
            booSuccess = False
        Else
            'Daten erhalten, verteilen, speichern
            Action = "Nachricht empfangen..."
            ' xmlRequest is reused to point at the reply's Antwort element, whose Status attribute
            ' decides success.
            xmlRequest = CType(xmlResponse.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

            If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then

                'Datenbank
                Action = "Verbindung zur Datenbank..."
                ' The command builder created two lines below attaches to this adapter, so Update
                ' can generate the INSERT statements for rows added to sqlTable.
                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Accounts", DBConnection)
                sqlTable = New DataTable("Account Tabelle")
                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)

                'alte Werte loeschen
                SetStep(3)
                Action = "Lösche alte Daten ..."
                sqlCommand = DBConnection.CreateCommand
                sqlCommand.CommandText = "DELETE FROM TE_Accounts"
                ' The delete runs as soon as the reply reports success, before checking whether it
                ' holds user data, so a successful reply without a Benutzer block leaves the table
                ' empty.
                sqlCommand.ExecuteNonQuery()

                booHasData = False
                ' Looks for a Daten block with Typ="Benutzer"; on Exit For, xmlData keeps the
                ' matching element, which the code below relies on.
                For Each xmlData In xmlRequest.GetElementsByTagName("Daten")
                    If xmlData.GetAttribute("Typ") = "Benutzer" Then
                        booHasData = True
                        Exit For
                    End If
                Next

                If booHasData Then

                    'Datenbank füllen
                    sqlAdapter.Fill(sqlTable)

                    ' 20 inserts = 1 update
                    ' damit werden Schreibvorgaenge optimal genutzt und der Cache versendet

                    xmlRequest = xmlData
                    ' Fill ran after the delete, so it loads only the table schema and every row
                    ' added below is an insert. xmlRequest is now the Benutzer block, and the loop
                    ' walks its children as siblings starting from the first.
                    xmlData = xmlRequest.FirstChild

                    ' The bar range equals the number of entries, e.g. 25 users give a bar from 0
                    ' to 25 that advances once per user.
                    ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                    Action = "Speichere Daten..."
                    AllowCancel = True

                    intCount = 0
                    intCountMax = xmlRequest.ChildNodes.Count
                    intCountCumulative = 0
                    ' The loop ends after the last sibling or once Canceled turns True; the flag
                    ' can only change while a setter below calls DoEvents and the Cancel click is
                    ' processed.
                    Do Until xmlData Is Nothing Or Canceled

                        'neue Row erstellen und füllen
                        sqlRow = sqlTable.NewRow
                        sqlRow.Item("ID") = xmlData.GetAttribute("MitarbeiterID")
                        sqlRow.Item("Login") = xmlData.GetAttribute("Login")
                        sqlRow.Item("Passwort") = xmlData.GetAttribute("Passwort")
                        ' Vorname "X" and Nachname "Y" give "X Y"; GetAttribute returns an empty
                        ' string for a missing attribute, so an entry with neither name yields a
                        ' single space.
                        sqlRow.Item("VollerName") = xmlData.GetAttribute("Vorname") & " " & xmlData.GetAttribute("Nachname")
                        sqlRow.Item("Buero") = xmlData.GetAttribute("Buero")
                        sqlTable.Rows.Add(sqlRow)

                        'naechstes
                        xmlData = xmlData.NextSibling

                        intCount += 1
                        ' Pending inserts are written every cnstDBChangesBeforeCommit rows, and
                        ' intCount restarts at 0 after each flush.
                        If intCount >= cnstDBChangesBeforeCommit Then
                            UpdateDB(sqlAdapter, sqlTable)
                            intCount = 0
                        End If

                        intCountCumulative += 1
                        ProgressAction = "Benutzer " & intCountCumulative & "/" & intCountMax

                        ProgressStep(1)
                    Loop
                    ProgressAction = String.Empty

                    ' On cancel, running the stored DELETE again removes the rows already written
                    ' by earlier batch flushes, and RejectChanges drops those still pending in
                    ' sqlTable, so the table ends empty instead of partly filled.
                    If Canceled Then
                        Action = "Abbruch..."
                        'Cache zurücknehmen
                        sqlCommand.ExecuteNonQuery()
                        sqlTable.RejectChanges()

                        booSuccess = False
                    End If

                    ' This must come after the Canceled check, because the AllowCancel setter
                    ' resets Canceled to False.
                    AllowCancel = False

                    ProgressFinish()

                End If

                Action = "Datenbankaktualisierung ..."
                ' Writes the rows left over since the last batch; after a cancel nothing is
                ' pending, so nothing is written.
                UpdateDB(sqlAdapter, sqlTable)

                'aufräumen
                ClearObject(sqlAdapter)
                ClearObject(sqlBuilder)
                ClearObject(sqlCommand)
                ClearObject(sqlTable)
                ClearObject(sqlRow)
            Else
                ' On a non-successful Status, DialogResult is set to Abort in addition to the
                ' message.
                MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                DialogResult = Windows.Forms.DialogResult.Abort
                booSuccess = False
            End If

            ' Clears all three step labels. It is reached only when a reply arrived; on the
            ' Nothing branch step 2 stays lit until ProcessIssue resets it.
            SetStep(0)

            wsDakapo = Nothing
            xmlMessage = Nothing
            xmlResponse = Nothing
            xmlRequest = Nothing
            xmlData = Nothing
            xmlLoop = Nothing
            xmlItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Downloads the reference data for one group and merges it into TE_Arten, TE_Gruppen, TE_SE,
    ''' TE_Stadium_Verhalten, TE_Synonyme and TE_Synonymtypen. The reply's Antwort holds one block
    ''' per table, and each block's Typ selects the case below. Art rows are updated or inserted by
    ''' ID, while the other tables only gain rows not already present; nothing is deleted.
    ''' </summary>
    Private Sub DownloadGroup(ByRef booSuccess As Boolean)
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo
        Dim xmlMessage, xmlResponse As Xml.XmlDocument
        Dim xmlRequest, xmlData, xmlLoop, xmlItem As Xml.XmlElement
        Dim sqlAdapter As SqlServerCe.SqlCeDataAdapter
        Dim sqlBuilder As SqlServerCe.SqlCeCommandBuilder
        Dim sqlRow As DataRow
        Dim sqlRowView As DataRowView
        Dim sqlView As DataView
        Dim sqlTable As DataTable

        'Debug
        Dim intCount As Integer
        Dim intCountMax As Integer
        Dim intCountCumulative As Integer

        SetStep(1)

        'Frage zusammenstellen
        Action = "Erstellung der Anfrage..."
        xmlMessage = CreateMessage("Download")

        'Benutzer basisdaten. 
        xmlData = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Benutzer").Item(0)
        ' Credentials from UserLogin and UserPasswort go on the Benutzer element.
        xmlData.SetAttribute("Login", UserLogin)
        xmlData.SetAttribute("Passwort", UserPasswort)

        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)
        xmlData = xmlMessage.CreateElement("Daten")
        xmlData.SetAttribute("Typ", "Gruppe")
        xmlRequest.AppendChild(xmlData)

        xmlRequest = xmlData
        xmlData = xmlMessage.CreateElement("Datensatz")
        ' Me.xmlData is the form's field, which the local xmlData shadows. The group name is the
        ' Name attribute of the first child of the document's first node, so the caller must place
        ' the selected group there.
        xmlData.SetAttribute("Name", CType(Me.xmlData.FirstChild.FirstChild, Xml.XmlElement).GetAttribute("Name"))
        xmlRequest.AppendChild(xmlData)

        'Verschickung
        Action = "Versand der Nachricht..."
        SetStep(2)
        xmlResponse = Transfer(wsDakapo, xmlMessage)

        If xmlResponse Is Nothing Then
            MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
            booSuccess = False
        Else
            'Daten erhalten, verteilen, speichern
            Action = "Nachricht empfangen..."
            xmlRequest = CType(xmlResponse.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

            If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then

                ' Steps from Antwort to its first child; the loop visits each sibling block in
                ' order, and a block whose Typ matches no case is passed over.
                xmlRequest = xmlRequest.FirstChild

                SetStep(3)
                Try
                    Do While Not xmlRequest Is Nothing

                        Select Case xmlRequest.GetAttribute("Typ")

                            Case "Art"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Arten", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("Arten Tabelle")
                                sqlAdapter.Fill(sqlTable)
                                ' The view over the filled table serves lookups: each entry sets
                                ' RowFilter to find an existing row in memory instead of querying
                                ' the database.
                                sqlView = New DataView(sqlTable)

                                Action = "Aktualisiere Arten ..."
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    ' ArtID "17" gives the filter "ID=17". A match is updated in
                                    ' place through the view; otherwise a row is inserted with the
                                    ' ID parsed as Integer, and a non-numeric ArtID then throws
                                    ' into the Catch below.
                                    sqlView.RowFilter = "ID=" & xmlData.GetAttribute("ArtID")
                                    If sqlView.Count > 0 Then
                                        'Update
                                        sqlRowView = sqlView(0)
                                        sqlRowView.Item("NameDeutsch") = xmlData.GetAttribute("NameDeutsch")
                                        sqlRowView.Item("NameLatein") = xmlData.GetAttribute("NameLatein")
                                        sqlRowView.Item("SE") = xmlData.GetAttribute("SE")
                                    Else
                                        'Insert
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("ID") = Integer.Parse(xmlData.GetAttribute("ArtID"))
                                        sqlRow.Item("NameDeutsch") = xmlData.GetAttribute("NameDeutsch")
                                        sqlRow.Item("NameLatein") = xmlData.GetAttribute("NameLatein")
                                        sqlRow.Item("SE") = xmlData.GetAttribute("SE")
                                        sqlTable.Rows.Add(sqlRow)
                                    End If

                                    intCount += 1
                                    ProgressStep(1)
                                    ' Updates and inserts both count toward the batch size here.
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "Art " & intCountCumulative & "/" & intCountMax
                                Next
                                ProgressFinish()
                                ClearObject(sqlView)
                                ClearObject(sqlRowView)
                                ' Final flush for this block before its adapter and table are
                                ' cleared; each block opens its own adapter, so rows never cross
                                ' tables.
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                            Case "Gruppe"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Gruppen", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("Gruppen Tabelle")
                                sqlAdapter.Fill(sqlTable)

                                'anpassen
                                Action = "Aktualisiere Gruppen ..."
                                sqlView = New DataView(sqlTable)
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    'Existenz
                                    sqlView.RowFilter = "Text='" & SQLDataString(xmlData.GetAttribute("Name")) & "'"

                                    If sqlView.Count = 0 Then
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("Text") = xmlData.GetAttribute("Name")
                                        sqlTable.Rows.Add(sqlRow)

                                        ' Only inserts count toward the batch size here, so
                                        ' entries already present never trigger a flush.
                                        intCount += 1
                                    End If

                                    ProgressStep(1)
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "Gruppe " & intCountCumulative & "/" & intCountMax
                                Next
                                ClearObject(sqlView)
                                ProgressFinish()
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                            Case "SE"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_SE", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("SE Tabelle")
                                sqlAdapter.Fill(sqlTable)

                                'anpassen
                                Action = "Systematische Einheiten ..."
                                sqlView = New DataView(sqlTable)
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    'Existenz
                                    sqlView.RowFilter = "(Name='" & SQLDataString(xmlData.GetAttribute("Name")) _
                                        & "') AND (Gruppe='" & SQLDataString(xmlData.GetAttribute("Gruppe")) & "')"

                                    ' An SE entry is new only if no row has both the same Name and
                                    ' the same Gruppe; the same name under another group is
                                    ' inserted.
                                    If sqlView.Count = 0 Then
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("Name") = xmlData.GetAttribute("Name")
                                        sqlRow.Item("Gruppe") = xmlData.GetAttribute("Gruppe")
                                        sqlTable.Rows.Add(sqlRow)

                                        intCount += 1
                                    End If

                                    ProgressStep(1)
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "SE " & intCountCumulative & "/" & intCountMax
                                Next
                                ClearObject(sqlView)
                                ProgressFinish()
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                            Case "Stadium_Verhalten"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Stadium_Verhalten", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("Stadium & Verhalten Tabelle")
                                sqlAdapter.Fill(sqlTable)

                                'anpassen
                                Action = "Stadium & Verhalten ..."
                                sqlView = New DataView(sqlTable)
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    'Existenz
                                    sqlView.RowFilter = "(Stadium='" & SQLDataString(xmlData.GetAttribute("Stadium")) _
                                        & "') AND (Verhalten='" & SQLDataString(xmlData.GetAttribute("Verhalten")) & "') AND (SE='" & SQLDataString(xmlData.GetAttribute("SE")) & "')"

                                    ' Uniqueness here is the triple Stadium, Verhalten and SE, all
                                    ' compared as quoted text.
                                    If sqlView.Count = 0 Then
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("Stadium") = xmlData.GetAttribute("Stadium")
                                        sqlRow.Item("Verhalten") = xmlData.GetAttribute("Verhalten")
                                        sqlRow.Item("SE") = xmlData.GetAttribute("SE")
                                        sqlTable.Rows.Add(sqlRow)

                                        intCount += 1
                                    End If

                                    ProgressStep(1)
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "Verhalten " & intCountCumulative & "/" & intCountMax
                                Next
                                ClearObject(sqlView)
                                ProgressFinish()
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                            Case "Synonym"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Synonyme", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("Synonyme Tabelle")
                                sqlAdapter.Fill(sqlTable)

                                'anpassen
                                Action = "Aktualisiere Synonyme ..."
                                sqlView = New DataView(sqlTable)
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    'Existenz
                                    sqlView.RowFilter = "(Text='" & SQLDataString(xmlData.GetAttribute("Synonym")) _
                                        & "') AND (Synonymtyp='" & SQLDataString(xmlData.GetAttribute("Synonymtyp")) _
                                        & "') AND (ArtID=" & SQLDataString(xmlData.GetAttribute("ArtID")) & ")"

                                    ' Synonyms are matched on Text, Synonymtyp and ArtID; ArtID
                                    ' goes into the filter unquoted as a number, while the other
                                    ' two are quoted.
                                    If sqlView.Count = 0 Then
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("Text") = xmlData.GetAttribute("Synonym")
                                        sqlRow.Item("Synonymtyp") = xmlData.GetAttribute("Synonymtyp")
                                        sqlRow.Item("ArtID") = Integer.Parse(xmlData.GetAttribute("ArtID"))
                                        sqlTable.Rows.Add(sqlRow)
                                    End If

                                    ' Unlike the other insert-only blocks, every entry counts
                                    ' here, including duplicates that were skipped, so flushes
                                    ' follow the number of entries processed.
                                    intCount += 1
                                    ProgressStep(1)
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "Synonym " & intCountCumulative & "/" & intCountMax
                                Next
                                ClearObject(sqlView)
                                ProgressFinish()
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                            Case "Synonymtyp"
                                intCount = 0

                                Action = "Verbindung zur Datenbank..."
                                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Synonymtypen", DBConnection)
                                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                                sqlTable = New DataTable("Synonymtypen Tabelle")
                                sqlAdapter.Fill(sqlTable)

                                'anpassen
                                Action = "Aktualisiere Synonymtypen ..."
                                sqlView = New DataView(sqlTable)
                                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                                intCountMax = xmlRequest.ChildNodes.Count
                                intCountCumulative = 0
                                For Each xmlData In xmlRequest.ChildNodes
                                    'Existenz
                                    sqlView.RowFilter = "Name='" & SQLDataString(xmlData.GetAttribute("Name")) & "'"
                                    ' Synonymtypen are matched by Name alone.
                                    If sqlView.Count = 0 Then
                                        sqlRow = sqlTable.NewRow
                                        sqlRow.Item("Name") = xmlData.GetAttribute("Name")
                                        sqlTable.Rows.Add(sqlRow)

                                        intCount += 1
                                    End If

                                    ProgressStep(1)
                                    If intCount >= cnstDBChangesBeforeCommit Then
                                        UpdateDB(sqlAdapter, sqlTable)
                                        intCount = 0
                                    End If

                                    intCountCumulative += 1
                                    ProgressAction = "Synonymtyp " & intCountCumulative & "/" & intCountMax
                                Next
                                ClearObject(sqlView)
                                ProgressFinish()
                                UpdateDB(sqlAdapter, sqlTable)
                                ClearObject(sqlAdapter)
                                ClearObject(sqlBuilder)
                                ClearObject(sqlTable)
                                ClearObject(sqlRow)

                        End Select

                        ' The next block is taken only after the current one has been flushed and
                        ' its adapter cleared, so each table is written completely before the next
                        ' starts.
                        xmlRequest = xmlRequest.NextSibling
                        ProgressAction = String.Empty
                    Loop
                Catch ex As Exception
                    ' Any exception from a block, such as a failed Integer.Parse, ends the whole
                    ' loop; blocks already flushed stay in the database, and the message shows
                    ' only the exception type. SqlCe errors raised inside UpdateDB are shown there
                    ' and don't arrive here.
                    MsgBox("Fehler beim Datenbankupdate (" & ex.GetType.ToString & "). Bitte versuchen Sie es erneut.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Datenbankupdate...")
                    booSuccess = False
                End Try
            Else
                MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                DialogResult = Windows.Forms.DialogResult.Abort
                booSuccess = False
            End If

            SetStep(0)

            ClearObject(wsDakapo)
            ClearObject(xmlMessage)
            ClearObject(xmlResponse)
            ClearObject(xmlRequest)
            ClearObject(xmlData)
            ClearObject(xmlLoop)
            ClearObject(xmlItem)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the group list and replaces the contents of the form's document with a Gruppenliste
    ''' element holding copies of the returned entries, which the caller reads from its own document
    ''' after ProcessIssue. Nothing is written to the database.
    ''' </summary>
    Private Sub DownloadGroupList(ByRef booSuccess As Boolean)
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo
        Dim xmlMessage, xmlResponse As Xml.XmlDocument
        Dim xmlRequest, xmlData, xmlList, xmlLoop As Xml.XmlElement

        Dim intIndex, intCount As Integer

        SetStep(1)

        'Frage zusammenstellen
        Action = "Erstellung der Anfrage..."
        xmlMessage = CreateMessage("Download")
        xmlData = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Benutzer").Item(0)
        xmlData.SetAttribute("Login", UserLogin)
        xmlData.SetAttribute("Passwort", UserPasswort)
        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)
        xmlData = xmlMessage.CreateElement("Daten")
        xmlData.SetAttribute("Typ", "Gruppenliste")
        xmlRequest.AppendChild(xmlData)

        'Verschickung
        Action = "Versand der Nachricht..."
        SetStep(2)
        xmlResponse = Transfer(wsDakapo, xmlMessage)

        If xmlResponse Is Nothing Then
            MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
            booSuccess = False
        Else
            'Daten erhalten, verteilen, speichern
            Action = "Nachricht empfangen..."
            xmlRequest = CType(xmlResponse.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

            If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then

                Action = "Verarbeite Liste ..."
                ' Takes the first Daten element under Antwort; its children are the list entries.
                xmlRequest = xmlRequest.GetElementsByTagName("Daten").Item(0)

                ' An XmlDocument holds only one document element, so the old first node is removed
                ' before the new Gruppenliste root is appended; the caller's document must
                ' therefore have a first node.
                Me.xmlData.RemoveChild(Me.xmlData.FirstChild)

                xmlList = Me.xmlData.CreateElement("Gruppenliste")
                Me.xmlData.AppendChild(xmlList)

                intIndex = xmlRequest.ChildNodes.Count
                intCount = 0
                For Each xmlData In xmlRequest.ChildNodes
                    ' ImportNode with deep set to True copies each entry and its children into the
                    ' form's document, since nodes owned by the reply document can't be appended
                    ' there directly.
                    xmlList.AppendChild(Me.xmlData.ImportNode(xmlData, True))
                    intCount += 1
                    ProgressAction = "Gruppe " & intCount & "/" & intIndex
                Next

                ProgressAction = String.Empty

            Else
                ' A failed list request shows the message but, unlike the other operations, leaves
                ' DialogResult unchanged.
                MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                booSuccess = False
            End If

            SetStep(0)

            ClearObject(wsDakapo)
            ClearObject(xmlMessage)
            ClearObject(xmlResponse)
            ClearObject(xmlRequest)
            ClearObject(xmlData)
            ClearObject(xmlList)
            ClearObject(xmlLoop)
        End If
    End Sub

    ''' <summary>
    ''' Downloads one project. The project number from the form's document is sent, the reply's
    ''' title updates or creates the matching TE_Projekte rows, and the reply's Fundorte are merged
    ''' into TE_Fundorte by ID. Existing rows are only updated or added to, never removed.
    ''' </summary>
    Private Sub DownloadProject(ByRef booSuccess As Boolean)
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo
        Dim xmlMessage, xmlResponse As Xml.XmlDocument
        Dim xmlRequest, xmlData, xmlLoop, xmlItem As Xml.XmlElement
        Dim intProjekt As Integer
        Dim sqlAdapter As SqlServerCe.SqlCeDataAdapter
        Dim sqlBuilder As SqlServerCe.SqlCeCommandBuilder
        Dim sqlCommand As SqlServerCe.SqlCeCommand
        Dim sqlRow As DataRow
        Dim sqlRowView As DataRowView
        Dim sqlView As DataView
        Dim sqlTable As DataTable
        Dim strName As String

        'Debug
        Dim intCount As Integer
        Dim intCountMax As Integer
        Dim intCountCumulative As Integer

        ' This is read before anything is shown or sent; a missing or non-numeric Nr makes
        ' Integer.Parse throw out of this method, since the line lies outside any Try.
        intProjekt = Integer.Parse(CType(Me.xmlData.FirstChild.FirstChild, Xml.XmlElement).GetAttribute("Nr"))

        SetStep(1)

        'Frage zusammenstellen
        Action = "Erstellung der Anfrage..."
        xmlMessage = CreateMessage("Download")

        'Benutzer basisdaten. 
        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Benutzer").Item(0)
        xmlRequest.SetAttribute("Login", UserLogin)
        xmlRequest.SetAttribute("Passwort", UserPasswort)

        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)
        xmlData = xmlMessage.CreateElement("Daten")
        xmlData.SetAttribute("Typ", "Projekt")
        xmlRequest.AppendChild(xmlData)

        xmlRequest = xmlData
        xmlData = xmlMessage.CreateElement("Datensatz")
        xmlData.SetAttribute("Nr", intProjekt.ToString)
        xmlRequest.AppendChild(xmlData)

        'Verschickung
        Action = "Versand der Nachricht..."
        SetStep(2)
        xmlResponse = Transfer(wsDakapo, xmlMessage)

        If xmlResponse Is Nothing Then
            MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
            booSuccess = False
        Else
            'Daten erhalten, verteilen, speichern
            Action = "Nachricht empfangen..."
            xmlRequest = CType(xmlResponse.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

            If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then
                ' The first child under Antwort carries the project's Title attribute.
                strName = CType(xmlRequest.FirstChild, Xml.XmlElement).GetAttribute("Title")
                ' xmlRequest now points three levels below Antwort; its children are the Fundorte
                ' entries read in the loop further down.
                xmlRequest = xmlRequest.FirstChild.FirstChild.FirstChild


                'Datenbank
                Action = "Verbindung zur Datenbank..."
                intCount = 0

                SetStep(3)

                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Projekte", DBConnection)
                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                sqlTable = New DataTable("Projekte Tabelle")
                sqlAdapter.Fill(sqlTable)

                Action = "Aktualisiere Projekte ..."
                ' The filter compares Nr with a quoted value, e.g. project 42 gives "Nr = '42'";
                ' every matching row gets the new title, and if there is none one row is inserted.
                sqlView = New DataView(sqlTable, "Nr = '" & intProjekt & "'", "Nr ASC", DataViewRowState.CurrentRows)
                If sqlView.Count > 0 Then
                    For Each sqlRowView In sqlView
                        sqlRowView.Item("Text") = strName
                    Next
                Else
                    sqlRow = sqlTable.NewRow
                    sqlRow.Item("Nr") = intProjekt
                    sqlRow.Item("Text") = strName
                    sqlTable.Rows.Add(sqlRow)
                End If
                ' The project row is written on its own before the Fundorte adapter is created.
                UpdateDB(sqlAdapter, sqlTable)

                ClearObject(sqlAdapter)
                ClearObject(sqlRow)
                ClearObject(sqlRowView)
                ClearObject(sqlTable)
                ClearObject(sqlView)
                ClearObject(sqlCommand)
                ClearObject(sqlBuilder)

                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Fundorte", DBConnection)
                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                sqlTable = New DataTable("Fundorte Tabelle")
                sqlAdapter.Fill(sqlTable)

                'anpassen
                sqlView = New DataView(sqlTable)
                Action = "Aktualisiere Fundorte ..."
                ProgressInit(0, xmlRequest.ChildNodes.Count, 0)
                intCountMax = xmlRequest.ChildNodes.Count
                intCountCumulative = 0
                For Each xmlData In xmlRequest.ChildNodes
                    ' Fundorte are keyed by FundortID: a match has its ProjektNr and Text
                    ' replaced, otherwise a row is inserted with the parsed ID.
                    sqlView.RowFilter = "ID=" & xmlData.GetAttribute("FundortID")
                    If sqlView.Count > 0 Then
                        'Update
                        sqlRowView = sqlView(0)
                        sqlRowView.Item("ProjektNr") = intProjekt
                        sqlRowView.Item("Text") = xmlData.GetAttribute("Ort")
                    Else
                        'Insert
                        sqlRow = sqlTable.NewRow
                        sqlRow.Item("ID") = Integer.Parse(xmlData.GetAttribute("FundortID"))
                        sqlRow.Item("ProjektNr") = intProjekt
                        sqlRow.Item("Text") = xmlData.GetAttribute("Ort")
                        sqlTable.Rows.Add(sqlRow)
                    End If

                    ' Updates and inserts both count toward the batch size.
                    intCount += 1
                    ProgressStep(1)
                    If intCount >= cnstDBChangesBeforeCommit Then
                        UpdateDB(sqlAdapter, sqlTable)
                        intCount = 0
                    End If

                    intCountCumulative += 1
                    ProgressAction = "Fundort " & intCountCumulative & "/" & intCountMax
                Next

                ProgressAction = String.Empty
                ProgressFinish()
                ' Writes the changes left since the last full batch.
                UpdateDB(sqlAdapter, sqlTable)

                'aufräumen
                ClearObject(sqlAdapter)
                ClearObject(sqlRow)
                ClearObject(sqlRowView)
                ClearObject(sqlTable)
                ClearObject(sqlView)
                ClearObject(sqlCommand)
                ClearObject(sqlBuilder)

            Else
                MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                DialogResult = Windows.Forms.DialogResult.Abort
                booSuccess = False
            End If

            SetStep(0)

            ClearObject(wsDakapo)
            ClearObject(xmlMessage)
            ClearObject(xmlResponse)
            ClearObject(xmlRequest)
            ClearObject(xmlData)
            ClearObject(xmlLoop)
            ClearObject(xmlItem)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the project list and replaces the root of the form's document with a Projektliste
    ''' element holding imported copies of the returned entries; there is no database access.
    ''' </summary>
    Private Sub DownloadProjectList(ByRef booSuccess As Boolean)
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo
        Dim xmlMessage, xmlResponse As Xml.XmlDocument
        Dim xmlRequest, xmlData, xmlList, xmlLoop As Xml.XmlElement
        Dim intIndex, intCount As Integer

        SetStep(1)

        'Frage zusammenstellen
        Action = "Erstellung der Anfrage..."
        xmlMessage = CreateMessage("Download")
        xmlData = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Benutzer").Item(0)
        xmlData.SetAttribute("Login", UserLogin)
        xmlData.SetAttribute("Passwort", UserPasswort)
        xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)
        xmlData = xmlMessage.CreateElement("Daten")
        xmlData.SetAttribute("Typ", "Projektliste")
        xmlRequest.AppendChild(xmlData)

        'Verschickung
        Action = "Versand der Nachricht..."
        SetStep(2)
        xmlResponse = Transfer(wsDakapo, xmlMessage)

        If xmlResponse Is Nothing Then
            MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
            booSuccess = False
        Else
            'Daten erhalten, verteilen, speichern
            Action = "Nachricht empfangen..."
            xmlRequest = CType(xmlResponse.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

            If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then

                Action = "Verarbeite Liste ..."
                xmlRequest = xmlRequest.GetElementsByTagName("Daten").Item(0)

                ' As in DownloadGroupList, the existing root must go before the new one is
                ' appended, because a document holds a single root.
                Me.xmlData.RemoveChild(Me.xmlData.FirstChild)

                xmlList = Me.xmlData.CreateElement("Projektliste")
                Me.xmlData.AppendChild(xmlList)

                intIndex = xmlRequest.ChildNodes.Count
                intCount = 0
                For Each xmlData In xmlRequest.ChildNodes
                    xmlList.AppendChild(Me.xmlData.ImportNode(xmlData, True))
                    intCount += 1
                    ProgressAction = "Projekt " & intCount & "/" & intIndex
                Next

            Else
                MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                booSuccess = False
            End If

            SetStep(0)

            ClearObject(wsDakapo)
            ClearObject(xmlMessage)
            ClearObject(xmlResponse)
            ClearObject(xmlRequest)
            ClearObject(xmlData)
            ClearObject(xmlList)
            ClearObject(xmlLoop)
        End If
    End Sub

#End Region

#Region "Änderungen lokal anwenden"

    ''' <summary>
    ''' Uploads every locally stored Kartierbogen, one request per sheet, each carrying the sheet
    ''' row and all TE_Beobachtungen rows linked to it by Kartierbogen=ID. Only after the server
    ''' replies with Status "Erfolgreich" are that sheet's and its observations' backup files and
    ''' rows deleted, so a sheet stays stored until confirmed. The first failure stops the loop;
    ''' after an Exit For, the sheets already confirmed are still written out as deleted.
    ''' </summary>
    Private Sub UploadData(ByRef booSuccess As Boolean)
        Dim intCountsqlPerform As Integer
        Dim intCount As Integer
        Dim intCountMax As Integer
        Dim intCountCumulative As Integer
        Dim sqlAdapter As SqlServerCe.SqlCeDataAdapter
        Dim sqlBuilder As SqlServerCe.SqlCeCommandBuilder
        Dim sqlRow As DataRow
        Dim sqlTable As DataTable
        Dim sqlAdapter2 As SqlServerCe.SqlCeDataAdapter
        Dim sqlBuilder2 As SqlServerCe.SqlCeCommandBuilder
        Dim sqlRow2 As DataRow
        Dim sqlTable2 As DataTable
        Dim wsDakapo As New Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo

        Dim xmlRequest, xmlEntry, xmlData, xmlResponse As Xml.XmlElement

        Dim xmlMessage, xmlDokument As Xml.XmlDocument

        Dim aryRows, aryTable As ArrayList

        Try
            ' Tabellen
            sqlAdapter2 = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Kartierboegen ORDER BY ID ASC", DBConnection)
            sqlBuilder2 = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter2)
            sqlTable2 = New DataTable("Kartierboegen")

            'Tabellen füllen
            sqlAdapter2.Fill(sqlTable2)

            ' Progress counts sheets, e.g. 4 sheets give a bar from 0 to 4 stepped once per sheet.
            ProgressInit(0, sqlTable2.Rows.Count, 0)

            intCountMax = sqlTable2.Rows.Count
            intCountCumulative = 0

            intCount = 0

            ' The rows are copied into an ArrayList because the loop deletes rows and flushes them
            ' with UpdateDB, which removes deleted rows from sqlTable2.Rows and would break an
            ' enumeration of that collection.
            aryTable = New ArrayList
            For Each sqlRow2 In sqlTable2.Rows
                aryTable.Add(sqlRow2)
            Next

            For Each sqlRow2 In aryTable

                'Senden
                SetStep(1)
                Action = "Erstellung der Anfrage..."
                ' Each sheet gets a fresh envelope; only the wsDakapo proxy is shared across
                ' iterations.
                xmlDokument = CreateMessage("Upload")
                xmlData = CType(xmlDokument.FirstChild, Xml.XmlElement).GetElementsByTagName("Benutzer").Item(0)
                xmlData.SetAttribute("Login", UserLogin)
                xmlData.SetAttribute("Passwort", UserPasswort)
                xmlRequest = CType(xmlDokument.FirstChild, Xml.XmlElement).GetElementsByTagName("Anfrage").Item(0)
                xmlData = xmlDokument.CreateElement("Daten")
                xmlData.SetAttribute("Typ", "Kartierbogen")
                xmlRequest.AppendChild(xmlData)

                Action = "Zusammenstellung..."
                xmlRequest = xmlData

                ' xmlResponse is an element of the outgoing message here, not a reply: it is the
                ' sheet's Datensatz, filled from the TE_Kartierboegen row.
                xmlResponse = xmlDokument.CreateElement("Datensatz")
                xmlResponse.SetAttribute("Bemerkung", sqlRow2.Item("Bemerkung"))
                xmlResponse.SetAttribute("Datum", sqlRow2.Item("Datum"))
                xmlResponse.SetAttribute("Fundort", sqlRow2.Item("Fundort"))
                xmlResponse.SetAttribute("Gruppe", sqlRow2.Item("Gruppe"))
                xmlResponse.SetAttribute("Mitarbeiter", sqlRow2.Item("Mitarbeiter"))
                xmlResponse.SetAttribute("Projekt", sqlRow2.Item("Projekt"))
                xmlResponse.SetAttribute("Vorlaeufig", sqlRow2.Item("Vorlaeufig"))
                xmlRequest.AppendChild(xmlResponse)

                ' Observations nest inside the sheet's Datensatz under their own Daten element
                ' with Typ="Beobachtung".
                xmlData = xmlDokument.CreateElement("Daten")
                xmlData.SetAttribute("Typ", "Beobachtung")
                xmlResponse.AppendChild(xmlData)


                ' The sheet ID is concatenated into the query, e.g. ID 7 gives WHERE
                ' (Kartierbogen=7), and the rows come back in ID order.
                sqlAdapter = New SqlServerCe.SqlCeDataAdapter("SELECT * FROM TE_Beobachtungen WHERE (Kartierbogen=" & sqlRow2.Item("ID") & ") ORDER BY ID ASC", DBConnection)
                sqlBuilder = New SqlServerCe.SqlCeCommandBuilder(sqlAdapter)
                sqlTable = New DataTable("Beobachtungen")

                'Tabellen füllen
                sqlAdapter.Fill(sqlTable)
                For Each sqlRow In sqlTable.Rows
                    xmlEntry = xmlDokument.CreateElement("Datensatz")
                    xmlEntry.SetAttribute("Anzahl", sqlRow.Item("Anzahl"))
                    xmlEntry.SetAttribute("ArtID", sqlRow.Item("ArtID"))
                    xmlEntry.SetAttribute("Datum", sqlRow.Item("Datum"))
                    xmlEntry.SetAttribute("Fundort", sqlRow.Item("Fundort"))
                    xmlEntry.SetAttribute("Gruppe", sqlRow.Item("Gruppe"))
                    xmlEntry.SetAttribute("Mitarbeiter", sqlRow.Item("Mitarbeiter"))
                    ' Column and attribute names differ in three places: ProjektNr is sent as
                    ' Projekt, Vorlaeufiger_Beschreibung as VorBeschreibung and
                    ' Vorlaeufiger_Fundort as VorFundort.
                    xmlEntry.SetAttribute("Projekt", sqlRow.Item("ProjektNr"))
                    xmlEntry.SetAttribute("SE", sqlRow.Item("SE"))
                    xmlEntry.SetAttribute("Sonstiges", sqlRow.Item("Sonstiges"))
                    xmlEntry.SetAttribute("Stadium", sqlRow.Item("Stadium"))
                    xmlEntry.SetAttribute("Verhalten", sqlRow.Item("Verhalten"))
                    xmlEntry.SetAttribute("VorBeschreibung", sqlRow.Item("Vorlaeufiger_Beschreibung"))
                    xmlEntry.SetAttribute("VorFundort", sqlRow.Item("Vorlaeufiger_Fundort"))
                    xmlData.AppendChild(xmlEntry)
                Next

                'Verschickung
                Action = "Versand der Nachricht..."
                SetStep(2)
                xmlMessage = Transfer(wsDakapo, xmlDokument)

                ' A transfer failure stops the loop at once; Exit For also skips this sheet's
                ' progress step and adapter cleanup.
                If xmlMessage Is Nothing Then
                    MsgBox("Fehler bei Übermittlung!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Übermittlung")
                    booSuccess = False
                    Exit For
                Else
                    '"Antwort"
                    Action = "Nachricht empfangen..."
                    xmlRequest = CType(xmlMessage.FirstChild, Xml.XmlElement).GetElementsByTagName("Antwort").Item(0)

                    ' Only a successful reply starts local deletion; any other Status ends the
                    ' remaining uploads.
                    If xmlRequest.GetAttribute("Status") = "Erfolgreich" Then

                        'aktualisieren
                        Action = "Aktualisierung..."
                        SetStep(3)
                        Try

                            'Backup löschen
                            'debug
                            TraceInformation("FormConnect.UploadData", "Delete Kartierbogen: ID " & sqlRow2.Item("ID") & " -> " & PathBackup & "Kartierbogen_" & sqlRow2.Item("ID") & ".xml")
                            ' The backup name is PathBackup followed by "Kartierbogen_", the ID
                            ' and ".xml", e.g. ID 7 gives "Kartierbogen_7.xml"; the file is
                            ' removed before the row.
                            System.IO.File.Delete(PathBackup & "Kartierbogen_" & sqlRow2.Item("ID") & ".xml")

                            'löschen
                            sqlRow2.Delete()

                            ' Sheet deletions are counted across all sheets and flushed to
                            ' TE_Kartierboegen in batches; the remainder is written by the final
                            ' UpdateDB after the loop.
                            intCount += 1
                            If intCount >= cnstDBChangesBeforeCommit Then
                                UpdateDB(sqlAdapter2, sqlTable2)
                                intCount = 0
                            End If

                            ' Another snapshot, because UpdateDB inside the loop below removes
                            ' deleted rows from sqlTable.Rows.
                            aryRows = New ArrayList
                            For Each sqlRow In sqlTable.Rows
                                aryRows.Add(sqlRow)
                            Next


                            intCountsqlPerform = 0

                            For Each sqlRow In aryRows
                                'Backup löschen
                                'debug
                                TraceInformation("FormConnect.UploadData", "Delete Beobachtung: ID " & sqlRow.Item("ID") & " -> " & PathBackup & "Beobachtung_" & sqlRow.Item("ID") & ".xml")
                                ' Observation backups follow the same rule with the prefix
                                ' "Beobachtung_".
                                System.IO.File.Delete(PathBackup & "Beobachtung_" & sqlRow.Item("ID") & ".xml")

                                'löschen
                                sqlRow.Delete()

                                'speichern
                                intCountsqlPerform += 1
                                ' Observation deletions use their own counter, which starts at 0
                                ' for every sheet; the UpdateDB after the loop writes the rest, so
                                ' all of a sheet's observations are gone from the database before
                                ' the next sheet is sent.
                                If intCountsqlPerform >= cnstDBChangesBeforeCommit Then
                                    UpdateDB(sqlAdapter, sqlTable)
                                    intCountsqlPerform = 0
                                End If

                            Next
                            UpdateDB(sqlAdapter, sqlTable)

                            'aufräumen

                            ClearObject(aryRows)

                        Catch ex As SqlServerCe.SqlCeException
                            ' Both catches stop the remaining uploads; a sheet row marked deleted
                            ' before the failure is still written by the final UpdateDB after the
                            ' loop.
                            TraceError("FormConnect.UploadData()", ex)
                            MsgBox("Datenbank-Exception: """ & ex.Message & """", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Datenbankfehler...")
                            booSuccess = False
                            Exit For
                        Catch ex As Exception
                            TraceError("FormConnect.UploadData()", ex)
                            MsgBox("Ausnahmefehler beim Löschen der Backups (" & ex.Message & ")", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Fehler...")
                            booSuccess = False
                            Exit For
                        End Try

                    Else
                        ' Besides the message, a rejected upload sets DialogResult to Abort and
                        ' stops the remaining sheets.
                        MsgBox("Anfrage fehlgeschlagen!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Anfrage...")
                        DialogResult = Windows.Forms.DialogResult.Abort
                        booSuccess = False
                        Exit For
                    End If
                    ' Reached only after a sheet has been confirmed and its local data removed.
                    ClearObject(sqlAdapter)
                    ClearObject(sqlBuilder)
                    ClearObject(sqlTable)

                End If
                ' One step per completed sheet, so the bar reaches its maximum only when every
                ' sheet went through.
                ProgressStep(1)
                SetStep(0)

                intCountCumulative += 1
                ProgressAction = "Kartierbogen " & intCountCumulative & "/" & intCountMax

            Next

            'aufräumen
            ClearObject(aryTable)

            ProgressAction = String.Empty
            ProgressFinish()

            Action = "Datenbankupdate..."
            ' Writes the sheet deletions left since the last batch; this runs after a normal end
            ' and after an Exit For, but not after an exception that reaches the outer Catch.
            UpdateDB(sqlAdapter2, sqlTable2)

            'aufräumen
            ClearObject(sqlAdapter2)
        Catch ex As Exception

            ' Error tracing
            TraceError("FormConnect.UploadData()", ex)

            'exception
            MsgBox("Fehler beim Versand der Daten!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Fehler...")
            ' The outer Catch takes anything not handled inside, such as errors while reading rows
            ' or building a message; the cleanup below still runs afterwards.
            booSuccess = False

        End Try

        ' erledigt.
        ClearObject(wsDakapo)
        ClearObject(xmlDokument)
        ClearObject(xmlMessage)
        ClearObject(xmlRequest)
        ClearObject(xmlData)
        ClearObject(xmlResponse)
        ClearObject(xmlEntry)
        ClearObject(sqlAdapter2)
        ClearObject(sqlAdapter)
        ClearObject(sqlTable2)
        ClearObject(sqlTable)
        ClearObject(sqlRow2)
        ClearObject(sqlRow)
        ClearObject(sqlBuilder2)
        ClearObject(sqlBuilder)
    End Sub

#End Region

#Region "Shared Functionality"

    ''' <summary>
    ''' Runs after InitializeComponent because the AllowCancel and EnableClose setters touch
    ''' btnCancel and btnClose. With Done still False, setting EnableClose to True leaves Close
    ''' disabled until ProcessIssue finishes.
    ''' </summary>
    Private Sub Init(ByVal Issue As enumConnectIssue, ByVal Data As Xml.XmlDocument)
        AllowCancel = False
        Text = "Dakapo! Mobil"
        EnableClose = True
        emumIssue = Issue
        xmlData = Data
    End Sub

    ''' <summary>
    ''' Hides the bar and its label but leaves their values; ProgressInit sets them again before the
    ''' next use.
    ''' </summary>
    Private Sub ProgressFinish()
        ProgressBar.Visible = False
        lblProgress.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Minimum and Maximum are set before Value, so the value is checked against the new range; for
    ''' a count of 0 all three are 0.
    ''' </summary>
    Private Sub ProgressInit(ByVal intMin As Integer, ByVal intMax As Integer, ByVal intValue As Integer)
        ProgressBar.Minimum = intMin
        ProgressBar.Maximum = intMax
        ProgressBar.Value = intValue
        ProgressBar.Visible = True
        lblProgress.Visible = True
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Advances relative to the current value; loops call it once per entry, so the bar reaches
    ''' Maximum with the last entry.
    ''' </summary>
    Private Sub ProgressStep(ByVal intStep As Integer)
        SetProgress(ProgressBar.Value + intStep)
    End Sub

    Private Sub SetProgress(ByVal intValue As Integer)
        ProgressBar.Value = intValue
        ' Pumping here lets the bar repaint, and lets a pending Cancel click run, after every
        ' step.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lights exactly one task label: lblTaskRequest for 1, lblTaskReceive for 2, lblTaskProcess
    ''' for 3; 0 or any other number disables all three.
    ''' </summary>
    Private Sub SetStep(ByVal intNr As Integer)
        lblTaskRequest.Enabled = (intNr = 1)
        lblTaskReceive.Enabled = (intNr = 2)
        lblTaskProcess.Enabled = (intNr = 3)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sends the request as its OuterXml string to the service's Transfer method and parses the
    ''' returned string into a new document. Any exception, from the call or from LoadXml on a
    ''' malformed reply, is swallowed and Nothing is returned, which every caller checks before
    ''' reading Antwort.
    ''' </summary>
    Private Function Transfer(ByVal wsDakapo As Dorverex.Dakapo.Mobil.WebServiceDakapo.Dakapo, ByVal xmlRequest As Xml.XmlDocument) As Xml.XmlDocument
        Dim xmlResponse As New Xml.XmlDocument
        Dim strResponse, strRequest As String
        Dim err As Exception

        strRequest = xmlRequest.OuterXml

        Try
            ' The URL is taken from PathWebservice on every call, so a changed setting applies to
            ' the next request.
            wsDakapo.Url = PathWebservice
            strResponse = wsDakapo.Transfer(strRequest)
            xmlResponse.LoadXml(strResponse)
        Catch err
            xmlResponse = Nothing
        End Try

        strResponse = String.Empty

        ClearObject(wsDakapo)

        Transfer = xmlResponse
    End Function

    ''' <summary>
    ''' Writes dtTable's pending changes through the adapter's generated commands. A SqlCe error is
    ''' shown in a message box and gives False instead of being rethrown; Action is saved first and
    ''' restored in Finally, so the caller's status text comes back either way.
    ''' </summary>
    Private Function UpdateDB(ByVal daAdapter As SqlServerCe.SqlCeDataAdapter, ByVal dtTable As DataTable) As Boolean
        Dim ex As SqlServerCe.SqlCeException
        Dim strOldAction As String

        strOldAction = Action

        Action = "Datenbankaktualisierung ..."

        Try
            daAdapter.Update(dtTable)
            Return True
        Catch ex
            MsgBox("Datenbank-Exception: """ & ex.Message & """", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Datenbankfehler...")
            Return False
        Finally
            Action = strOldAction
        End Try
    End Function

#End Region

#Region "Externally Callable"

    ''' <summary>
    ''' Lets the owner keep Close disabled even after the work is done; its setter applies the same
    ''' Done And EnableClose rule as the Done setter.
    ''' </summary>
    Public Property EnableClose() As Boolean
        Get
            Return booEnableClose
        End Get
        Set(ByVal Enabled As Boolean)
            booEnableClose = Enabled
            btnClose.Enabled = Done And EnableClose
        End Set
    End Property
    ''' <summary>
    ''' Backing field for EnableClose; it starts False until Init sets the property to True.
    ''' </summary>
    Private booEnableClose As Boolean

    ''' <summary>
    ''' Runs the operation chosen at construction synchronously on the UI thread and returns True
    ''' unless that operation cleared the flag. While it runs, Close is disabled and closing is
    ''' blocked; both are released at the end.
    ''' </summary>
    Public Function ProcessIssue() As Boolean
        Dim booSuccess As Boolean

        ' While this is False, FormConnect_Closing cancels every close request.
        booClosing = False
        booSuccess = True
        Done = False
        AllowCancel = False

        Focus()

        Action = "Vorbereitung..."

        ' An issue value that matches no case runs nothing, and the function returns True.
        Select Case emumIssue

            Case enumConnectIssue.DownloadAccount
                DownloadAccount(booSuccess)

            Case enumConnectIssue.DownloadProject
                DownloadProject(booSuccess)

            Case enumConnectIssue.DownloadProjectList
                DownloadProjectList(booSuccess)

            Case enumConnectIssue.DownloadGroup
                DownloadGroup(booSuccess)

            Case enumConnectIssue.DownloadGroupList
                DownloadGroupList(booSuccess)

            Case enumConnectIssue.UploadData
                UploadData(booSuccess)
        End Select

        SetStep(0)
        Action = "Update beendet."

        ' Re-enables Close, subject to EnableClose, and disables Cancel.
        Done = True
        booClosing = True

        Return booSuccess
    End Function

#End Region

#Region "Event Handlers"

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel is enabled only while AllowCancel is True, which happens only in
        ' DownloadAccount's save loop, so this click only takes effect there, during a DoEvents
        ' call from a setter.
        Canceled = True
    End Sub

    Private Sub FormConnect_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Refuses every close request while ProcessIssue is running, because booClosing is False
        ' for that time.
        e.Cancel = Not booClosing
    End Sub

#End Region

End Class
