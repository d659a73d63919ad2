' Main window of a mobile field-recording program. The user picks a project, then a group, then a
' site or a provisional site name, plus a date, and from that selection opens the entry or change
' dialog, each fed an XML "Parameter" document. The selection lives in the private fields that the
' combobox handlers set, and CheckSelections enables each field only once the one before it has a
' choice. Lists come from a local SQL Server CE database through DBConnection; menu commands
' download projects or groups through FormConnect and FormSelect, refill the combos, and upload
' the collected records. FormDisable and FormEnable bracket every dialog or connection step, and
' the form closes only after a Program menu command sets the closing flag.
Imports System.ComponentModel
Imports System.Xml
Imports System.Data.Common
Imports System.Data.SqlServerCe

Public Class FormMain
  Inherits FormBase

#Region " Windows Form-Designer-Konstruktor "

  ''' <summary>
  ''' InitializeComponent has to run before Init, because Init writes to the labels, text boxes and
  ''' combos that it creates.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    'Diese Aufrufe werden vom Windows Form-Designer benötigt.
    InitializeComponent()

    'Initialisierungen
    Init()


  End Sub

#End Region

  ''' <summary>
  ''' Controls that the latest FormDisable switched off; FormEnable turns exactly these back on, so
  ''' a second FormDisable before FormEnable replaces the list and loses the first record.
  ''' </summary>
  Private arrEnableControls As ArrayList = Nothing
  ''' <summary>
  ''' Stays False until log-off or quit is chosen, so FormMain_Closing cancels every other attempt
  ''' to close the window.
  ''' </summary>
  Private booClosing As Boolean = False
  ''' <summary>
  ''' Number of the selected project, or -1 while the placeholder is selected; it is written
  ''' straight into the site and duplicate-check SQL and sent as ProjektNr.
  ''' </summary>
  Private intProjektNr As Integer
  ''' <summary>
  ''' Empty for the placeholder, "kein" for the provisional-site entry, otherwise the Text attribute
  ''' of the chosen site.
  ''' </summary>
  Private strFundort As String
  Private strGruppe As String
  Private strProjekt As String
  ''' <summary>
  ''' Description of the provisional site, set through FormComment and emptied whenever the
  ''' provisional name text changes.
  ''' </summary>
  Private strVorBeschreibung As String
  ''' <summary>
  ''' These three documents hold the list elements linked to the combo items; the selection handlers
  ''' read Nr and Text back from these elements.
  ''' </summary>
  Private xmlProjekte As XmlDocument
  Private xmlGruppen As XmlDocument
  Private xmlFundorte As XmlDocument

  ''' <summary>
  ''' Builds the same Parameter document as CollectData, minus the Mode attribute and minus the
  ''' duplicate-name confirmation, then shows FormChange modally.
  ''' </summary>
  Private Sub ChangeData()
    Dim xmlChangeInput As New XmlDocument
    Dim xmlParent As XmlElement

    Dim xmlBasis As XmlElement = xmlChangeInput.CreateElement("Parameter")
    xmlChangeInput.AppendChild(xmlBasis)
    'Existenz zum Fundort des Vorfundort
    xmlParent = xmlChangeInput.CreateElement("VorFundortExists")
    ' Boolean.ToString writes "True" or "False", taken from a fresh query on the current
    ' provisional name.
    xmlParent.SetAttribute("Value", ExistsVorFundort.ToString)
    xmlBasis.AppendChild(xmlParent)

    'Projektinformationen
    xmlParent = xmlChangeInput.CreateElement("Projekt")
    xmlParent.SetAttribute("ProjektNr", intProjektNr.ToString)
    xmlParent.SetAttribute("Text", strProjekt)
    xmlBasis.AppendChild(xmlParent)

    'Gruppe
    xmlParent = xmlChangeInput.CreateElement("Gruppe")
    xmlParent.SetAttribute("Text", strGruppe)
    xmlBasis.AppendChild(xmlParent)

    'Fundort
    xmlParent = xmlChangeInput.CreateElement("Fundort")
    xmlParent.SetAttribute("Text", strFundort)
    xmlBasis.AppendChild(xmlParent)

    'Vorfundort
    xmlParent = xmlChangeInput.CreateElement("VorFundort")
    xmlParent.SetAttribute("Text", txtVorFundort.Text)
    xmlBasis.AppendChild(xmlParent)

    'Vorfundortbeschreibung
    xmlParent = xmlChangeInput.CreateElement("VorBeschreibung")
    xmlParent.SetAttribute("Text", strVorBeschreibung)
    xmlBasis.AppendChild(xmlParent)

    'Datum
    xmlParent = xmlChangeInput.CreateElement("Datum")
    xmlParent.SetAttribute("Value", txtDatum.Text)
    xmlBasis.AppendChild(xmlParent)

    '
    'Daten ändern
    '
    FormDisable()
    ' FormDisable before the dialog keeps the main window inert while it is open; FormEnable
    ' afterwards restores only what was enabled before.
    Dim CurrentFormChange As New FormChange(xmlChangeInput)
    Call CurrentFormChange.ShowDialog()
    ClearObject(CurrentFormChange)
    FormEnable()

    '
    'Daten Senden Button einschalten wenn Beobachtungen oder Kartierboegen existieren
    '
    CheckSenden()
  End Sub

  ''' <summary>
  ''' Returns True when the name is unused or the user confirms with OK, and False on Cancel; if the
  ''' database check fails, ExistsVorFundort yields False and this returns True.
  ''' </summary>
  Private Function CheckVorFundort() As Boolean
    '
    'Prüfen ob zu diesem User
    'der gleiche Vorfundort
    'hinzugefügt werden soll
    '
    CheckVorFundort = True
    If ExistsVorFundort() = True Then
      CheckVorFundort = (MsgBox("Diesen vorläufigen Fundort haben sie bereits vergeben!", MsgBoxStyle.OKCancel, "Vorläufiger Fundort...") = MsgBoxResult.Ok)
    End If
  End Function

  ''' <summary>
  ''' COUNT always yields one row, so Read succeeds and the result is True only when
  ''' TE_Beobachtungen has at least one row with an ID; any exception shows a message and returns
  ''' False.
  ''' </summary>
  Private Function CheckBeobachtungen() As Boolean
    '
    'Testen ob Beobachtungen im Memo
    '
    Dim booResult As Boolean = False
    Dim sqlCommand As New System.Data.SqlServerCe.SqlCeCommand("SELECT COUNT(ID) AS Anzahl FROM TE_Beobachtungen", DBConnection)
    Dim sqlReader As System.Data.SqlServerCe.SqlCeDataReader
    Try
      sqlReader = sqlCommand.ExecuteReader
      If sqlReader.Read = True Then
        booResult = sqlReader("Anzahl") > 0
      End If
      sqlReader.Close()
      CheckBeobachtungen = booResult
    Catch exError As Exception
      MsgBox("Datenbankfehler bei Bestandsprüfung", MsgBoxStyle.Critical, "Fehler...")
      Return False
    Finally
      ClearObject(sqlReader)
      ClearObject(sqlCommand)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as CheckBeobachtungen, applied to TE_Kartierboegen.
  ''' </summary>
  Private Function CheckKartierboegen() As Boolean
    '
    'Testen ob Kartierbögen im Memo
    '
    Dim booResult As Boolean = False
    Dim sqlCommand As New System.Data.SqlServerCe.SqlCeCommand("SELECT COUNT(ID) AS Anzahl FROM TE_Kartierboegen", DBConnection)
    Dim sqlReader As System.Data.SqlServerCe.SqlCeDataReader
    Try
      sqlReader = sqlCommand.ExecuteReader
      If sqlReader.Read = True Then
        booResult = sqlReader("Anzahl") > 0
      End If
      sqlReader.Close()
      CheckKartierboegen = booResult
    Catch exError As Exception
      MsgBox("Datenbankfehler bei Bestandsprüfung", MsgBoxStyle.Critical, "Fehler...")
      Return False
    Finally
      ClearObject(sqlReader)
      ClearObject(sqlCommand)
    End Try
  End Function

  ''' <summary>
  ''' Derives every Enabled flag from the selected indices and text lengths, so each event that can
  ''' change them calls it.
  ''' </summary>
  Private Sub CheckSelections()
    '
    'En-/Disable der Felder je nach Vorlage
    '
    cmbGruppe.Enabled = cmbProjekt.SelectedIndex > 0
    lblGruppe.Enabled = cmbGruppe.Enabled
    cmbFundort.Enabled = (cmbGruppe.SelectedIndex > 0) And cmbGruppe.Enabled
    lblFundort.Enabled = cmbFundort.Enabled
    ' Index 1 of cmbFundort is the provisional-site entry added by FillFundorte, so the free-text
    ' name is editable only for that choice.
    txtVorFundort.Enabled = (cmbFundort.SelectedIndex = 1) And cmbFundort.Enabled
    lblVorFundort.Enabled = txtVorFundort.Enabled
    btnVorBeschreibung.Enabled = txtVorFundort.Enabled AndAlso (txtVorFundort.Text.Length > 0)
    ' The date opens either with a non-empty provisional name or with a real site at index 2 or
    ' above; for example, site index 1 with an empty name keeps it disabled.
    txtDatum.Enabled = (txtVorFundort.Enabled And (txtVorFundort.Text.Length > 0)) Or ((cmbFundort.Enabled) And (cmbFundort.SelectedIndex > 1))
    lblDatum.Enabled = txtDatum.Enabled
    ' A full date in the dd-MM-yyyy form that Init writes has 10 characters; entry and change both
    ' require at least that.
    btnChange.Enabled = txtDatum.Enabled And (txtDatum.Text.Length >= 10)
    btnCollect.Enabled = btnChange.Enabled
  End Sub

  Private Sub CheckSenden()
    '
    'Daten Senden Button einschalten wenn Beobachtungen oder Kartierboegen existieren
    '
    mnuExtrasSendeDaten.Enabled = CheckKartierboegen() OrElse CheckBeobachtungen()
  End Sub


  ''' <summary>
  ''' Aborts before building anything when a provisional site ("kein") is used and the user cancels
  ''' the duplicate-name prompt.
  ''' </summary>
  Private Sub CollectData()
    If strFundort = "kein" Then
      If CheckVorFundort() = False Then
        Exit Sub
      End If
    End If
    Dim xmlCollectInput As New XmlDocument

    'Basis-Parameter
    Dim xmlParent As XmlElement
    Dim xmlBasis As XmlElement = xmlCollectInput.CreateElement("Parameter")
    ' Enum ToString gives the member name "ModeNew", which goes into the Mode attribute.
    xmlBasis.SetAttribute("Mode", FormCollect.enumMode.ModeNew.ToString)
    xmlCollectInput.AppendChild(xmlBasis)

    'Existenz zum Fundort des Vorfundort
    xmlParent = xmlCollectInput.CreateElement("VorFundortExists")
    xmlParent.SetAttribute("Value", ExistsVorFundort().ToString)
    xmlBasis.AppendChild(xmlParent)

    'Projektinformationen
    xmlParent = xmlCollectInput.CreateElement("Projekt")
    xmlParent.SetAttribute("ProjektNr", intProjektNr.ToString)
    xmlParent.SetAttribute("Text", strProjekt)
    xmlBasis.AppendChild(xmlParent)

    'Gruppe
    xmlParent = xmlCollectInput.CreateElement("Gruppe")
    xmlParent.SetAttribute("Text", strGruppe)
    xmlBasis.AppendChild(xmlParent)

    'Fundort
    xmlParent = xmlCollectInput.CreateElement("Fundort")
    xmlParent.SetAttribute("Text", strFundort)
    xmlBasis.AppendChild(xmlParent)

    'Vorfundort
    xmlParent = xmlCollectInput.CreateElement("VorFundort")
    xmlParent.SetAttribute("Text", txtVorFundort.Text)
    xmlBasis.AppendChild(xmlParent)

    'Vorfundortbeschreibung
    xmlParent = xmlCollectInput.CreateElement("VorBeschreibung")
    xmlParent.SetAttribute("Text", strVorBeschreibung)
    xmlBasis.AppendChild(xmlParent)

    'Datum
    xmlParent = xmlCollectInput.CreateElement("Datum")
    xmlParent.SetAttribute("Value", txtDatum.Text)
    xmlBasis.AppendChild(xmlParent)

    '
    'Formular zum Erfassen aufrufen
    '
    FormDisable()
    Dim CurrentFormCollect As New FormCollect(xmlCollectInput, Nothing)
    Call CurrentFormCollect.ShowDialog()
    ' The dialog is disposed as soon as ShowDialog returns; nothing is read back from it.
    CurrentFormCollect.Dispose()
    CurrentFormCollect = Nothing
    FormEnable()
    '
    'Daten Senden Button einschalten wenn Beobachtungen oder Kartierboegen existieren
    '
    CheckSenden()
  End Sub

  ''' <summary>
  ''' Counts observations in the current project by the current user (UserNr) whose provisional site
  ''' equals the text box; on a database error it shows a message and keeps the initial False.
  ''' </summary>
  Private Function ExistsVorFundort() As Boolean
    ExistsVorFundort = False
    '
    'Test ob ein Vorläufigerfundort in dieserm Projekt
    'fuer diesen User schon vergeben wurde
    '
    Dim CurrentSqlCommand As New SqlCeCommand( _
                        "SELECT COUNT(ID) AS Anzahl FROM TE_Beobachtungen" & _
                        " WHERE (ProjektNr=" & intProjektNr & ")" & _
                        " AND (Vorlaeufiger_Fundort=@VorFundort)" & _
                        " AND (Mitarbeiter=" & UserNr & ")" _
                        , DBConnection)
    ' Only the free-text name is passed as a parameter; the project and user numbers are
    ' concatenated into the SQL text.
    CurrentSqlCommand.Parameters.Add(New SqlCeParameter("@VorFundort", txtVorFundort.Text))
    Dim sqlReader As SqlCeDataReader
    Try
      sqlReader = CurrentSqlCommand.ExecuteReader
      If sqlReader.Read() = True Then
        ExistsVorFundort = (sqlReader("Anzahl") > 0)
      End If
      sqlReader.Close()

    Catch exError As Exception
      MsgBox("Fehler bei Überprüfung des vorläufigen Fundortes!", MsgBoxStyle.Critical, "Datenbank...")
    Finally
      ClearObject(sqlReader)
      ClearObject(CurrentSqlCommand)
    End Try
  End Function

  ''' <summary>
  ''' Rebuilds xmlFundorte from the current project's TE_Fundorte rows sorted by text, then refills
  ''' cmbFundort.
  ''' </summary>
  Private Sub FillFundorte()

    'Xml-Ausgabedokument initialisieren
    xmlFundorte = New XmlDocument

    '
    ' Liste anlegen
    '
    Dim xmlListe As XmlElement = xmlFundorte.CreateElement("Liste")
    xmlFundorte.AppendChild(xmlListe)

    'Fundorte aus Memo lesen
    Dim sqlCommand As New System.Data.SqlServerCe.SqlCeCommand("SELECT * FROM TE_Fundorte WHERE(ProjektNr=" & intProjektNr & ") ORDER BY Text ASC", DBConnection)
    Dim sqlReader As System.Data.SqlServerCe.SqlCeDataReader = sqlCommand.ExecuteReader

    '
    ' Liste füllen
    '
    Dim xmlElement As XmlElement
    While sqlReader.Read()
      xmlElement = xmlFundorte.CreateElement("Fundort")
      ' Each site element keeps its Text for display and for strFundort, and its ProjektNr.
      xmlElement.SetAttribute("Text", CStr(sqlReader("Text")))
      xmlElement.SetAttribute("ProjektNr", CStr(sqlReader("ProjektNr")))
      xmlListe.AppendChild(xmlElement)
    End While
    sqlReader.Close() : ClearObject(sqlReader)
    ClearObject(sqlCommand)

    'items löschen
    cmbFundort.Items.Clear()

    'Auswahlfeld hinzufügen
    Dim MyItemLink As ClassListItemLink
    ' Fixed layout that CheckSelections and cmbFundort_SelectedIndexChanged rely on: index 0 is
    ' the placeholder, index 1 is the provisional site, and real sites start at index 2.
    MyItemLink = New ClassListItemLink("[Bitte Fundort auswählen]", Nothing)
    cmbFundort.Items.Add(MyItemLink)

    'Vorläufiger Fundort hinzufügen
    MyItemLink = New ClassListItemLink("[Vorläufiger Fundort]", Nothing)
    cmbFundort.Items.Add(MyItemLink)

    'Liste an Listbox binden
    For Each xmlElement In xmlListe.ChildNodes
      ' The XmlElement travels with the item as LinkedObject, so the handler can read its
      ' attributes later.
      MyItemLink = New ClassListItemLink(xmlElement.GetAttribute("Text"), xmlElement)
      cmbFundort.Items.Add(MyItemLink)
    Next

    'Selektion setzen
    cmbFundort.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Loads all groups, not filtered by project, sorted by text; index 0 is the placeholder and
  ''' groups start at index 1.
  ''' </summary>
  Private Sub FillGruppen()
    '
    'Combobox füllen
    '

    'Xml-Ausgabedokument initialisieren
    xmlGruppen = New XmlDocument

    '
    ' Liste anlegen
    '
    Dim xmlListe As XmlElement = xmlGruppen.CreateElement("Liste")
    xmlGruppen.AppendChild(xmlListe)

    'Gruppen aus Memo lesen
    Dim sqlCommand As New System.Data.SqlServerCe.SqlCeCommand("SELECT * FROM TE_Gruppen ORDER BY Text ASC", DBConnection)
    Dim sqlReader As System.Data.SqlServerCe.SqlCeDataReader = sqlCommand.ExecuteReader

    '
    ' Liste füllen
    '
    Dim xmlElement As XmlElement
    While sqlReader.Read()
      xmlElement = xmlGruppen.CreateElement("Gruppe")
      xmlElement.SetAttribute("Text", CStr(sqlReader("Text")))
      xmlListe.AppendChild(xmlElement)
    End While
    sqlReader.Close() : ClearObject(sqlReader)
    ClearObject(sqlCommand)

    'items löschen
    cmbGruppe.Items.Clear()

    'Auswahlfeld hinzufügen
    Dim MyItemLink As ClassListItemLink
    MyItemLink = New ClassListItemLink("[Bitte Gruppe auswählen]", Nothing)
    cmbGruppe.Items.Add(MyItemLink)

    'Liste an Listbox binden
    For Each xmlElement In xmlListe.ChildNodes
      MyItemLink = New ClassListItemLink(xmlElement.GetAttribute("Text"), xmlElement)
      cmbGruppe.Items.Add(MyItemLink)
    Next

    'Selektion setzen
    cmbGruppe.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Loads every project sorted by number and then by text, with index 0 as the placeholder.
  ''' </summary>
  Private Sub FillProjekte()

    '
    'Combobox füllen
    '

    'Xml-Ausgabedokument initialisieren
    xmlProjekte = New XmlDocument

    '
    ' Liste anlegen
    '
    Dim xmlListe As XmlElement = xmlProjekte.CreateElement("Liste")
    xmlProjekte.AppendChild(xmlListe)

    'Projekte aus Memo lesen
    Dim sqlCommand As New System.Data.SqlServerCe.SqlCeCommand("SELECT * FROM TE_Projekte ORDER BY Nr ASC, Text ASC", DBConnection)
    Dim sqlReader As System.Data.SqlServerCe.SqlCeDataReader = sqlCommand.ExecuteReader

    '
    ' Liste füllen
    '
    Dim xmlElement As XmlElement
    While sqlReader.Read()
      xmlElement = xmlProjekte.CreateElement("Projekt")
      xmlElement.SetAttribute("Text", CStr(sqlReader("Text")))
      xmlElement.SetAttribute("Nr", CStr(sqlReader("Nr")))
      xmlListe.AppendChild(xmlElement)
    End While
    sqlReader.Close() : ClearObject(sqlReader)
    ClearObject(sqlCommand)

    'items löschen
    cmbProjekt.Items.Clear()

    'Auswahlfeld hinzufügen
    Dim MyItemLink As ClassListItemLink
    MyItemLink = New ClassListItemLink("[Bitte Projekt auswählen]", Nothing)
    cmbProjekt.Items.Add(MyItemLink)

    'Liste an Listbox binden
    For Each xmlElement In xmlListe.ChildNodes
      ' Display text joins number and title; for example, Nr 12 and Text "Wiese" show as "12,
      ' Wiese", while the element keeps Nr for parsing.
      MyItemLink = New ClassListItemLink(xmlElement.GetAttribute("Nr") & ", " & xmlElement.GetAttribute("Text"), xmlElement)
      cmbProjekt.Items.Add(MyItemLink)
    Next

    'Selektion setzen
    cmbProjekt.SelectedIndex = 0

  End Sub

  ''' <summary>
  ''' Only controls enabled at that moment are recorded, so FormEnable does not turn on fields that
  ''' CheckSelections had disabled.
  ''' </summary>
  Private Sub FormDisable()
    '
    'Form disablen
    '
    arrEnableControls = New ArrayList
    Dim CurrentControl As Control
    ' Walks only the form's direct child controls; controls nested inside them follow their
    ' parent.
    For Each CurrentControl In Me.Controls
      If CurrentControl.Enabled = True Then
        arrEnableControls.Add(CurrentControl)
        CurrentControl.Enabled = False
      End If
    Next
    ' DoEvents lets the disabled state paint before the blocking work that follows.
    Application.DoEvents()
  End Sub

  Private Sub FormEnable()
    '
    'Form enablen
    '
    Dim CurrentControl As Control
    ' The Nothing check makes FormEnable without a prior FormDisable do nothing.
    If Not IsNothing(arrEnableControls) Then
      For Each CurrentControl In arrEnableControls
        CurrentControl.Enabled = True
      Next
    End If
    ClearObject(arrEnableControls)
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' CheckSenden queries the database, so DBConnection must already be usable when the form is
  ''' built.
  ''' </summary>
  Private Sub Init()
    '
    'Formularinit
    '
    Me.Text = "Dakapo! Mobil"
    'User-Name setzen
    lblUser.Text = UserName
    'Senden-Button setzen
    CheckSenden()
    'Projekte auflisten
    FillProjekte()
    'Gruppen auflisten
    FillGruppen()
    'Datum mit heutigem Tag vorbelegen
    txtDatum.Text = Format(Today, "dd-MM-yyyy")
  End Sub

  ''' <summary>
  ''' The send menu item is re-evaluated only when the upload reports success.
  ''' </summary>
  Private Sub SendData()
    If UpdateBeobachtungen() Then
      CheckSenden()
    End If
  End Sub

  ''' <summary>
  ''' Has no As clause, so it returns Object holding the Boolean from ProcessIssue.
  ''' </summary>
  Private Function UpdateBeobachtungen()

    'Form disablen
    FormDisable()

    'Connect-Form definieren
    Dim CurrentFormConnect As New FormConnect(FormConnect.enumConnectIssue.UploadData, New XmlDocument)
    ' The connect form is shown non-modally with closing disabled, and ProcessIssue runs the
    ' upload before returning.
    CurrentFormConnect.EnableClose = False
    CurrentFormConnect.Show()

    'Daten uploaden
    UpdateBeobachtungen = CurrentFormConnect.ProcessIssue

    'Connect-Form entladen
    CurrentFormConnect.Dispose()

    'Form enablen
    FormEnable()
  End Function

  ''' <summary>
  ''' Three steps: download the group list, let the user pick one in FormSelect, then download that
  ''' group and refill cmbGruppe; each branch calls FormEnable exactly once.
  ''' </summary>
  Private Sub UpdateGruppen()
    '
    ' Aufbau der Select-Liste
    '
    Dim CurrentFormConnect As FormConnect
    Dim xmlTarget As New XmlDocument
    Dim xmlElement, xmlColumn, xmlItem As XmlElement
    xmlTarget.AppendChild(xmlTarget.CreateElement("Query"))
    Me.FormDisable()
    ' FormConnect fills the document it is given, which is why xmlTarget is read after
    ' ProcessIssue.
    CurrentFormConnect = New FormConnect(FormConnect.enumConnectIssue.DownloadGroupList, xmlTarget)
    CurrentFormConnect.EnableClose = False
    CurrentFormConnect.Show()
    If CurrentFormConnect.ProcessIssue() = True Then
      '
      ' Gruppen-Liste einlesen
      '
      Dim xmlSourceDocument As XmlDocument = xmlTarget
      ' The children of this first node are the downloaded group elements, each read for its Name
      ' attribute.
      Dim xmlSourceElement As XmlElement = xmlSourceDocument.FirstChild
      '
      ' Select-Liste aufbauen
      '
      xmlTarget = New XmlDocument
      Dim xmlSelect As XmlElement = xmlTarget.CreateElement("Select")
      xmlTarget.AppendChild(xmlSelect)
      xmlElement = xmlTarget.CreateElement("Header")
      xmlSelect.AppendChild(xmlElement)

      'Columns anlegen
      xmlColumn = xmlTarget.CreateElement("Column")
      xmlColumn.SetAttribute("Text", "Name")
      ' One column, "Name", 220 wide; each Item's Column_0 attribute feeds that column.
      xmlColumn.SetAttribute("Width", "220")
      xmlElement.AppendChild(xmlColumn)

      'Items übertragen
      xmlElement = xmlTarget.CreateElement("Items")
      xmlSelect.AppendChild(xmlElement)
      For Each xmlItem In xmlSourceElement.ChildNodes
        xmlColumn = xmlTarget.CreateElement("Item")
        xmlColumn.SetAttribute("Column_0", xmlItem.GetAttribute("Name"))
        ' A deep copy of the source element goes under each Item, so SelectedElement.FirstChild is
        ' that group element.
        xmlColumn.AppendChild(xmlTarget.ImportNode(xmlItem, True))
        xmlElement.AppendChild(xmlColumn)
      Next
      Dim CurrentFormSelect As New FormSelect(xmlTarget)
      If CurrentFormSelect.ShowDialog = DialogResult.OK Then
        '
        ' Gruppe auswählen und herunterladen
        '
        xmlTarget = New XmlDocument
        Dim xmlTaskList As XmlElement = xmlTarget.CreateElement("Gruppe")
        xmlTarget.AppendChild(xmlTaskList)
        Dim xmlTask As XmlElement = xmlTarget.CreateElement("Gruppe")
        ' Builds a Gruppe root holding one Gruppe element with the chosen Name as the download
        ' request.
        xmlTask.SetAttribute("Name", CType(CurrentFormSelect.SelectedElement.FirstChild, XmlElement).GetAttribute("Name"))
        xmlTaskList.AppendChild(xmlTask)
        ' The list-download form is released before the variable is reused for the group download.
        ClearObject(CurrentFormConnect)
        CurrentFormConnect = New FormConnect(FormConnect.enumConnectIssue.DownloadGroup, xmlTarget)
        CurrentFormConnect.EnableClose = False
        CurrentFormConnect.Show()
        If CurrentFormConnect.ProcessIssue = True Then
          Me.FormEnable()
          '
          'Gruppen-Daten neu ausfüllen
          '
          FillGruppen()
        Else
          Me.FormEnable()
        End If
      Else
        Me.FormEnable()
      End If
      ClearObject(CurrentFormSelect)
    Else
      Me.FormEnable()
    End If
    ClearObject(CurrentFormConnect)
  End Sub

  ''' <summary>
  ''' Same flow as UpdateGruppen, but with Nr and Titel columns, a project download keyed by Nr, and
  ''' a refill of cmbProjekt.
  ''' </summary>
  Private Sub UpdateProjekte()


    '
    ' Form disablen
    '
    FormDisable()
    Dim xmlTarget As New XmlDocument

    '
    ' Connect-Formular initiieren --> Alle Projekte laden und auflisten
    '
    Dim CurrentFormConnect As FormConnect
    Dim xmlElement, xmlColumn, xmlItem As XmlElement
    xmlTarget.AppendChild(xmlTarget.CreateElement("Query"))
    CurrentFormConnect = New FormConnect(FormConnect.enumConnectIssue.DownloadProjectList, xmlTarget)
    CurrentFormConnect.EnableClose = False
    CurrentFormConnect.Show()
    If CurrentFormConnect.ProcessIssue() = True Then
      '
      ' Projektliste einlesen
      '
      Dim xmlSourceDocument As XmlDocument = xmlTarget
      Dim xmlSourceElement As XmlElement = xmlSourceDocument.FirstChild
      '
      ' Select-Liste aufbauen
      '
      xmlTarget = New XmlDocument
      Dim xmlSelect As XmlElement = xmlTarget.CreateElement("Select")
      xmlTarget.AppendChild(xmlSelect)
      xmlElement = xmlTarget.CreateElement("Header")
      xmlSelect.AppendChild(xmlElement)

      'Columns anlegen
      xmlColumn = xmlTarget.CreateElement("Column")
      xmlColumn.SetAttribute("Text", "Nr")
      xmlColumn.SetAttribute("Width", "60")
      xmlElement.AppendChild(xmlColumn)
      xmlColumn = xmlTarget.CreateElement("Column")
      xmlColumn.SetAttribute("Text", "Titel")
      xmlColumn.SetAttribute("Width", "160")
      xmlElement.AppendChild(xmlColumn)

      'Items übertragen
      xmlElement = xmlTarget.CreateElement("Items")
      xmlSelect.AppendChild(xmlElement)
      For Each xmlItem In xmlSourceElement.ChildNodes
        xmlColumn = xmlTarget.CreateElement("Item")
        ' Column_0 and Column_1 feed the Nr (60 wide) and Titel (160 wide) columns defined above.
        xmlColumn.SetAttribute("Column_0", xmlItem.GetAttribute("Nr"))
        xmlColumn.SetAttribute("Column_1", xmlItem.GetAttribute("Text"))
        xmlColumn.AppendChild(xmlTarget.ImportNode(xmlItem, True))
        xmlElement.AppendChild(xmlColumn)
      Next
      Dim CurrentFormSelect As New FormSelect(xmlTarget)
      If CurrentFormSelect.ShowDialog = DialogResult.OK Then
        '
        ' Projekt auswählen und herunterladen
        '
        xmlTarget = New XmlDocument
        Dim xmlTaskList As XmlElement = xmlTarget.CreateElement("Projekt")
        xmlTarget.AppendChild(xmlTaskList)
        Dim xmlTask As XmlElement = xmlTarget.CreateElement("Projekt")
        ' The chosen project is identified for the download only by its Nr attribute.
        xmlTask.SetAttribute("Nr", CType(CurrentFormSelect.SelectedElement.FirstChild, XmlElement).GetAttribute("Nr"))
        xmlTaskList.AppendChild(xmlTask)
        Dim CurrentFormConnectProjekt As New FormConnect(FormConnect.enumConnectIssue.DownloadProject, xmlTarget)
        CurrentFormConnectProjekt.EnableClose = False
        CurrentFormConnectProjekt.Show()
        If CurrentFormConnectProjekt.ProcessIssue() = True Then
          ' As in UpdateGruppen, FormEnable runs first, so the fields that FillProjekte's reset
          ' disables stay disabled.
          FormEnable()
          '
          'Projekte-Daten neu ausfüllen
          '
          FillProjekte()
        End If
        ClearObject(CurrentFormConnectProjekt)
      End If
      ClearObject(CurrentFormSelect)
    End If
    ClearObject(CurrentFormConnect)
    ' Runs on every path, including after the FormEnable in the success branch.
    FormEnable()
  End Sub

#Region " Eventhandler  "

  Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
    '
    'Beobachtungen ändern
    '
    ChangeData()
  End Sub

  Private Sub btnCollect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollect.Click
    '
    'Beobachtungen erfassen
    '
    CollectData()
  End Sub


  ''' <summary>
  ''' Runs the duplicate-name check before editing; Cancel in FormComment keeps the previous
  ''' description.
  ''' </summary>
  Private Sub btnVorBeschreibung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVorBeschreibung.Click
    '
    ' Kommentar für Vorfundort zuordnen
    '
    If CheckVorFundort() = True Then
      Dim CurrentFormComment As New FormComment("Beschreibung", Me.txtVorFundort.Text, Me.strVorBeschreibung)
      If CurrentFormComment.ShowDialog = DialogResult.OK Then
        Me.strVorBeschreibung = CurrentFormComment.Comment
      End If
      CurrentFormComment.Dispose() : CurrentFormComment = Nothing
    End If
  End Sub

  ''' <summary>
  ''' CheckSelections reads the controls directly, so it runs before the fields are updated.
  ''' </summary>
  Private Sub cmbFundort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFundort.SelectedIndexChanged
    CheckSelections()
    If cmbFundort.SelectedIndex > 1 Then
      strFundort = CType(DirectCast(cmbFundort.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Text")
      ' A real site replaces any provisional name; clearing the text also empties
      ' strVorBeschreibung through txtVorFundort_TextChanged.
      txtVorFundort.Text = ""
    ElseIf cmbFundort.SelectedIndex = 1 Then
      ' "kein" is the value CollectData tests to require the duplicate-name confirmation.
      strFundort = "kein"
    Else
      strFundort = ""
    End If
  End Sub

  Private Sub cmbGruppe_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGruppe.SelectedIndexChanged
    CheckSelections()
    If cmbGruppe.SelectedIndex > 0 Then
      strGruppe = CType(DirectCast(cmbGruppe.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Text")
    Else
      strGruppe = ""
    End If
    ' Every group change, including back to the placeholder, empties these four ModuleMain
    ' preferences.
    ModuleMain.PreferredSE = String.Empty
    ModuleMain.PreferredStadium = String.Empty
    ModuleMain.PreferredSynonymtyp = String.Empty
    ModuleMain.PreferredVerhalten = String.Empty
  End Sub

  ''' <summary>
  ''' Parses the project number from the linked element; Integer.Parse throws if Nr is not an
  ''' integer.
  ''' </summary>
  Private Sub cmbProjekt_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProjekt.SelectedIndexChanged
    '
    'En-/Disable der Felder je nach Vorgabe
    '
    CheckSelections()
    '
    'Fundort-Liste aufbauen
    '
    If cmbProjekt.SelectedIndex > 0 Then
      intProjektNr = Integer.Parse(CType(DirectCast(cmbProjekt.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Nr"))
      strProjekt = CType(DirectCast(cmbProjekt.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Text")
      ' Sites are reloaded only for a real project; choosing the placeholder leaves the old list,
      ' and CheckSelections disables it.
      FillFundorte()
    Else
      intProjektNr = -1
      strProjekt = ""
    End If
  End Sub

  Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    ' Closing is cancelled unless booClosing was set by a Program menu command.
    e.Cancel = Not (booClosing)
  End Sub

  Private Sub mnuExtrasLadeGruppen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtrasLadeGruppen.Click
    Me.UpdateGruppen()
  End Sub

  Private Sub mnuExtrasLadeProjekte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtrasLadeProjekte.Click
    Me.UpdateProjekte()
  End Sub

  Private Sub mnuExtrasSendeDaten_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtrasSendeDaten.Click
    '
    'Daten senden
    '
    SendData()

  End Sub

  Private Sub mnuProgramLogOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProgramLogOff.Click
    booClosing = True
    ' Assigning DialogResult closes a form shown with ShowDialog, and the caller can tell log-off
    ' (Cancel) from quit (OK).
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
  End Sub

  Private Sub mnuProgramQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProgramQuit.Click
    booClosing = True
    Me.DialogResult = Windows.Forms.DialogResult.OK
  End Sub

  Private Sub txtDatum_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.GotFocus
    ' Shows the soft input panel while the date box has focus and hides it when focus leaves.
    SetInputPanel(InputPanel, True)
  End Sub

  Private Sub txtDatum_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.LostFocus
    SetInputPanel(InputPanel, False)
  End Sub

  Private Sub txtDatum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.TextChanged
    Dim strResult As String
    CheckSelections()
    ' CheckDate may rewrite the text; writing it back raises TextChanged again, and the comparison
    ' ends the repeat once CheckDate returns the text unchanged.
    strResult = CheckDate(txtDatum.Text)
    If strResult.Equals(txtDatum.Text) = False Then
      txtDatum.Text = strResult
    End If
  End Sub

  Private Sub txtVorFundort_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVorFundort.GotFocus
    SetInputPanel(InputPanel, True)
  End Sub

  Private Sub txtVorFundort_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVorFundort.LostFocus
    SetInputPanel(InputPanel, False)
  End Sub

  Private Sub txtVorFundort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVorFundort.TextChanged
    ' Any edit to the provisional name drops its description, so a description never stays with a
    ' different name.
    strVorBeschreibung = ""
    CheckSelections()
  End Sub

#End Region

End Class
