' Lists the current user's saved observations for one project, group and site, and lets them be
' edited or deleted. Init reads the XML parameter document and fills a DataTable through a SQL
' Server CE adapter whose select, update and delete commands it builds itself. Editing hands the
' selected row to FormCollect and then writes the changes back. Deleting marks the row, removes
' its backup file and sends the change through the same adapter. Both actions go through
' UpdateTable and CheckSelections, which keep the database and the button state in step with the
' table.
Option Explicit On

Public Class FormChange

    ''' <summary>
    ''' Holds the controls that FormDisable switched off, so that FormEnable turns back on only
    ''' those. It is Nothing outside that pair of calls.
    ''' </summary>
    Private arrEnableControls As ArrayList = Nothing

    Private objDataAdapter As System.Data.SqlServerCe.SqlCeDataAdapter
    Private objDataTable As DataTable
    ''' <summary>
    ''' The document given to the constructor. GetParameter reads every filter value and label text
    ''' from it.
    ''' </summary>
    Private xmlParameter As Xml.XmlDocument

    Public Sub New(ByVal Parameter As Xml.XmlDocument)
        MyBase.New()

        'Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Init(Parameter)
    End Sub

    ''' <summary>
    ''' Enables Change and Delete only when the grid has a current row and at least one row is
    ''' neither Deleted nor Detached. A table whose rows were all deleted locally therefore disables
    ''' both buttons, even if the grid still reports a current index.
    ''' </summary>
    Private Sub CheckSelections()
        Dim blnValue As Boolean = False
        Dim R As DataRow
        For Each R In Me.objDataTable.Rows
            blnValue = blnValue Or (R.RowState <> DataRowState.Deleted And R.RowState <> DataRowState.Detached)
        Next
        Me.btnChange.Enabled = Me.DataGrid.CurrentRowIndex >= 0 And blnValue
        Me.btnDelete.Enabled = Me.btnChange.Enabled
        If Me.btnChange.Enabled Then
            Me.DataGrid.Select(Me.DataGrid.CurrentRowIndex)
        End If
    End Sub

    Private Sub Close()
        ModuleMain.ClearObject(Me.objDataAdapter)
    End Sub


    ''' <summary>
    ''' Asks for confirmation, then marks the row Deleted and removes its file
    ''' Beobachtung_&lt;ID&gt;.xml from PathBackup. The database row is removed only when
    ''' UpdateTable runs the adapter's DeleteCommand.
    ''' </summary>
    Private Sub Delete()
        If MsgBox("Die gewählte Beobachtung wird endgültig gelöscht." & Chr(13) & Chr(10) & _
            "Sind sie sicher?", MsgBoxStyle.YesNo, "Beobachtung löschen...") <> MsgBoxResult.Yes Then Exit Sub

        Dim rowSelect As DataRow = Me.GetSelectedRow
        If IsNothing(rowSelect) = False Then
            ' The ID is read before Delete() because a Deleted row no longer returns current
            ' values.
            Dim iID As Integer = CInt(rowSelect("ID"))
            rowSelect.Delete()
            Dim strPath As String = PathBackup & "Beobachtung_" & iID.ToString & ".xml"
            System.IO.File.Delete(strPath)

        Else
            MsgBox("Datensatz wurde nicht gefunden!", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Datenbank...")

        End If
        Me.UpdateTable()
        Me.CheckSelections()
    End Sub

    ''' <summary>
    ''' Builds a new Parameter document in ModeChange, copying the context elements from this form's
    ''' parameters. It passes that document and the selected row to FormCollect.
    ''' </summary>
    Private Sub Edit()
        ' Disables the form for the whole time the dialog is open, and FormEnable at the end
        ' undoes it on both branches.
        Me.FormDisable()

        Dim rowSelect As DataRow
        Dim xmlBeobachtung As Xml.XmlDocument = New Xml.XmlDocument
        Dim xmlNode As Xml.XmlElement = xmlBeobachtung.CreateElement("Parameter")
        xmlNode.SetAttribute("Mode", FormCollect.enumMode.ModeChange.ToString)
        xmlBeobachtung.AppendChild(xmlNode)

        Dim xmlAttribute As Xml.XmlElement = xmlBeobachtung.CreateElement("VorFundortExists")
        xmlAttribute.SetAttribute("Value", Me.GetParameter("VorFundortExists", "Value"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("Projekt")
        xmlAttribute.SetAttribute("ProjektNr", Me.GetParameter("Projekt", "ProjektNr"))
        xmlAttribute.SetAttribute("Text", Me.GetParameter("Projekt", "Text"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("Gruppe")
        xmlAttribute.SetAttribute("Text", Me.GetParameter("Gruppe", "Text"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("Fundort")
        xmlAttribute.SetAttribute("Text", Me.GetParameter("Fundort", "Text"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("VorFundort")
        xmlAttribute.SetAttribute("Text", Me.GetParameter("VorFundort", "Text"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("VorBeschreibung")
        xmlAttribute.SetAttribute("Text", Me.GetParameter("VorBeschreibung", "Text"))
        xmlNode.AppendChild(xmlAttribute)

        xmlAttribute = xmlBeobachtung.CreateElement("Datum")
        xmlAttribute.SetAttribute("Value", Me.GetParameter("Datum", "Value"))
        xmlNode.AppendChild(xmlAttribute)

        rowSelect = GetSelectedRow()
        If IsNothing(rowSelect) = False Then
            Dim Dialog As New FormCollect(xmlBeobachtung, rowSelect)
            ' On OK the edited row is written back through UpdateCommand. The table is then
            ' refilled, and because the table has a primary key, Fill merges the fetched rows by
            ' ID instead of adding duplicates.
            If Dialog.ShowDialog() = DialogResult.OK Then
                Me.UpdateTable()
                Me.objDataAdapter.Fill(Me.objDataTable)
            End If
            Dialog.Dispose()
            Dialog = Nothing
        Else
            MsgBox("Datensatz wurde nicht gefunden!", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Datenbank...")
        End If

        xmlAttribute = Nothing
        xmlNode = Nothing
        xmlBeobachtung = Nothing
        Me.FormEnable()
    End Sub

    ''' <summary>
    ''' Remembers only the controls that were enabled, so controls that were already disabled stay
    ''' disabled after FormEnable. A second call before FormEnable would replace the saved list.
    ''' DoEvents lets the disabled state repaint before the modal work starts.
    ''' </summary>
    Private Sub FormDisable()
        Me.arrEnableControls = New Collections.ArrayList
        Dim Control As Control
        For Each Control In Me.Controls
            If Control.Enabled Then
                Me.arrEnableControls.Add(Control)
                Control.Enabled = False
            End If
        Next
        Application.DoEvents()
    End Sub

    Private Sub FormEnable()
        If Not IsNothing(Me.arrEnableControls) Then
            Dim Control As Control
            For Each Control In Me.arrEnableControls
                Control.Enabled = True
            Next
        End If
        ClearObject(Me.arrEnableControls)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Finds the first element named strType under the document's first child and returns its
    ''' strKey attribute. A missing attribute gives an empty string. The element itself must exist.
    ''' </summary>
    Private Function GetParameter(ByVal strType As String, ByVal strKey As String) As String
        Return CType(CType(Me.xmlParameter.FirstChild, Xml.XmlElement).GetElementsByTagName(strType).Item(0), Xml.XmlElement).GetAttribute(strKey)
    End Function

    ''' <summary>
    ''' Requires a current grid row. It reads the ID cell from the column where the ID column style
    ''' sits and looks it up through the primary key that Init sets. It returns Nothing if no row
    ''' has that ID.
    ''' </summary>
    Private Function GetSelectedRow() As DataRow
        Dim iID As Integer = CInt(Me.DataGrid(Me.DataGrid.CurrentRowIndex, Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me.DataGridTextBoxColumnID)))
        GetSelectedRow = Me.objDataTable.Rows.Find(iID)
    End Function

    Private Sub Init(ByVal Parameter As Xml.XmlDocument)
        Me.xmlParameter = Parameter

        Me.Text = "Dakapo! Mobil"
        Me.lblProjekt.Text = Me.GetParameter("Projekt", "Text")
        ' The site value "kein" means no fixed site. In that case the label shows the provisional
        ' site in quotes, and the query below adds a filter on it.
        If Me.GetParameter("Fundort", "Text") = "kein" Then
            Me.lblFundort.Text = """" & Me.GetParameter("VorFundort", "Text") & """"
        Else
            Me.lblFundort.Text = Me.GetParameter("Fundort", "Text")
        End If
        Me.lblGruppeValue.Text = Me.GetParameter("Gruppe", "Text")

        Dim DBComm As System.Data.SqlServerCe.SqlCeCommand
        Dim strProjekt As String = Me.GetParameter("Projekt", "ProjektNr")
        Dim strGruppe As String = Me.GetParameter("Gruppe", "Text")
        Dim strFundort As String = Me.GetParameter("Fundort", "Text")
        Dim strVorFundort As String = Me.GetParameter("VorFundort", "Text")

        Dim DBComm_Select As String
        DBComm_Select = "SELECT TE_Beobachtungen.*, TE_Kartierboegen.Nr AS BogenNr, TE_Arten.NameLatein AS ArtNameLatein, TE_Arten.NameDeutsch AS ArtNameDeutsch" & _
            " FROM TE_Beobachtungen, TE_Kartierboegen, TE_Arten"
        ' The ? placeholders are bound by position, so the parameters added below must follow the
        ' same order: project, group, site, and then the provisional site only when it is used.
        DBComm_Select &= " WHERE (TE_Beobachtungen.Kartierbogen=TE_Kartierboegen.ID)" & _
            " AND (TE_Beobachtungen.ArtID=TE_Arten.ID)" & _
            " AND (TE_Beobachtungen.Mitarbeiter=" & ModuleMain.UserNr & ")" & _
            " AND (TE_Beobachtungen.ProjektNr=?)" & _
            " AND (TE_Beobachtungen.Gruppe=?)" & _
            " AND (TE_Beobachtungen.Fundort=?)"
        If strFundort = "kein" Then DBComm_Select &= " AND (Vorlaeufiger_Fundort=?)"
        DBComm_Select &= " ORDER BY BogenNr DESC, TE_Beobachtungen.Datum DESC, ArtNameLatein ASC"

        Me.DataGrid.RowHeadersVisible = False
        Me.objDataAdapter = New System.Data.SqlServerCe.SqlCeDataAdapter(DBComm_Select, ModuleMain.DBConnection)
        ' Val takes the leading number from the text, so "12abc" becomes 12, and text that starts
        ' with no digits becomes 0.
        Me.objDataAdapter.SelectCommand.Parameters.Add("@ProjektNr", System.Data.SqlDbType.Int).Value = CInt(Val(strProjekt))
        Me.objDataAdapter.SelectCommand.Parameters.Add("@Gruppe", System.Data.SqlDbType.NVarChar).Value = strGruppe
        Me.objDataAdapter.SelectCommand.Parameters.Add("@Fundort", System.Data.SqlDbType.NVarChar).Value = strFundort
        If strFundort = "kein" Then Me.objDataAdapter.SelectCommand.Parameters.Add("@VorFundort", System.Data.SqlDbType.NVarChar).Value = strVorFundort

        DBComm = New System.Data.SqlServerCe.SqlCeCommand("DELETE FROM TE_Beobachtungen WHERE (ID=?)", DBConnection)
        ' The ID is taken from each Deleted row's ID column when Update runs.
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@ID", System.Data.SqlDbType.Int, 4, "ID"))

        Me.objDataAdapter.DeleteCommand = DBComm
        DBComm = New System.Data.SqlServerCe.SqlCeCommand("UPDATE TE_Beobachtungen " & _
            "SET Kartierbogen=?, SE=?, Stadium=?, Verhalten=?, Anzahl=?, ArtID=?, Sonstiges=? WHERE (ID=?)", DBConnection)

        ' The parameters follow the SET list in order, with ID last for the WHERE clause. Each
        ' value comes from the row column of the same name.
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@Kartierbogen", System.Data.SqlDbType.Int, 4, "Kartierbogen"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@SE", System.Data.SqlDbType.VarChar, 255, "SE"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@Stadium", System.Data.SqlDbType.VarChar, 255, "Stadium"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@Verhalten", System.Data.SqlDbType.VarChar, 255, "Verhalten"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@Anzahl", System.Data.SqlDbType.Int, 4, "Anzahl"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@ArtID", System.Data.SqlDbType.Int, 4, "ArtID"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@Sonstiges", System.Data.SqlDbType.VarChar, 50, "Sonstiges"))
        DBComm.Parameters.Add(New System.Data.SqlServerCe.SqlCeParameter("@ID", System.Data.SqlDbType.Int, 4, "ID"))

        Me.objDataAdapter.UpdateCommand = DBComm
        Me.objDataTable = New DataTable("Beobachtungen")

        Try
            ' The primary key is set after a successful Fill. GetSelectedRow's Find and the
            ' merging refill in Edit both depend on it. If Fill throws, the grid stays unbound and
            ' the table stays empty.
            Me.objDataAdapter.Fill(Me.objDataTable)
            Me.DataGrid.DataSource = Me.objDataTable
            Dim pk(0) As DataColumn
            pk(0) = Me.objDataTable.Columns("ID")
            Me.objDataTable.PrimaryKey = pk

        Catch Exc As System.Data.SqlServerCe.SqlCeException
            MsgBox("Fehler beim Datenbankzugriff!", MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "Datenbank...")
        End Try

        ' Sets the initial button state, whether or not the fill succeeded.
        Me.CheckSelections()
    End Sub

    ''' <summary>
    ''' Sends Deleted rows through DeleteCommand and Modified rows through UpdateCommand. A SqlCe
    ''' error is only reported here, so callers go on with the table as it is.
    ''' </summary>
    Private Sub UpdateTable()
        Try
            Me.objDataAdapter.Update(Me.objDataTable)
        Catch Exc As System.Data.SqlServerCe.SqlCeException
            MsgBox("Fehler bei Datenbankupdate!", MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "Datenbank...")
        End Try
    End Sub

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        Me.Edit()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Me.Delete()
    End Sub

    ''' <summary>
    ''' Moving the grid cursor changes CurrentRowIndex, so the button state is recalculated each
    ''' time.
    ''' </summary>
    Private Sub DataGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGrid.CurrentCellChanged
        Me.CheckSelections()
    End Sub

    ''' <summary>
    ''' Releases the adapter and drops the table reference when the form closes.
    ''' </summary>
    Private Sub FormChange_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.objDataAdapter.Dispose()
        Me.objDataAdapter = Nothing
        Me.objDataTable = Nothing
    End Sub
End Class
