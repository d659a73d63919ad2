Imports System.Data.SqlServerCe

''' <summary>
''' Darstellen der Liste der Synonyme einer Art
''' </summary>
Public Class FormSynonymList
    Inherits FormBase

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="ArtID">ID der Art</param>
    Public Sub New(ByVal ArtID As Integer)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierung durchführen
        Init(ArtID)
    End Sub

    ''' <summary>
    ''' Initialisieren des Formulars
    ''' </summary>
    ''' <param name="ArtID">ID der Art</param>
    Private Sub Init(ByVal ArtID As Integer)
        Dim dbComm As SqlCeCommand
        Dim dbRead As SqlCeDataReader

        ' The ? placeholders are positional, so the order of the Parameters.Add calls must match
        ' them, not the name given.
        dbComm = New SqlCeCommand("SELECT NameDeutsch, NameLatein FROM TE_Arten WHERE (ID=?)", DBConnection)
        dbComm.Parameters.Add("ID", ArtID)
        Try
            dbRead = dbComm.ExecuteReader
            ' An unknown ArtID throws, so the catch shows the error box and dashes instead of an
            ' empty list.
            If dbRead.Read Then
                'Artdaten
                lblSpeciesGermanValue.Text = dbRead.Item("NameDeutsch")
                lblSpeciesLatinValue.Text = dbRead.Item("NameLatein")

                'Abfrage schließen
                dbRead.Close()
                ' The first reader and command are released here because the variables are reused
                ' and Finally only clears what they hold last.
                ClearObject(dbRead)
                ClearObject(dbComm)

                'Liste der Synonyme abfragen
                dbComm = New SqlCeCommand("SELECT T.Name AS Typ, S.Text AS Name FROM TE_Synonyme AS S, TE_Synonymtypen AS T " & _
                                          "WHERE (S.Synonymtyp=T.Name) AND (S.ArtID=?) ORDER BY T.Name ASC", _
                                          DBConnection)
                ' The join drops synonyms whose type has no row in TE_Synonymtypen. Sorting by
                ' type name keeps entries of one type together.
                dbComm.Parameters.Add("ID", ArtID)
                dbRead = dbComm.ExecuteReader
                Dim MyItem As ListViewItem
                Do Until Not dbRead.Read
                    ' A NULL type or text makes CStr throw, which ends in the catch like a
                    ' database error.
                    MyItem = New ListViewItem(CStr(dbRead.Item("Typ")))
                    MyItem.SubItems.Add(CStr(dbRead.Item("Name")))
                    lvSynonym.Items.Add(MyItem)
                Loop
                'Abfrage schließen
                dbRead.Close()

            Else
                'Abfrage schließen
                dbRead.Close()

                'ID nicht gefunden
                Throw New Exception("Art nicht gefunden!")

            End If

        Catch ex As Exception
            MsgBox("Datenbankfehler während der Abfrage!", MsgBoxStyle.Critical, "Fehler...")
            lblSpeciesGermanValue.Text = "-"
            lblSpeciesLatinValue.Text = "-"
            ' Rows added before a failure stay in the list, which is only disabled.
            lvSynonym.Enabled = False

        Finally
            'Speicherplatz des DataReaders freigeben
            ClearObject(dbRead)
            'Speicherplatz des Datenbank-Kommandos freigeben
            ClearObject(dbComm)

        End Try
    End Sub

    '#### EVENTS ####

    ''' <summary>
    ''' Schließen des Formulars
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
