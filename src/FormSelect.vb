' Shows a selectable list built from an XML description and returns the XML element behind the
' chosen row. Init reads the first child element of the passed document. Its first Header element
' supplies the columns, and its first Items element supplies one row per child element. Each row's
' element is tagged with an ItemIndex attribute, which the select handler later matches against
' the selected index.
Imports System.Xml

Public Class FormSelect

#Region " Mitglieder "

    ''' <summary>
    ''' Kept so the select handler can search the same Items elements that Init tagged with
    ''' ItemIndex.
    ''' </summary>
    Private xmlListItems As XmlDocument

    ''' <summary>
    ''' Set by the select button and cleared by cancel, then read through SelectedElement after the
    ''' dialog closes.
    ''' </summary>
    Private xmlSelected As XmlElement

#End Region

#Region " Konstruktion / Destruktion "

    Public Sub New(ByVal ListItems As XmlDocument)
        MyBase.New()
        Me.InitializeComponent()
        Me.Init(ListItems)
    End Sub

#End Region

#Region " Methoden "

    Private Sub Init(ByVal ListItems As XmlDocument)
        Dim iColumn As Integer
        Dim xmlColumns, xmlElement As XmlElement
        Dim objColumn As ColumnHeader
        Dim objItem As ListViewItem

        Me.Text = "Dakapo! Mobil"

        Me.xmlListItems = ListItems

        With CType(ListItems.FirstChild, XmlElement)

            Me.ListView.Columns.Clear()
            ' Each child of the Header element becomes one column, and Width is parsed as an
            ' integer only when it is present.
            xmlColumns = CType(.GetElementsByTagName("Header")(0), XmlElement)
            xmlElement = CType(xmlColumns.FirstChild, XmlElement)
            Do While Not xmlElement Is Nothing
                objColumn = New ColumnHeader
                objColumn.Text = xmlElement.GetAttribute("Text")

                If xmlElement.HasAttribute("Width") Then
                    objColumn.Width = Int32.Parse(xmlElement.GetAttribute("Width"))
                End If

                Me.ListView.Columns.Add(objColumn)
                xmlElement = CType(xmlElement.NextSibling, XmlElement)
            Loop

            Me.ListView.Items.Clear()
            xmlColumns = CType(.GetElementsByTagName("Items")(0), XmlElement)
            xmlElement = CType(xmlColumns.FirstChild, XmlElement)
            Do While Not xmlElement Is Nothing
                objItem = New ListViewItem
                objItem.Text = xmlElement.GetAttribute("Column_0")

                objItem = Me.ListView.Items.Add(objItem)
                ' Writes the row's list position into the caller's XML element, which changes that
                ' document; btnSelect_Click relies on this attribute to find the element again.
                xmlElement.SetAttribute("ItemIndex", objItem.Index.ToString)

                ' Subitems follow consecutive Column_n attributes from 1 upward and stop at the
                ' first missing number, so with Column_0, Column_1 and Column_3 the row shows two
                ' values.
                iColumn = 1
                Do
                    If xmlElement.HasAttribute("Column_" & iColumn) = True Then
                        objItem.SubItems.Add(xmlElement.GetAttribute("Column_" & iColumn))
                        iColumn += 1
                    Else
                        Exit Do
                    End If
                Loop
                xmlElement = CType(xmlElement.NextSibling, XmlElement)
            Loop

            objItem = Nothing
            xmlColumns = Nothing
            xmlElement = Nothing
        End With
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property SelectedElement() As XmlElement
        Get
            Return Me.xmlSelected
        End Get
    End Property

#End Region

#Region " Events "

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Dim xmlItems As XmlElement = CType(CType(Me.xmlListItems.FirstChild, XmlElement).GetElementsByTagName("Items")(0), XmlElement)
        Dim xmlItem As XmlElement
        For Each xmlItem In xmlItems.ChildNodes
            ' Matches each Items child against the first selected index; the select button is
            ' enabled only while a selection exists.
            If Int32.Parse(xmlItem.GetAttribute("ItemIndex")) = Me.ListView.SelectedIndices(0) Then
                Me.xmlSelected = xmlItem
                Exit For
            End If
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click
        Me.xmlSelected = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        Me.btnSelect.Enabled = (Me.ListView.SelectedIndices.Count > 0)
    End Sub

#End Region

End Class
