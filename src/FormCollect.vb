' Collects field observations (Beobachtungen) into a mapping sheet (Kartierbogen) for one Fundort,
' Datum, Projekt and user, all read from the parameter XmlDocument given to the constructor. In
' ModeNew it inserts rows; in ModeChange it writes into the DataRow passed by the caller. Input
' runs down a chain of combo boxes and text fields: SE, then Synonymtyp, then a name confirmed by
' lookup, then Stadium, then Verhalten, then Anzahl. CheckSelections re-gates every step whenever
' a selection changes. Each combo's entries are read from SQL Server CE into a private
' XmlDocument, and each item links back to its element. Saving stores the Kartierbogen before the
' Beobachtung so the observation gets the sheet's ID, and each stored record is also written as an
' XML backup file.
Option Explicit On

Imports System.Data.SqlServerCe
Imports System.Xml
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Shared field state ties the methods together: the event handlers copy combo selections into the
''' str* and int* fields, and the Save and lookup methods build their SQL and records from those
''' fields, not from the controls.
''' </summary>
Public Class FormCollect
#Region " Declarations and initializations "

    ' Public enumerations
    Public Enum enumMode As Byte

        ''' <summary>
        ''' Mode returns this when the parameter's Mode attribute matches neither enum name. Init
        ''' then shows an error and fills no combo box.
        ''' </summary>
        ModeUnknown

        ModeNew         ' Neueingabe

        ModeChange      ' Ändern vorhandener Eintrag

    End Enum

    ' Declarations
    Private arrEnableControls As ArrayList = Nothing ' Enable/Disable form
    ''' <summary>
    ''' True while combo item 0 ("[Neuer Kartierbogen]") is selected. SaveKartierbogen then inserts
    ''' a new sheet with the next Nr instead of updating the row for intKartierbogenID.
    ''' </summary>
    Private booNewKartierbogen As Boolean ' Handle new Kartierbogen
    ''' <summary>
    ''' Starts as the negation of the VorFundortExists parameter and is cleared after the first
    ''' successful insert of a Beobachtung. While it is set and Vorkartierung is checked,
    ''' CheckSelections enables btnNeuFundort without any species being entered.
    ''' </summary>
    Private booFirstSave As Boolean          ' Handle confirmation of vorläufiger Fundort
    ''' <summary>
    ''' True when the Fundort parameter's Text is "kein". Labels then show the quoted VorFundort,
    ''' and the Vorkartierung menu can be enabled.
    ''' </summary>
    Private booFundortVorlaeufig As Boolean ' Flag for vorläufiger Fundort
    Private booNameConfirmed As Boolean ' Name confirmed by user
    ''' <summary>
    ''' Kept in step with txtAnzahl by txtAnzahl_TextChanged: empty text gives 0. A Vorkartierung
    ''' save in new mode sets it to -1.
    ''' </summary>
    Private intAnzahl As Integer ' Anzahl der beobachteten Individuen
    ''' <summary>
    ''' Set from the DataRow in change mode, by a successful lookup, or to -1 by a Vorkartierung
    ''' save. Duplicate checks and the synonym list use it.
    ''' </summary>
    Private intArtID As Integer ' ArtID selected
    ''' <summary>
    ''' Numeric mirror of booFundortVorlaeufig (1 or 0). It is placed directly into the SQL filters
    ''' and into the Vorlaeufig column.
    ''' </summary>
    Private intFundortVorlaeufig As Integer ' Flag for vorläufiger Fundort
    ''' <summary>
    ''' -1 while a new sheet is selected. It holds the database ID once a sheet is selected or has
    ''' just been stored by SaveKartierbogen.
    ''' </summary>
    Private intKartierbogenID As Integer ' ID of current Kartierbogen
    Private intKartierbogenNr As Integer ' Nr of current Kartierbogen
    ''' <summary>
    ''' FillKartierboegen selects the combo item whose Nr equals this value. In new mode it is -1 at
    ''' start, so no item matches and index 0 stays selected.
    ''' </summary>
    Private intKartierbogenNrPreselect As Integer ' Nr of Kartierbogen to preselect
    Private intProjekt As Integer ' Projekt
    ''' <summary>
    ''' Only set in change mode. SaveBeobachtung writes the edited values into this row instead of
    ''' into the database.
    ''' </summary>
    Private objParameterRow As DataRow ' DataRow to edit Beobachtungen
    Private strBemerkung As String ' Bemerkung of current Kartierbogen
    Private strDatum As String ' Datum des aktuellen Kartierbogens
    Private strFundort As String ' Fundort of current Kartierbogen
    Private strGruppe As String ' Gruppe
    Private strSE As String ' Selected SE
    Private strSonstiges As String ' Comment Beobachtung
    Private strStadium As String ' Selected Stadium
    Private strSynonymTyp As String ' Type of Synonym
    Private strVerhalten As String ' Verhalten
    Private strVorFundort As String ' Vorläufiger Fundort
    ''' <summary>
    ''' Rebuilt on every FillKartierboegen call. The combo items hold references to its Kartierbogen
    ''' elements, and the Bemerkung property edits those elements in place.
    ''' </summary>
    Private xmlKartierboegen As XmlDocument ' Kartierboegen for current Fundort
    Private xmlParameter As XmlDocument ' Parameters
    ''' <summary>
    ''' Each of these documents is recreated by its Fill method before the matching combo box is
    ''' refilled. Combo items link to elements of the current document only.
    ''' </summary>
    Private xmlSE As XmlDocument ' Systematischen Einheiten
    Private xmlStadien As XmlDocument ' Stadien
    Private xmlSynonymtypen As XmlDocument ' Synonymtypen
    Private xmlVerhalten As XmlDocument ' Verhalten
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init writes to labels, menus and text
    ''' boxes and fills the combo boxes.
    ''' </summary>
    Public Sub New(ByVal Parameter As XmlDocument, Optional ByVal DataRow As DataRow = Nothing)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(Parameter, DataRow)

    End Sub

#End Region

#Region " Her code "
    ''' <summary>
    ''' Comment text of the selected sheet. The setter also writes the attribute onto the selected
    ''' item's XmlElement, so the cached list keeps the new text if the sheet is selected again. It
    ''' is only set from Comment, whose menu is enabled only while an existing sheet is selected
    ''' (see CheckSelections). The selected item therefore has a linked element.
    ''' </summary>
    Private Property Bemerkung() As String

        Get

            Return strBemerkung

        End Get

        Set(ByVal Value As String)

            strBemerkung = Value
            CType(CType(cmbKartierbogen.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).SetAttribute("Bemerkung", strBemerkung)

        End Set
    End Property
    '************************************************
    '* Property dealing with confirmed species name *
    '************************************************
    Private Property NameConfirmed() As Boolean

        Get

            Return booNameConfirmed

        End Get

        Set(ByVal Value As Boolean)

            booNameConfirmed = Value
            CheckSelections()

        End Set
    End Property
    '************************************************
    '* Property dealing with mode                   *
    '************************************************
    Private ReadOnly Property Mode() As enumMode

        Get

            ' Return enumMode
            Dim strMode As String = CType(xmlParameter.FirstChild, XmlElement).GetAttribute("Mode")

            Select Case strMode

                Case enumMode.ModeChange.ToString

                    Return enumMode.ModeChange

                Case enumMode.ModeNew.ToString

                    Return enumMode.ModeNew

                Case Else

                    Return enumMode.ModeUnknown

            End Select

        End Get

    End Property
    '********************************************************************
    '* Subroutine to ensure correct enabling of combos, lables and so on*
    '********************************************************************
    Private Sub CheckSelections()

        ' First, second and third SE
        cmbSE.Enabled = Not mnuExtrasVorkartierung.Checked
        lblSE.Enabled = cmbSE.Enabled
        ' Index 0 of every filled combo is the "[Bitte … auswählen]" placeholder, so "> 0" means a
        ' real entry is selected.
        cmbSynonymtyp.Enabled = cmbSE.SelectedIndex > 0 And cmbSE.Enabled
        lblSynonymtyp.Enabled = cmbSynonymtyp.Enabled

        ' Fourth column
        txtName.Enabled = cmbSynonymtyp.SelectedIndex > 0 And cmbSynonymtyp.Enabled
        lblName.Enabled = txtName.Enabled
        btnNameLookup.Enabled = txtName.Enabled AndAlso txtName.Text.Length > 0

        ' Indices 1 and 2 are the fixed Latin and German species entries added by
        ' FillSynonymtypen, and index 0 is the placeholder. Only indices from 3 upward are real
        ' synonym types, which is why the label switches to "Synonym" there.
        Select Case cmbSynonymtyp.SelectedIndex

            Case Is <= 2

                lblName.Text = "4. Art:"

            Case Else

                lblName.Text = "4. Synonym:"

        End Select

        ' The synonym list needs a confirmed name, so intArtID belongs to the name shown.
        MenuItemSynonymliste.Enabled = txtName.Text.Length > 0 AndAlso txtName.Enabled AndAlso NameConfirmed

        ' Fifth, sixth seventh and eight column
        cmbStadium.Enabled = txtName.Text.Length > 0 AndAlso txtName.Enabled AndAlso NameConfirmed
        lblStadium.Enabled = cmbStadium.Enabled
        cmbVerhalten.Enabled = cmbStadium.Enabled AndAlso cmbStadium.SelectedIndex > 0
        lblVerhalten.Enabled = cmbVerhalten.Enabled
        txtAnzahl.Enabled = cmbVerhalten.SelectedIndex > 0 AndAlso cmbVerhalten.Enabled
        lblAnzahl.Enabled = txtAnzahl.Enabled
        ' The Sonstiges field is shown only when the Other menu is checked. It becomes usable only
        ' after an Anzahl has been typed.
        lblSonstiges.Visible = mnuExtrasOther.Checked
        lblSonstiges.Enabled = txtAnzahl.Enabled AndAlso txtAnzahl.Text.Length > 0
        txtSonstiges.Visible = lblSonstiges.Visible
        txtSonstiges.Enabled = lblSonstiges.Enabled

        ' Add new species
        btnNeuArt.Enabled = txtAnzahl.Enabled AndAlso txtAnzahl.Text.Length > 0 AndAlso NameConfirmed

        ' Add new Fundort
        btnNeuFundort.Enabled = btnNeuArt.Enabled OrElse (mnuExtrasVorkartierung.Checked AndAlso booFirstSave)

        ' Save an empty Kartierbogen
        mnuExtrasSaveEmpty.Enabled = Not booFundortVorlaeufig AndAlso Not mnuExtrasVorkartierung.Checked AndAlso booNewKartierbogen

        ' Add a comment
        mnuExtrasComment.Enabled = Not booNewKartierbogen

    End Sub
    '*****************************************
    '* Subroutine to clear selected controls *
    '*****************************************
    Private Sub ClearSelections()

        ' Assigning these texts raises their TextChanged handlers. Clearing txtName resets
        ' NameConfirmed, clearing txtAnzahl sets intAnzahl to 0, and clearing txtSonstiges empties
        ' strSonstiges. The combo selections stay, so the next species can reuse SE, Stadium and
        ' Verhalten.
        txtName.Text = ""
        txtAnzahl.Text = ""
        txtSonstiges.Text = ""

    End Sub
    '*****************************
    '* Sub to comment Kartierbogen
    '*****************************
    Private Sub Comment()

        ' Controls are disabled while the modal comment dialog is open and are restored by the
        ' FormEnable at the end.
        FormDisable()

        ' Properly set Vorfundort and/or fundort
        Dim strFundortComment As String

        ' A vorläufiger Fundort has no real Fundort name ("kein"), so the dialog shows the quoted
        ' VorFundort text instead.
        If booFundortVorlaeufig = True Then

            strFundortComment = Chr(34) + strVorFundort + Chr(34)

        Else

            strFundortComment = strFundort

        End If

        Dim frmEdit As New FormComment("Bemerkung", "Fundort: " & strFundortComment, strBemerkung)

        If frmEdit.ShowDialog() = DialogResult.OK Then

            ' Setting Bemerkung updates the cached list element first. SaveKartierbogen then
            ' writes the text into the sheet's row and its backup file.
            Bemerkung = frmEdit.Comment
            SaveKartierbogen()

        End If

        frmEdit.Dispose()
        frmEdit = Nothing

        FormEnable()

    End Sub
    '************************************************************
    '* Subroutine to fill list of current Kartierbögen on screen
    '************************************************************
    Private Sub FillKartierboegen()

        ' Define needed variables
        Dim xmlEntry As XmlElement

        ' Reinitialize XmlDocument for Kartierboegen
        xmlKartierboegen = New XmlDocument

        ' The XmlDocument is rebuilt from scratch, so elements linked by old combo items belong to
        ' a discarded document.
        Dim xmlRoot As XmlElement = xmlKartierboegen.CreateElement("Liste")
        xmlKartierboegen.AppendChild(xmlRoot)

        ' Define SQL string and read current data from database
        Dim strSQL As String = "SELECT * FROM TE_Kartierboegen WHERE " & _
                               "(Mitarbeiter='" & CStr(UserNr) & "') AND " & _
                               "(Projekt=" & CStr(intProjekt) & ") AND " & _
                               "(Fundort='" & SQLDataString(strFundort) & "') AND " & _
                               "(Datum='" & SQLDataString(strDatum) & "') AND " & _
                               "(Vorlaeufig=" & intFundortVorlaeufig.ToString & ") ORDER BY Nr ASC"

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        Try

            adoCommand = New SqlCeCommand(strSQL, DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                Do While .Read

                    xmlEntry = xmlKartierboegen.CreateElement("Kartierbogen")
                    xmlEntry.SetAttribute("ID", CStr(.Item("ID")))
                    xmlEntry.SetAttribute("Nr", CStr(.Item("Nr")))
                    xmlEntry.SetAttribute("Bemerkung", CStr(.Item("Bemerkung")))
                    xmlRoot.AppendChild(xmlEntry)

                Loop

                .Close()

            End With

        Catch e As Exception

            HandleException("FormCollect.FillKartierboegen", e, True)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        ' Fill combobox
        ClearComboBoxList(cmbKartierbogen.Items)   ' Clear combobox list
        ' ClearComboBoxList receives the old items before they are removed from the combo.
        cmbKartierbogen.Items.Clear()              ' Clear combobox list

        ' Start with empty item
        Dim objClassListItemLink As New ClassListItemLink("[Neuer Kartierbogen]", Nothing)

        ' Item 0 is the marker for a new sheet. cmbKartierbogen_SelectedIndexChanged treats index
        ' 0 as "new" and any other index as a stored sheet.
        cmbKartierbogen.Items.Add(objClassListItemLink)

        For Each xmlEntry In xmlRoot.ChildNodes

            objClassListItemLink = New ClassListItemLink("Kartierbogen " & xmlEntry.GetAttribute("Nr"), xmlEntry)
            cmbKartierbogen.Items.Add(objClassListItemLink)

        Next

        objClassListItemLink = Nothing

        ' Preselect Kartierbogen with requested Nr
        Dim intSelection As Integer = 0       ' Default selection

        ' Picks the item whose Nr equals intKartierbogenNrPreselect. For example, with sheets Nr
        ' 1, 2 and 3 and a preselect of 3, the result is index 3. With a preselect of -1 nothing
        ' matches and index 0 is kept. Item 0 has no linked element, so it is skipped before the
        ' Nr is parsed.
        For Each objClassListItemLink In cmbKartierbogen.Items

            If Not IsNothing(objClassListItemLink.LinkedObject) Then

                Dim intNumberCurrent As Integer = Integer.Parse(CType(objClassListItemLink.LinkedObject, XmlElement).GetAttribute("Nr"))

                If intNumberCurrent.Equals(intKartierbogenNrPreselect) Then

                    ' Select current Nr
                    intSelection = cmbKartierbogen.Items.IndexOf(objClassListItemLink)

                End If

            End If

        Next

        ' Changing the selection raises cmbKartierbogen_SelectedIndexChanged, which sets
        ' booNewKartierbogen and the sheet's ID, Nr and Bemerkung fields from the chosen item.
        cmbKartierbogen.SelectedIndex = intSelection

        xmlEntry = Nothing
        xmlRoot = Nothing

    End Sub
    '*********************************
    '* Subroutine to fill combo SE   *
    '*********************************
    Private Sub FillSE()

        Dim xmlEntry As XmlElement

        ' Reinitialize XmlDocument for SE
        xmlSE = New XmlDocument

        Dim xmlRoot As XmlElement = xmlSE.CreateElement("Liste")
        xmlSE.AppendChild(xmlRoot)

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        ' Find out all SE for this group currently available
        Try

            ' Only SE entries of the current Gruppe parameter are offered.
            adoCommand = New SqlCeCommand("SELECT * FROM TE_SE WHERE (Gruppe='" & SQLDataString(GetParameter("Gruppe", "Text")) & "') ORDER BY Name ASC", DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader
                Do While .Read
                    xmlEntry = xmlSE.CreateElement("SE")
                    xmlEntry.SetAttribute("Name", CStr(.Item("Name")))
                    xmlEntry.SetAttribute("Gruppe", CStr(.Item("Gruppe")))
                    xmlRoot.AppendChild(xmlEntry)
                Loop
                .Close()
            End With

        Catch e As Exception

            HandleException("FormCollect.FillSE", e, True)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        ' Fill combobox
        ClearComboBoxList(cmbSE.Items)    ' Clear combobox list
        cmbSE.Items.Clear()               ' Clear combobox list

        ' Start with empty item
        Dim objClassListItemLink As New ClassListItemLink("[Bitte SE auswählen]", Nothing)
        cmbSE.Items.Add(objClassListItemLink)

        For Each xmlEntry In xmlRoot.ChildNodes
            objClassListItemLink = New ClassListItemLink(xmlEntry.GetAttribute("Name"), xmlEntry)
            cmbSE.Items.Add(objClassListItemLink)
        Next
        objClassListItemLink = Nothing

        ' Load last chosen value
        SetPreferred(cmbSE, PreferredSE, 0)   ' Select last chosen value or first item

        ' Enable or disable combobox, depending on number of items 
        cmbSE.Enabled = cmbSE.Items.Count > 1
        xmlEntry = Nothing
        xmlRoot = Nothing

    End Sub
    '***************************************
    '* Subroutine to fill combo Stadium+Lage   *
    '***************************************
    Private Sub FillStadien()

        Dim xmlEntry As XmlElement

        ' Reinitialize XmlDocument for stadien
        xmlStadien = New XmlDocument

        Dim xmlRoot As XmlElement = xmlStadien.CreateElement("Liste")
        xmlStadien.AppendChild(xmlRoot)

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        ' Find out all Stadien for the selected SE
        Try

            ' DISTINCT is used because TE_Stadium_Verhalten holds one row per Stadium and
            ' Verhalten pair, and a Stadium would otherwise appear once per Verhalten. It relies
            ' on strSE having been set by cmbSE_SelectedIndexChanged before this call.
            adoCommand = New SqlCeCommand("SELECT DISTINCT Stadium FROM TE_Stadium_Verhalten " & _
                                          "WHERE(SE='" & SQLDataString(strSE) & _
                                          "') ORDER BY Stadium ASC", DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                Do While .Read

                    xmlEntry = xmlStadien.CreateElement("Stadium")
                    xmlEntry.SetAttribute("Text", CStr(.Item("Stadium")))
                    xmlRoot.AppendChild(xmlEntry)

                Loop

                .Close()

            End With

        Catch e As Exception

            HandleException("FormCollect.FillStadien", e, True)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        ' Fill combobox
        ClearComboBoxList(cmbStadium.Items)     ' Clear combobox list
        cmbStadium.Items.Clear()                ' Clear combobox list

        ' Start with empty item
        Dim objClassListItemLink As New ClassListItemLink("[Bitte Stadium auswählen]", Nothing)

        cmbStadium.Items.Add(objClassListItemLink)

        For Each xmlEntry In xmlRoot.ChildNodes

            objClassListItemLink = New ClassListItemLink(xmlEntry.GetAttribute("Text"), xmlEntry)
            cmbStadium.Items.Add(objClassListItemLink)

        Next

        objClassListItemLink = Nothing

        ' Load last chosen value
        SetPreferred(cmbStadium, PreferredStadium, 0)   ' Select last chosen value or first item

        xmlEntry = Nothing
        xmlRoot = Nothing

    End Sub
    '**************************************
    '* Subroutine to fill combo Synonymtyp  *
    '**************************************
    Private Sub FillSynonymtypen()

        Dim xmlEntry As XmlElement

        ' Reinitialize XmlDocument for Synonymtyps
        xmlSynonymtypen = New XmlDocument

        Dim xmlRoot As XmlElement = xmlSynonymtypen.CreateElement("Liste")
        xmlSynonymtypen.AppendChild(xmlRoot)

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        ' Find out all Synonymtyps
        Try

            adoCommand = New SqlCeCommand("SELECT * FROM TE_Synonymtypen ORDER BY Name ASC", DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                Do While .Read

                    xmlEntry = xmlSynonymtypen.CreateElement("Synonymtyp")
                    xmlEntry.SetAttribute("Name", CStr(.Item("Name")))
                    xmlRoot.AppendChild(xmlEntry)

                Loop

                .Close()

            End With

        Catch e As Exception

            HandleException("FormCollect.FillSynonymtypen", e, True)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        ' Fill combobox
        ClearComboBoxList(cmbSynonymtyp.Items)      ' Clear combobox list
        cmbSynonymtyp.Items.Clear()                 ' Clear combobox list

        ' Start with empty item
        Dim objClassListItemLink As New ClassListItemLink("[Bitte Synonymtyp auswählen]", Nothing)

        cmbSynonymtyp.Items.Add(objClassListItemLink)

        ' Add two non-parameter items
        objClassListItemLink = New ClassListItemLink("[Art (lat), kein Synonym]", Nothing)
        cmbSynonymtyp.Items.Add(objClassListItemLink)

        objClassListItemLink = New ClassListItemLink("[Art (dt), kein Synonym]", Nothing)
        cmbSynonymtyp.Items.Add(objClassListItemLink)

        For Each xmlEntry In xmlRoot.ChildNodes

            objClassListItemLink = New ClassListItemLink(xmlEntry.GetAttribute("Name"), xmlEntry)
            cmbSynonymtyp.Items.Add(objClassListItemLink)

        Next

        objClassListItemLink = Nothing

        ' Load last chosen value
        SetPreferred(cmbSynonymtyp, PreferredSynonymtyp, 0)   ' Select last chosen value or first item

        xmlEntry = Nothing
        xmlRoot = Nothing

    End Sub
    '******************************************
    '* Subroutine to fill combo Verhalten*
    '******************************************
    Private Sub FillVerhalten()

        Dim xmlEntry As XmlElement

        ' Reinitialize XmlDocument for Verhalten
        xmlVerhalten = New XmlDocument

        Dim xmlRoot As XmlElement = xmlVerhalten.CreateElement("Liste")
        xmlVerhalten.AppendChild(xmlRoot)

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        ' Find out all Verhalten for the selected SE and Stadium
        Try
            ' Lists only the Verhalten values valid for the selected SE and Stadium pair, both
            ' taken from fields set by the combo handlers.
            adoCommand = New SqlCeCommand("SELECT DISTINCT Verhalten FROM TE_Stadium_Verhalten " & _
                                          "WHERE (SE='" & SQLDataString(strSE) & _
                                          "') AND (Stadium='" & SQLDataString(strStadium) & _
                                          "') ORDER BY Verhalten ASC", DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader
                Do While .Read
                    xmlEntry = xmlVerhalten.CreateElement("Verhalten")
                    xmlEntry.SetAttribute("Text", CStr(.Item("Verhalten")))
                    xmlRoot.AppendChild(xmlEntry)
                Loop
                .Close()
            End With

        Catch e As Exception
            HandleException("FormCollect.FillVerhalten", e, True)
        Finally
            ClearObject(adoReader)
            ClearObject(adoCommand)
        End Try

        ' Fill combobox
        ClearComboBoxList(cmbVerhalten.Items)     ' Clear combobox list
        cmbVerhalten.Items.Clear()                ' Clear combobox list

        ' Start with empty item
        Dim objClassListItemLink As New ClassListItemLink("[Bitte Verhalten auswählen]", Nothing)

        cmbVerhalten.Items.Add(objClassListItemLink)

        For Each xmlEntry In xmlRoot.ChildNodes
            objClassListItemLink = New ClassListItemLink(xmlEntry.GetAttribute("Text"), xmlEntry)
            cmbVerhalten.Items.Add(objClassListItemLink)
        Next
        objClassListItemLink = Nothing

        ' Load last chosen value
        SetPreferred(cmbVerhalten, PreferredVerhalten, 0)   ' Select last chosen value or first item

        xmlEntry = Nothing
        xmlRoot = Nothing

    End Sub
    '*************************************
    '* Function to disable Controls      *
    '*************************************
    Private Sub FormDisable()

        ' Initialize array list where enabled stateof controls is saved
        arrEnableControls = New ArrayList           ' Initialize ArrayList

        Dim frmControl As Control

        For Each frmControl In Controls

            If frmControl.Enabled = True Then
                arrEnableControls.Add(frmControl)   ' Add enabled control to ArrayList
                frmControl.Enabled = False          ' Disable this control
            End If

        Next

        ' Give some time to enable GUI refresh
        Application.DoEvents()

    End Sub
    '*******************************
    '* Function to enable Controls *
    '*******************************
    Private Sub FormEnable()
        ' Enabled all control enabled before last FormDisable
        Dim frmControl As Control

        ' Check if arrayList has been produced before
        If Not IsNothing(arrEnableControls) Then
            ' Only controls recorded by the last FormDisable are re-enabled. When no list exists,
            ' nothing changes.
            For Each frmControl In arrEnableControls
                ' Re-enable control
                frmControl.Enabled = True
            Next
        End If

        ' Delete ArraryList reference
        ClearObject(arrEnableControls)

        ' Give some time to enable GUI refresh
        Application.DoEvents()

    End Sub
    '***************************************************
    '* Function to get next Kartierbogen number
    '***************************************************
    Private Function GetNextKartierbogenNr() As Integer

        ' Stays 0 when the query throws, because the Catch block only clears the exception.
        Dim intNextKartierbogenNr As Integer = 0 ' Default

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        Try

            ' MAX(Nr) is taken over the same sheet set that FillKartierboegen lists.
            adoCommand = New SqlCeCommand("SELECT MAX(Nr) AS Nummer FROM TE_Kartierboegen WHERE (Mitarbeiter=" & CStr(UserNr) & ") AND " & _
                                          "(Projekt=" & CStr(intProjekt) & ") AND (Datum='" & SQLDataString(strDatum) & "') AND " & _
                                          "(Fundort='" & SQLDataString(strFundort) & "') AND (Vorlaeufig=" & intFundortVorlaeufig & ")", DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                If .Read Then

                    ' With no sheets yet, MAX returns DBNull and numbering starts at 1. Otherwise
                    ' the result is the highest Nr plus 1; for example, sheets 1, 2 and 4 give 5,
                    ' since gaps are not refilled.
                    If .Item("Nummer") Is Convert.DBNull Then

                        intNextKartierbogenNr = 1

                    Else

                        intNextKartierbogenNr = CInt(.Item("Nummer") + 1)

                    End If

                Else

                    Throw New Exception("Fehler bei Ermittlung der nächsten Kartierbogennummer!")

                End If

                .Close()

            End With

        Catch ex As Exception

            ClearObject(ex)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        GetNextKartierbogenNr = intNextKartierbogenNr

    End Function
    '**********************************************************
    '*  Subroutine to read a parameter from GUI environment   *
    '**********************************************************
    Private Function GetParameter(ByVal strType As String, ByVal strKey As String) As String
        ' Finds the first element named strType anywhere under the document's first child and
        ' returns its strKey attribute. The first child must be an element for the cast to work. A
        ' missing element makes Item(0) Nothing and the call throws, while a missing attribute
        ' yields an empty string.
        Return CType(CType(xmlParameter.FirstChild, XmlElement).GetElementsByTagName(strType).Item(0), XmlElement).GetAttribute(strKey)
    End Function
    '************************************************************
    '* Function to figure out if a Beobachtung already has been *
    '* registered.                                              *
    '************************************************************
    Private Function HasBeobachtung(ByVal KartierbogenID As Integer) As Boolean

        ' Define variables
        Dim booHasBeobachtung As Boolean = False

        ' Try figure out
        Dim strSQL As String

        ' A duplicate means the same sheet, ArtID, Stadium and Verhalten. Anzahl and Sonstiges do
        ' not count.
        strSQL = "SELECT COUNT(ID) AS Anzahl FROM TE_Beobachtungen"
        strSQL = strSQL & " WHERE (Kartierbogen=" & KartierbogenID & ")"
        strSQL = strSQL & " AND (ArtID=" & CStr(intArtID) & ")" & _
                          " AND (Stadium='" & SQLDataString(strStadium) & "')" & _
                          " AND (Verhalten='" & SQLDataString(strVerhalten) & "')"

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        Try

            adoCommand = New SqlCeCommand(strSQL, DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                If .Read Then

                    ' Stays False when the query fails, after HandleException has reported the
                    ' error.
                    booHasBeobachtung = .Item("Anzahl") > 0

                End If

                .Close()

            End With

        Catch e As Exception

            HandleException("FormCollect.HasBeobachtung", e, True)

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

        End Try

        HasBeobachtung = booHasBeobachtung

    End Function
    '*********************************************************************
    '* Subroutine to initialize GUI                                      *
    '*********************************************************************
    Private Sub Init(ByVal Parameter As XmlDocument, ByVal DataRow As DataRow)

        ' Both values must be stored first, because GetParameter and Mode read xmlParameter and
        ' change mode reads objParameterRow.
        xmlParameter = Parameter                ' Save parameter
        objParameterRow = DataRow               ' Save parameter data row

        ' Variable for vorläufigen Fundort
        booFundortVorlaeufig = (GetParameter("Fundort", "Text") = "kein")

        If booFundortVorlaeufig = True Then

            intFundortVorlaeufig = 1

        Else

            intFundortVorlaeufig = 0

        End If

        intProjekt = Integer.Parse(GetParameter("Projekt", "ProjektNr"))    ' Set Projekt
        strDatum = GetParameter("Datum", "Value")                       ' Set Datum
        strFundort = GetParameter("Fundort", "Text")                    ' Set Fundort
        strGruppe = GetParameter("Gruppe", "Text")                      ' Set Gruppe
        strVorFundort = GetParameter("VorFundort", "Text")              ' Set vorläufiger Fundort
        ' VorFundortExists must hold "True" or "False" (any case) for Boolean.Parse. Otherwise
        ' Init throws here.
        booFirstSave = Not Boolean.Parse(GetParameter("VorFundortExists", "Value"))  ' Do we talk about a completely new vorläufigen Fundort ?

        ' Form
        Me.Text = "Dakapo! Mobil"

        ' Label
        If booFundortVorlaeufig Then            ' Set Label for current Fundort

            lblFundort.Text = Chr(34) + GetParameter("VorFundort", "Text") + Chr(34)

        Else

            lblFundort.Text = GetParameter("Fundort", "Text")

        End If

        lblGruppeValue.Text = GetParameter("Gruppe", "Text")

        ' Menus
        mnuExtrasVorkartierung.Enabled = Not (Mode = enumMode.ModeChange) And GetParameter("Fundort", "Text") = "kein"   ' Vorkartierung
        mnuExtrasVorkartierung.Checked = PreferredVorkartierung And mnuExtrasVorkartierung.Enabled
        mnuExtrasOther.Checked = PreferredOther   ' Sonstiges

        ' Run for mode "change"
        If Mode = enumMode.ModeChange Then

            intArtID = CType(objParameterRow.Item("ArtID"), Integer)    ' ArtID
            txtName.Text = CType(objParameterRow.Item("ArtNameLatein"), String)          ' Art Name (lat.)
            intAnzahl = CType(objParameterRow.Item("Anzahl"), Integer)  ' Anzahl
            txtAnzahl.Text = intAnzahl.ToString                         ' Anzahl
            txtSonstiges.Text = CType(objParameterRow.Item("Sonstiges"), String)        ' Anmerkungen
            intKartierbogenNrPreselect = CType(objParameterRow.Item("BogenNr"), Integer)  ' Kartierbogen Nr

            ' The preferences are set before the combos are filled so that SetPreferred selects
            ' the record's values. Selecting the SE then fills the Stadien through the handler,
            ' and selecting the Stadium fills the Verhalten.
            PreferredSE = CType(objParameterRow.Item("SE"), String)
            PreferredStadium = CType(objParameterRow.Item("Stadium"), String)
            PreferredSynonymtyp = "[Art (lat), kein Synonym]"
            PreferredVerhalten = CType(objParameterRow.Item("Verhalten"), String)

            FillKartierboegen()         ' Fill combobox
            FillSE()                    ' Fill combobox
            FillSynonymtypen()          ' Fill combobox

            ' This must come after the fills and after txtName was set. Both the txtName text
            ' change and the Synonymtyp selection handler reset NameConfirmed to False, and this
            ' line restores it for the record's already valid ArtID.
            NameConfirmed = True

            ' Add new Fundort
            btnNeuFundort.Text = "Speichern"

            ' Add new species
            btnNeuArt.Visible = False

        ElseIf Mode = enumMode.ModeNew Then

            ' -1 matches no sheet Nr, so FillKartierboegen leaves "[Neuer Kartierbogen]" selected.
            intKartierbogenNrPreselect = -1
            FillKartierboegen()         ' Fill combobox
            FillSE()                    ' Fill combobox
            FillSynonymtypen()          ' Fill combobox

            ClearSelections()           ' Clear txtName, txtAnzahl and txtSonstiges
        Else
            MsgBox("Illegaler Modus übergeben!", MsgBoxStyle.Critical, "Interner Fehler...")
        End If

    End Sub
    '***************************************************************************
    '* Function to figure if Beoachtung is the only one in this KartierbogenID *
    '***************************************************************************
    Private Function IsOnlyBeobachtung(ByVal KartierbogenID As Integer, ByVal BeobachtungID As Integer) As Boolean

        ' Define variables
        Dim booIsOnlyBeobachtung As Boolean = True

        ' Try figure out number
        Dim strSQL As String

        ' Loads the IDs of all rows that would duplicate the edited values, so that the record's
        ' own row can be told apart.
        strSQL = "SELECT ID FROM TE_Beobachtungen"
        strSQL = strSQL & " WHERE (Kartierbogen=" & KartierbogenID & ")"
        strSQL = strSQL & " AND (ArtID=" & CStr(intArtID) & ")" & _
                          " AND (Stadium='" & SQLDataString(strStadium) & "')" & _
                          " AND (Verhalten='" & SQLDataString(strVerhalten) & "')"

        Dim adoDataAdapter As SqlCeDataAdapter  ' New SqlDataAdapter
        Dim tblDataTable As New DataTable("Beobachtungen")   ' New DataTable

        Try

            adoDataAdapter = New SqlCeDataAdapter(strSQL, DBConnection)
            adoDataAdapter.Fill(tblDataTable)

            If tblDataTable.Rows.Count > 0 Then

                ' Returns True when nothing matches, or when exactly one row matches and it is the
                ' edited record itself. For example, when editing ID 17: rows {17} give True,
                ' while {17, 20} and {20} give False. A failed query keeps the True default.
                booIsOnlyBeobachtung = CType((tblDataTable.Rows.Count = 1) And (tblDataTable.Rows(0).Item("ID")) = BeobachtungID, Boolean)

            End If

        Catch e As Exception

            HandleException("FormCollect.IsOnlyBeobachtung", e, True)

        Finally

            ClearObject(adoDataAdapter)
            ClearObject(tblDataTable)

        End Try

        Return booIsOnlyBeobachtung

    End Function
    '********************************************************
    '* Subroutine to look up the currently typed Synonym/Art*
    '********************************************************
    Private Sub LookUpName()

        ' This local shadows the field of the same name and stays False, so on cancel the Or below
        ' keeps the current NameConfirmed value.
        Dim booNameConfirmed As Boolean = False
        Dim strSelect As String
        Dim strColumn As String
        Dim objSelect As FormSelect

        Dim xmlDoc As New XmlDocument
        Dim xmlParent As XmlElement
        Dim xmlRoot As XmlElement = xmlDoc.CreateElement("Data")
        Dim xmlChild As XmlElement
        Dim xmlHeader As XmlElement
        Dim xmlItems As XmlElement

        xmlDoc.AppendChild(xmlRoot)

        ' Define SQL selection
        If cmbSynonymtyp.SelectedIndex = 1 Then

            strSelect = "SELECT TE_Arten.ID as ID, TE_Arten.NameLatein AS Anzeige " & _
            "FROM TE_Arten WHERE (TE_Arten.SE='" & SQLDataString(strSE) & _
            "') AND (TE_Arten.NameLatein LIKE '" & SQLDataString(txtName.Text) & "%') " & _
            "ORDER BY Anzeige ASC"

            strColumn = "Art (lateinisch)"

        ElseIf cmbSynonymtyp.SelectedIndex = 2 Then

            strSelect = "SELECT TE_Arten.ID as ID, TE_Arten.NameDeutsch AS Anzeige " & _
            "FROM TE_Arten WHERE (TE_Arten.SE='" & SQLDataString(strSE) & _
            "') AND (TE_Arten.NameDeutsch LIKE '" & SQLDataString(txtName.Text) & "%') " & _
            "ORDER BY Anzeige ASC"

            strColumn = "Art (deutsch)"

        ElseIf cmbSynonymtyp.SelectedIndex > 2 Then

            strSelect = "SELECT TE_Arten.ID AS ID, TE_Synonyme.Text AS Anzeige " & _
            "FROM TE_Arten, TE_Synonyme WHERE " & _
            "(TE_Arten.SE='" & SQLDataString(strSE) & "') " & _
            "AND (TE_Arten.ID=TE_Synonyme.ArtID) " & _
            "AND (TE_Synonyme.Text LIKE '" & SQLDataString(txtName.Text) & "%') " & _
            "AND (TE_Synonyme.Synonymtyp = '" & SQLDataString(strSynonymTyp) & "') " & _
            "ORDER BY Anzeige ASC"

            strColumn = "Synonym"

        Else

            ' Nothing to do
            Exit Sub

        End If

        FormDisable()

        Dim adoCommand As SqlCeCommand
        Dim adoReader As SqlCeDataReader

        '*****************************************************
        '* SQL query to get all closely matching Art or Synonyme
        '*****************************************************
        Try

            adoCommand = New SqlCeCommand(strSelect, DBConnection)
            adoReader = adoCommand.ExecuteReader

            With adoReader

                Do While .Read

                    xmlChild = xmlDoc.CreateElement("Art")
                    xmlChild.SetAttribute("ID", CStr(.Item("ID")))
                    xmlChild.SetAttribute("Anzeige", CStr(.Item("Anzeige")))
                    xmlRoot.AppendChild(xmlChild)

                Loop

                .Close()

            End With

        Catch e As Exception

            HandleException("FormCollect.LookUpName", e, True)

            ' The Finally block still runs on this exit and re-enables the form.
            Exit Sub

        Finally

            ClearObject(adoReader)
            ClearObject(adoCommand)

            FormEnable()

        End Try

        ' Converts the raw results into the Select/Header/Items layout that FormSelect is given:
        ' one column 220 wide, and per result an Item showing Anzeige as Column_0, with the
        ' original Art element imported as its first child.
        xmlParent = CType(xmlDoc.FirstChild, XmlElement)

        Dim xmlSelect As XmlDocument = New XmlDocument

        xmlRoot = xmlSelect.CreateElement("Select")
        xmlSelect.AppendChild(xmlRoot)

        ' Append header
        xmlHeader = xmlSelect.CreateElement("Header")   ' Wie heisst die Spalte
        xmlRoot.AppendChild(xmlHeader)

        xmlChild = xmlSelect.CreateElement("Column")
        xmlChild.SetAttribute("Text", strColumn)
        xmlChild.SetAttribute("Width", "220")
        xmlHeader.AppendChild(xmlChild)

        ' Append items
        xmlItems = xmlSelect.CreateElement("Items")   ' Wie heissen die Einträge
        xmlRoot.AppendChild(xmlItems)

        For Each xmlChild In xmlParent.ChildNodes

            Dim xmlItem As XmlElement
            xmlItem = xmlSelect.CreateElement("Item")
            xmlItem.SetAttribute("Column_0", xmlChild.GetAttribute("Anzeige"))
            ' The imported Art element keeps ID and Anzeige, and the OK branch reads them back
            ' through SelectedElement.FirstChild.
            xmlItem.AppendChild(xmlSelect.ImportNode(xmlChild, True))
            xmlItems.AppendChild(xmlItem)

        Next

        ' Actually a selection has to be made
        objSelect = New FormSelect(xmlSelect)

        If objSelect.ShowDialog() = DialogResult.OK Then
            '*****************************************
            '* Does this Name actually exist in table *
            '*****************************************
            txtName.Text = CType(objSelect.SelectedElement.FirstChild, XmlElement).GetAttribute("Anzeige")
            intArtID = Integer.Parse(CType(objSelect.SelectedElement.FirstChild, XmlElement).GetAttribute("ID"))

            NameConfirmed = True
        Else
            ' On cancel, or with no match chosen, an earlier confirmation stays in force.
            NameConfirmed = booNameConfirmed Or NameConfirmed
        End If

        ClearObject(objSelect)

        xmlDoc = Nothing
        xmlSelect = Nothing
        xmlRoot = Nothing
        xmlHeader = Nothing
        xmlParent = Nothing
        xmlChild = Nothing
        xmlItems = Nothing

        FormEnable()

    End Sub
    '********************************************************
    '* Subroutine to look up the currently typed Synonym/Art*
    '********************************************************
    Private Sub LookUpNameExactly()

        Dim strSelection As String

        ' Define SQL selection
        If cmbSynonymtyp.SelectedIndex = 1 Then

            strSelection = "SELECT TE_Arten.ID as ID, TE_Arten.NameLatein AS Anzeige " & _
                           "FROM TE_Arten WHERE  (TE_Arten.SE='" & SQLDataString(strSE) & _
                           "') AND (TE_Arten.NameLatein = '" & SQLDataString(txtName.Text) & "')"

        ElseIf cmbSynonymtyp.SelectedIndex = 2 Then

            strSelection = "SELECT TE_Arten.ID as ID, TE_Arten.NameDeutsch AS Anzeige " & _
                           "FROM TE_Arten WHERE (TE_Arten.SE='" & SQLDataString(strSE) & _
                           "') AND (TE_Arten.NameDeutsch = '" & SQLDataString(txtName.Text) & "')"

        ElseIf cmbSynonymtyp.SelectedIndex > 2 Then

            strSelection = "SELECT TE_Arten.ID AS ID, TE_Synonyme.Text AS Anzeige " & _
                           "FROM TE_Arten, TE_Synonyme WHERE " & _
                           "(TE_Arten.SE='" & SQLDataString(strSE) & "') " & _
                           "AND (TE_Arten.ID=TE_Synonyme.ArtID) " & _
                           "AND (TE_Synonyme.Text = '" & SQLDataString(txtName.Text) & "') " & _
                           "AND (TE_Synonyme.Synonymtyp = '" & SQLDataString(strSynonymTyp) & "')"

        Else
            Exit Sub
        End If

        ' Set form disabled
        FormDisable()

        Dim tblSelect As DataTable
        Dim adoDataAdapter As SqlCeDataAdapter ' New SqlDataAdapter

        ' SQL query to get exact matching Art or Synonyme
        Try

            adoDataAdapter = New SqlCeDataAdapter(strSelection, DBConnection)
            tblSelect = New DataTable("Namen")
            adoDataAdapter.Fill(tblSelect)

            ' A name must identify one species. More than one row means the same text exists for
            ' several species in this SE, and it is refused just like no match at all.
            If tblSelect.Rows.Count > 1 Then

                ' Is not allowed
                MsgBox("Der gesuchte Name ist nicht eindeutig!", MsgBoxStyle.Exclamation)
                txtName.Focus()

            ElseIf tblSelect.Rows.Count = 1 Then

                ' All OK - Table contains exactly one record
                txtName.Text = CType(tblSelect.Rows(0).Item("Anzeige"), String)
                intArtID = Integer.Parse(CType(tblSelect.Rows(0).Item("ID"), String))
                NameConfirmed = True
            Else

                ' Is not allowed
                MsgBox("Der gesuchte Name wurde nicht gefunden!", MsgBoxStyle.Exclamation)
                txtName.Focus()

            End If

        Catch e As Exception

            HandleException("FormCollect.LookUpNameExactly", e, True)

            ' The Finally block runs before this exit, so the form is re-enabled either way.
            Exit Sub

        Finally

            ClearObject(adoDataAdapter)
            ClearObject(tblSelect)

            FormEnable()

        End Try

    End Sub

    '*******************************************************
    '* Function to handle saving process for  Beobachtung  *
    '*******************************************************
    Private Function SaveBeobachtung() As Boolean

        Dim intID As Integer

        Dim xmlParent As New XmlDocument
        Dim xmlRoot As XmlElement
        Dim xmlEntry As XmlElement
        Dim xmlAttribut As XmlAttribute
        Dim adoDataAdapter As SqlCeDataAdapter
        Dim adoDataRow As DataRow
        Dim tblDataTable As DataTable
        Dim adoCommandBuilder As SqlCeCommandBuilder

        FormDisable()

        ' The sheet is stored first so that intKartierbogenID refers to a database row; a new
        ' sheet gets its ID only here. If that fails, nothing is saved for the Beobachtung.
        If SaveKartierbogen() = False Then

            FormEnable()

            Return False

        End If

        ' Set some value according to mode
        If Mode = enumMode.ModeNew Then
            ' New Fundort
            If mnuExtrasVorkartierung.Checked = True Then

                strSE = ""
                strStadium = ""
                strSynonymTyp = ""
                strVerhalten = ""
                intAnzahl = -1
                intArtID = -1

            End If

        End If

        If Mode = enumMode.ModeNew Then

            ' New entries are refused if the same species, Stadium and Verhalten already exist on
            ' this sheet. Edits pass when the only match is the record itself.
            If HasBeobachtung(intKartierbogenID) Then
                ' Has already been registered
                MsgBox("Dieser Eintrag ist bereits vorhanden.", MsgBoxStyle.Exclamation, "Doppelter Eintrag...")
                FormEnable()

                Return False

            End If

        ElseIf Mode = enumMode.ModeChange Then

            If Not IsOnlyBeobachtung(intKartierbogenID, CType(objParameterRow.Item("ID"), Integer)) Then
                ' Has already been registered
                MsgBox("Dieser Eintrag ist bereits vorhanden.", MsgBoxStyle.Exclamation, "Doppelter Eintrag...")
                FormEnable()

                Return False

            End If

        End If

        ' Create container
        xmlRoot = xmlParent.CreateElement("Beobachtung")
        xmlParent.AppendChild(xmlRoot)

        ' Data of current record
        xmlEntry = xmlParent.CreateElement("Daten")
        xmlEntry.SetAttribute("Anzahl", intAnzahl.ToString)
        xmlEntry.SetAttribute("ArtID", intArtID.ToString)
        xmlEntry.SetAttribute("Datum", strDatum)
        xmlEntry.SetAttribute("Fundort", GetParameter("Fundort", "Text"))
        xmlEntry.SetAttribute("Gruppe", GetParameter("Gruppe", "Text"))
        xmlEntry.SetAttribute("Kartierbogen", CStr(intKartierbogenID))
        xmlEntry.SetAttribute("Mitarbeiter", UserNr.ToString)
        xmlEntry.SetAttribute("ProjektNr", CType(intProjekt, String))
        xmlEntry.SetAttribute("SE", strSE)
        xmlEntry.SetAttribute("Sonstiges", strSonstiges)
        xmlEntry.SetAttribute("Stadium", strStadium)
        xmlEntry.SetAttribute("Verhalten", strVerhalten)
        xmlEntry.SetAttribute("Vorlaeufiger_Fundort", GetParameter("VorFundort", "Text"))
        xmlEntry.SetAttribute("Vorlaeufiger_Beschreibung", GetParameter("VorBeschreibung", "Text"))
        xmlRoot.AppendChild(xmlEntry)
        '*************************
        '* Update or insert data *
        '*************************
        If Mode = enumMode.ModeNew Then

            Try

                ' "(1=0)" returns no rows, only the table schema, so NewRow gets the right
                ' columns. The command builder then generates the insert used by Update.
                adoDataAdapter = New SqlCeDataAdapter("SELECT * FROM TE_Beobachtungen WHERE (1=0)", DBConnection)
                tblDataTable = New DataTable("Beobachtungen")
                adoCommandBuilder = New SqlCeCommandBuilder(adoDataAdapter)
                adoDataAdapter.Fill(tblDataTable)
                adoDataRow = tblDataTable.NewRow()

                For Each xmlAttribut In xmlEntry.Attributes

                    adoDataRow.Item(xmlAttribut.Name) = xmlAttribut.Value

                Next

                tblDataTable.Rows.Add(adoDataRow)
                adoDataAdapter.Update(tblDataTable)
                ' The ID is not known before the insert. It is taken from GetIdentity right after
                ' Update and accepted so the row does not appear modified.
                adoDataRow.Item("ID") = GetIdentity()
                adoDataRow.AcceptChanges()
                intID = CType(adoDataRow.Item("ID"), Integer)

                ' Save first save of vorläufiger Fundort
                booFirstSave = False

            Catch e As Exception

                HandleException("FormCollect.SaveBeobachtung", e, True)
                FormEnable()

                Return False

            Finally

                ClearObject(adoDataAdapter)
                ClearObject(adoDataRow)
                ClearObject(tblDataTable)
                ClearObject(adoCommandBuilder)

            End Try

        ElseIf Mode = enumMode.ModeChange Then

            For Each xmlAttribut In xmlEntry.Attributes

                ' In change mode nothing is written to the database here. The caller's DataRow
                ' receives the new values and keeps its ID.
                objParameterRow.Item(xmlAttribut.Name) = xmlAttribut.Value

            Next
            ' intID
            intID = CType(objParameterRow.Item("ID"), Integer)

        Else

            ' Do not save
            FormEnable()

            Return False

        End If
        '**************************************
        '* Write a backupfile for each record *
        '**************************************
        xmlRoot.SetAttribute("ID", intID.ToString)

        Try

            SaveXML(xmlParent, PathBackup & "Beobachtung_" & intID.ToString + ".xml")

        Catch e As Exception

            HandleException("FormCollect.SaveBeobachtung", e, True)

        End Try

        xmlAttribut = Nothing
        xmlParent = Nothing
        xmlRoot = Nothing
        xmlEntry = Nothing

        FormEnable()

        Return True

    End Function

    '****************************************************
    '*  Function to write a backupfile of a kartierbogen*
    '****************************************************
    Private Function SaveKartierbogen() As Boolean

        Dim xmlParent As XmlDocument = New XmlDocument
        Dim xmlChild As XmlElement
        Dim xmlAttribut As XmlAttribute

        ' If we are dealing with a new Kartierbogen then set Nr.
        If booNewKartierbogen Then

            intKartierbogenNr = GetNextKartierbogenNr()

        End If
        '****************************
        '* Insert or update Daten   *
        '****************************
        Dim xmlRoot As XmlElement = xmlParent.CreateElement("Kartierbogen")
        xmlParent.AppendChild(xmlRoot)

        ' Data of current record
        xmlChild = xmlParent.CreateElement("Daten")
        xmlChild.SetAttribute("Bemerkung", strBemerkung)
        xmlChild.SetAttribute("Datum", strDatum)
        xmlChild.SetAttribute("Fundort", strFundort)
        xmlChild.SetAttribute("Gruppe", strGruppe)
        xmlChild.SetAttribute("Mitarbeiter", UserNr.ToString)
        xmlChild.SetAttribute("Nr", CType(intKartierbogenNr, String))
        xmlChild.SetAttribute("Projekt", CStr(intProjekt))
        xmlChild.SetAttribute("Vorlaeufig", CType(intFundortVorlaeufig, String))
        xmlRoot.AppendChild(xmlChild)

        ' Sql statement
        Dim strSql As String

        ' Initialize Datadapter
        Dim adoDataAdapter As SqlCeDataAdapter
        Dim adoDataRow As DataRow
        Dim tblDataTable As DataTable
        Dim adoCommandBuilder As SqlCeCommandBuilder

        Try

            tblDataTable = New DataTable("Kartierboegen")

            ' A new sheet starts from an empty schema row to insert. An existing sheet loads its
            ' row by intKartierbogenID, so that row must exist for Rows(0).
            If booNewKartierbogen Then

                strSql = "SELECT * FROM TE_Kartierboegen WHERE (1=0)"
                adoDataAdapter = New SqlCeDataAdapter(strSql, DBConnection)
                adoDataAdapter.Fill(tblDataTable)
                adoDataRow = tblDataTable.NewRow()
                tblDataTable.Rows.Add(adoDataRow)

            Else

                strSql = "SELECT * FROM TE_Kartierboegen WHERE (ID=" & CStr(intKartierbogenID) & ")"
                adoDataAdapter = New SqlCeDataAdapter(strSql, DBConnection)
                adoDataAdapter.Fill(tblDataTable)
                adoDataRow = tblDataTable.Rows(0)

            End If

            ' Built after the select command exists, so Update can generate the insert or update
            ' statement for this table.
            adoCommandBuilder = New SqlCeCommandBuilder(adoDataAdapter)

        Catch e As Exception

            HandleException("FormCollect.SaveKartierbogen", e, True)

            Return False

        End Try

        For Each xmlAttribut In xmlChild.Attributes
            ' ID is the key and is never copied from the XML. The Daten element has no ID
            ' attribute anyway.
            If Not xmlAttribut.Name.Equals("ID") Then
                adoDataRow.Item(xmlAttribut.Name) = xmlAttribut.Value
            End If
        Next

        Try

            adoDataAdapter.Update(tblDataTable)

            If booNewKartierbogen Then

                ' Only a newly inserted row lacks its ID. It comes from GetIdentity right after
                ' the insert.
                adoDataRow.Item("ID") = GetIdentity()
                adoDataRow.AcceptChanges()

            End If

        Catch e As Exception

            HandleException("FormCollect.SaveKartierbogen", e, True)

            Return False

        Finally

            ClearObject(adoDataAdapter)
            ClearObject(adoCommandBuilder)
            ClearObject(tblDataTable)

        End Try

        ' From here on, intKartierbogenID names the stored row, which SaveBeobachtung uses as the
        ' Kartierbogen value.
        intKartierbogenID = CType(adoDataRow.Item("ID"), Integer)
        xmlRoot.SetAttribute("ID", intKartierbogenID.ToString)
        adoDataRow = Nothing

        '**************************************
        '* Write a backupfile for each record *
        '**************************************
        Try

            ' The backup file is named Kartierbogen_<ID>.xml, and a failure here makes the whole
            ' save return False even though the row is already stored.
            SaveXML(xmlParent, PathBackup & "Kartierbogen_" & CStr(intKartierbogenID) + ".xml")

        Catch e As Exception

            HandleException("FormCollect.SaveKartierbogen", e, True)

            Return False

        End Try

        ' If a new one was added: reselect it
        If booNewKartierbogen Then
            '*************************************************
            '* Preselect Kartierbogen with highest Nr
            '*************************************************
            ' Setting the preselect to the new Nr makes FillKartierboegen select the sheet just
            ' stored.
            intKartierbogenNrPreselect = intKartierbogenNr
            ' Refilling selects the new sheet, and its selection handler sets booNewKartierbogen
            ' to False. Later saves in this form therefore update the sheet instead of inserting
            ' another one.
            FillKartierboegen()

        End If

        xmlAttribut = Nothing
        xmlParent = Nothing
        xmlRoot = Nothing
        xmlChild = Nothing

        Return True

    End Function
#End Region

#Region " GUI Events "
    '*****************************************
    '* Button event to cancel processing     *
    '*****************************************
    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        ' The caller gets Cancel. Records already saved by btnNeuArt stay in the database.
        DialogResult = DialogResult.Cancel
        ' Close form
        Me.Close()
    End Sub
    '*****************************************
    '* Button event for NameLookup           *
    '*****************************************
    Private Sub btnNameLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNameLookup.Click
        LookUpName()
    End Sub
    '*****************************************
    '* Button event to add new species    *
    '*****************************************
    Private Sub btnNeuArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNeuArt.Click
        ' After a successful save, only the name, Anzahl and Sonstiges are cleared. SE, Stadium
        ' and Verhalten stay selected for the next species on the same sheet.
        If SaveBeobachtung() Then
            ClearSelections()

        End If
    End Sub
    '*****************************************
    '* Button event to initiate new Fundort   *
    '*****************************************
    Private Sub btnNeuFundort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNeuFundort.Click
        ' The form closes with OK only after a successful save. In change mode this button is
        ' labelled "Speichern".
        If SaveBeobachtung() Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
    '********************************************************
    '* Combobox event to handle selection of current Kartierbogen
    '********************************************************
    Private Sub cmbKartierbogen_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbKartierbogen.SelectedIndexChanged

        ' Set global values
        booNewKartierbogen = (cmbKartierbogen.SelectedIndex = 0)

        ' Adjust GUI
        CheckSelections()

        ' Items above 0 carry the sheet element. Item 0 leaves ID and Nr at -1 and clears the
        ' comment until SaveKartierbogen creates the sheet.
        If cmbKartierbogen.SelectedIndex > 0 Then

            intKartierbogenID = Integer.Parse(CType(CType(cmbKartierbogen.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("ID"))
            intKartierbogenNr = Integer.Parse(CType(CType(cmbKartierbogen.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Nr"))
            strBemerkung = CType(CType(cmbKartierbogen.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Bemerkung")

        Else
            ' Set ID to -1 and bemerkung to "" --> New Kartierbogen
            intKartierbogenID = -1
            intKartierbogenNr = -1
            strBemerkung = ""

        End If
    End Sub
    '********************************************************
    '* Combobox event to handle selection of current se
    '********************************************************
    Private Sub cmbSE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSE.SelectedIndexChanged
        ' Adjust GUI
        CheckSelections()
        ' Select a se
        If cmbSE.SelectedIndex > 0 Then
            ' strSE must be set before FillStadien, because its query filters on it.
            strSE = CType(CType(cmbSE.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Name")
            ' Fill combobox
            FillStadien()

            ' Set preferred SE
            PreferredSE = cmbSE.SelectedItem.ToString

        Else

            ' Choosing the placeholder clears the SE and forgets the preference, so a later FillSE
            ' starts unselected.
            strSE = ""

            ' No se
            PreferredSE = ""

        End If
    End Sub
    '********************************************************
    '* Combobox event to handle selection of current Stadium+Lage
    '********************************************************
    Private Sub cmbStadium_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStadium.SelectedIndexChanged
        ' Adjust GUI
        CheckSelections()
        ' Select a Stadium+Lage
        If cmbStadium.SelectedIndex > 0 Then
            ' strStadium must be set before FillVerhalten, whose query filters on both SE and
            ' Stadium.
            strStadium = CType(CType(cmbStadium.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Text")
            ' Fill combobox
            FillVerhalten()

            ' Set preferred Stadium+Lage
            PreferredStadium = cmbStadium.SelectedItem.ToString

        Else

            strStadium = ""

            ' No Stadium+Lage
            PreferredStadium = ""

        End If
    End Sub
    '********************************************************
    '* Combobox event to handle selection of current Synonymtyp
    '********************************************************
    Private Sub cmbSynonymtyp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSynonymtyp.SelectedIndexChanged
        ' Adjust GUI
        CheckSelections()
        ' Select a Synonymtyp
        If cmbSynonymtyp.SelectedIndex > 2 Then

            ' Set preferred Synonymtyp
            PreferredSynonymtyp = cmbSynonymtyp.SelectedItem.ToString

            ' Get the Synonymtyp
            strSynonymTyp = CType(CType(cmbSynonymtyp.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Name")

        ElseIf cmbSynonymtyp.SelectedIndex = 1 Or cmbSynonymtyp.SelectedIndex = 2 Then

            ' Set preferred Synonymtyp
            PreferredSynonymtyp = cmbSynonymtyp.SelectedItem.ToString

            ' No Synonymtyp involved
            strSynonymTyp = ""

        Else

            ' No Synonymtyp
            PreferredSynonymtyp = ""

            ' No Synonymtyp
            strSynonymTyp = ""

        End If

        ' Set name unconfirmed
        NameConfirmed = False
    End Sub
    '********************************************************
    '* Combobox event to handle selection of current Verhalten
    '********************************************************
    Private Sub cmbVerhalten_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVerhalten.SelectedIndexChanged
        ' Adjust GUI
        CheckSelections()
        ' Select a Verhalten
        If cmbVerhalten.SelectedIndex > 0 Then
            ' strVerhalten feeds the duplicate checks and the saved record.
            strVerhalten = CType(CType(cmbVerhalten.SelectedItem, ClassListItemLink).LinkedObject, XmlElement).GetAttribute("Text")
            ' Set preferred Verhalten
            PreferredVerhalten = cmbVerhalten.SelectedItem.ToString

        Else

            strVerhalten = ""

            ' No Verhalten
            PreferredVerhalten = ""

        End If
    End Sub
    '**************************************************
    '* Form event to release references to objects
    '**************************************************
    Private Sub FormCollect_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ' Release references the configuration objects
        ClearComboBoxList(cmbKartierbogen.Items)
        ' The combo items are handed to ClearComboBoxList when the form closes.
        ClearComboBoxList(cmbSE.Items)
        ClearComboBoxList(cmbStadium.Items)
        ClearComboBoxList(cmbSynonymtyp.Items)
        ClearComboBoxList(cmbVerhalten.Items)

    End Sub
    '********************************************
    '* Event to dispose XML objects             *
    '********************************************
    Private Sub FormCollect_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        ' The Disposed handler drops the references to all cached XML documents, the caller's
        ' parameter document included.
        xmlKartierboegen = Nothing
        xmlParameter = Nothing
        xmlSE = Nothing
        xmlStadien = Nothing
        xmlSynonymtypen = Nothing
        xmlVerhalten = Nothing

    End Sub
    '********************************************
    '* Form event to initialize controls        *
    '********************************************
    Private Sub FormCollect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Init has already run in the constructor, so this applies the gating to the initial
        ' state, including change mode's confirmed name.
        CheckSelections()

    End Sub
    '********************************************
    '* Menu event to show synonymlist
    '********************************************
    Private Sub MenuItemSynonymliste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSynonymliste.Click

        FormDisable()

        ' intArtID is current here because the menu is enabled only for a confirmed name.
        Dim frmSynonymList As New FormSynonymList(intArtID)
        frmSynonymList.ShowDialog()

        ClearObject(frmSynonymList)

        FormEnable()

    End Sub
    '********************************************
    '* Menu event to handle comment             *
    '********************************************
    Private Sub mnuExtrasComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExtrasComment.Click

        Comment()

    End Sub

    '********************************************
    '* Menu event to handle item sonstiges
    '********************************************
    Private Sub mnuExtrasOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExtrasOther.Click

        ' Toggle check state
        mnuExtrasOther.Checked = Not mnuExtrasOther.Checked
        ' The choice is stored as a preference, which Init reads the next time the form opens.
        PreferredOther = mnuExtrasOther.Checked

        ' Adjust GUI
        CheckSelections()

    End Sub
    '********************************************
    '* Menu event to actually save empty bogen  *
    '********************************************
    Private Sub mnuExtrasSaveEmpty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExtrasSaveEmpty.Click

        ' Actually write a Backup file of this Kartierbogen
        If SaveKartierbogen() = True Then
            ' Only the sheet is stored; the form closes without saving any Beobachtung.
            Me.Close()
        End If

    End Sub

    '********************************************
    '* Menu event to handle item vorkartierung
    '********************************************
    Private Sub mnuExtrasVorkartierung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExtrasVorkartierung.Click

        ' Toggle check state
        mnuExtrasVorkartierung.Checked = Not mnuExtrasVorkartierung.Checked
        ' CheckSelections then disables the SE and every step after it, and it enables
        ' btnNeuFundort when booFirstSave is set.
        PreferredVorkartierung = mnuExtrasVorkartierung.Checked

        ' Adjust GUI
        CheckSelections()

    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtAnzahl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahl.GotFocus
        ' The on-screen input panel is shown while a text field has focus. It is hidden on Enter
        ' or when focus is lost.
        SetInputPanel(InputPanel, True)
    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtAnzahl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAnzahl.KeyDown
        If e.KeyCode = Keys.Enter Then
            SetInputPanel(InputPanel, False)
        End If
    End Sub

    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtAnzahl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahl.LostFocus
        SetInputPanel(InputPanel, False)
    End Sub
    '********************************************
    '* Event to check number                    *
    '* and to modify control state              *
    '********************************************
    Private Sub txtAnzahl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahl.TextChanged
        ' Check character set
        CheckSelections()

        ' When CheckNumber returns text other than the current text, the text is replaced. That
        ' assignment raises this handler again, and the nested call finds the texts equal and
        ' parses the number.
        Dim strNumber As String = CheckNumber(txtAnzahl.Text)
        If Not strNumber.Equals(txtAnzahl.Text) Then

            txtAnzahl.Text = strNumber

        End If

        If txtAnzahl.Text.Length > 0 Then

            ' Integer.Parse relies on the text having been made acceptable by CheckNumber above.
            ' Empty text counts as 0.
            intAnzahl = Integer.Parse(txtAnzahl.Text)

        Else

            intAnzahl = 0

        End If

    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
        SetInputPanel(InputPanel, True)
    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter confirms the typed name by exact lookup, without opening the selection list.
            LookUpNameExactly()
        End If
    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.LostFocus
        SetInputPanel(InputPanel, False)
    End Sub
    '********************************************
    '* Event to read text from label and to     *
    '* modify control state                     *
    '********************************************
    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        ' Set name unconfirmed
        NameConfirmed = False
        ' Check character set
        CheckSelections()
    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtSonstiges_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSonstiges.GotFocus
        SetInputPanel(InputPanel, True)
    End Sub
    '********************************************
    '* Event to handle input panel selection    *
    '********************************************
    Private Sub txtSonstiges_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSonstiges.LostFocus
        SetInputPanel(InputPanel, False)
    End Sub
    '********************************************
    '* Event to read text from label and to     *
    '* modify control state                     *
    '********************************************
    Private Sub txtSonstiges_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSonstiges.TextChanged
        ' SaveBeobachtung reads this field, not the text box, when it builds the record.
        strSonstiges = txtSonstiges.Text ' Read text
    End Sub
#End Region

End Class
