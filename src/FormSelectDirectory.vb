' Lets the user browse the folder tree, pick a folder and create subfolders, and returns the
' choice through SelectedPath. The tree loads lazily. Each node starts with Tag False and a
' placeholder child so that it can be expanded. BeforeExpand then replaces that placeholder with
' the real subfolders once. GetFullPath rebuilds a node's path from its ancestors, with the root
' node standing for the separator root. Selecting a node expands it and stores its path, so when
' SelectInitPath or CreateDirectory assigns SelectedNode, the result is updated too.
Imports System.IO
Imports Microsoft.WindowsCE.Forms

Public Class FormSelectDirectory

#Region " Mitglieder "

    ''' <summary>
    ''' Path of the last selected node, always ending with a separator, and empty until a node is
    ''' selected.
    ''' </summary>
    Private strPathActual As String = String.Empty
    ''' <summary>
    ''' InitialPath adds a trailing separator, which SelectInitPath needs to end the last segment.
    ''' </summary>
    Private strPathInit As String = Path.DirectorySeparatorChar
    Private tnRoot As TreeNode = Nothing

#End Region

#Region " Konstruktion / Destruktion "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Init()
    End Sub

#End Region

#Region " Methoden "

    ''' <summary>
    ''' Legt einen Ordner im angewählten Verzeichnis an.
    ''' </summary>
    Private Sub CreateDirectory()
        Dim tnNew As TreeNode

        Try
            ' The selected path already ends with a separator, so the typed name can be
            ' appended directly. An existing folder already has its node, so it is refused.
            If Directory.Exists(Me.GetFullPath(Me.tvSelect.SelectedNode) & Me.txtCreate.Text) Then Throw New IOException(Me.txtCreate.Text)
            Directory.CreateDirectory(Me.GetFullPath(Me.tvSelect.SelectedNode) & Me.txtCreate.Text)
        Catch ex As Exception
            MsgBox("Verzeichnis konnte nicht angelegt werden.", MsgBoxStyle.Exclamation, "Verzeichnis anlegen...")
            Exit Sub
        End Try

        ' The new node is set up like the scanned ones, so expanding it later reads the real
        ' folder; selecting it runs AfterSelect, which updates the chosen path.
        tnNew = Me.tvSelect.SelectedNode.Nodes.Add(Me.txtCreate.Text)
        tnNew.ImageIndex = 0
        tnNew.Tag = False

        tnNew.Nodes.Add("Suche...")
        Me.tvSelect.SelectedNode = tnNew
    End Sub

    ''' <summary>
    ''' Gibt den kompletten Verzeichnisnamen zurück
    ''' </summary>
    ''' <param name="DirNode">Directory-Knoten</param>
    Private Function GetFullPath(ByVal DirNode As TreeNode) As String

        ' Recurses up to the root, which yields only the separator; with a backslash separator,
        ' root > Temp > Logs gives \Temp\Logs\.
        If Not IsNothing(DirNode.Parent) Then
            Return Me.GetFullPath(DirNode.Parent) & DirNode.Text & Path.DirectorySeparatorChar
        Else
            Return Path.DirectorySeparatorChar
        End If

    End Function

    ''' <summary>
    ''' Setzt die Benutzeroberfläche zurück und initialisiert die Ansicht.
    ''' </summary>
    Private Sub Init()
        Me.TreeInit()
        Me.SelectInitPath()
    End Sub

    ''' <summary>
    ''' Scan nach Unterverzeichnissen
    ''' </summary>
    ''' <param name="DirNode">Directory-Knoten</param>
    Private Sub ScanSubDirectories(ByVal DirNode As TreeNode)
        Dim strDirectory, strFolderName As String
        Dim asFolderNames() As String
        Dim tnNode As TreeNode

        strDirectory = GetFullPath(DirNode)
        ' Clearing first removes the placeholder and any earlier children, so a rescan does not
        ' duplicate nodes.
        DirNode.Nodes.Clear()

        asFolderNames = Directory.GetDirectories(strDirectory)

        For Each strFolderName In asFolderNames
            tnNode = DirNode.Nodes.Add(Path.GetFileName(strFolderName))
            tnNode.ImageIndex = 0
            tnNode.Tag = False

            tnNode.Nodes.Add("Suche...")
        Next
        tnNode = Nothing

        ' Marks the node as scanned so that BeforeExpand skips it on later expansions.
        DirNode.Tag = True
    End Sub

    ''' <summary>
    ''' Markiert den Initial-Pfad im Baum.
    ''' </summary>
    Private Sub SelectInitPath()
        Dim bFound As Boolean
        Dim iPos1, iPos2 As Integer
        Dim strName As String
        Dim tnNode As TreeNode

        Me.tvSelect.SelectedNode = Me.tnRoot

        ' Only rooted paths are walked; otherwise the root stays selected.
        If Me.strPathInit.StartsWith(Path.DirectorySeparatorChar) = True Then

            iPos2 = 1
            Do
                bFound = False

                ' For \Temp\Logs\, the search from 1 finds a separator at 5, giving Temp. It
                ' resumes at 6, finds 10 and gives Logs. At 11, IndexOf returns -1, so the walk
                ' ends; it also ends at the first unmatched name.
                iPos1 = strPathInit.IndexOf(Path.DirectorySeparatorChar, iPos2)
                If iPos1 > 0 Then
                    strName = strPathInit.Substring(iPos2, iPos1 - iPos2)
                    ' Expanding fires BeforeExpand, which loads the real children before the names
                    ' are compared.
                    Me.tvSelect.SelectedNode.Expand()
                    For Each tnNode In Me.tvSelect.SelectedNode.Nodes
                        If tnNode.Text = strName Then
                            Me.tvSelect.SelectedNode = tnNode
                            bFound = True
                            Exit For
                        End If
                    Next
                    iPos2 = iPos1 + 1
                End If
            Loop While bFound = True

        End If

        Me.tvSelect.Focus()
    End Sub

    ''' <summary>
    ''' Oberfläche zurücksetzen
    ''' </summary>
    Private Sub TreeInit()
        Me.tvSelect.Nodes.Clear()

        ' The root is labelled with the host name and uses image 1 instead of the folder image 0.
        Me.tnRoot = Me.tvSelect.Nodes.Add(System.Net.Dns.GetHostName)
        Me.tnRoot.ImageIndex = 1
        Me.tnRoot.SelectedImageIndex = 1
        Me.tnRoot.Tag = False

        Me.tnRoot.Nodes.Add("Suche...")
        Me.tnRoot.Expand()
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holt oder setzt den Initialpfad
    ''' </summary>
    Public Property InitialPath() As String
        Get
            Return Me.strPathInit
        End Get
        Set(ByVal Value As String)
            ' Setting the value re-walks the tree at once; \Temp is stored as \Temp\.
            Me.strPathInit = Value
            If Me.strPathInit.EndsWith(Path.DirectorySeparatorChar) = False Then
                Me.strPathInit &= Path.DirectorySeparatorChar
            End If
            Me.SelectInitPath()
        End Set
    End Property

    ''' <summary>
    ''' Holt das selektierte Verzeichnis
    ''' </summary>
    Public ReadOnly Property SelectedPath() As String
        Get
            Return Me.strPathActual
        End Get
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Dialogergebnis auf Drück des Abbrechen-Buttons setzen
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult on a modally shown form closes it without an explicit Close.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Verzeichnis im angewählten Ordner anlegen
    ''' </summary>
    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Me.CreateDirectory()
        Me.tvSelect.Focus()
    End Sub

    ''' <summary>
    ''' Dialogergebnis auf Drück des OK-Buttons setzen
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub tvSelect_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvSelect.AfterSelect
        e.Node.Expand()
        Me.strPathActual = Me.GetFullPath(Me.tvSelect.SelectedNode)
    End Sub

    Private Sub tvSelect_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvSelect.BeforeExpand
        If CBool(e.Node.Tag) = False Then
            Me.ScanSubDirectories(e.Node)
        End If
    End Sub

    ''' <summary>
    ''' Eingabepanel bei Eingabe einblenden
    ''' </summary>
    Private Sub txtCreate_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCreate.GotFocus
        ' The soft input panel is shown while the name box has focus and hidden when it loses
        ' focus.
        SetInputPanel(Me.InputPanel, True)
    End Sub

    ''' <summary>
    ''' Eingabepenael bei Fokusverlust wieder ausblenden
    ''' </summary>
    Private Sub txtCreate_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCreate.LostFocus
        SetInputPanel(Me.InputPanel, False)
    End Sub

    ''' <summary>
    ''' Button zum Anlegen nur sichtbar, wenn Text eingegeben
    ''' </summary>
    Private Sub txtCreate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCreate.TextChanged
        ' The create button is enabled only for a non-empty folder name.
        Me.btnCreate.Enabled = Me.txtCreate.Text.Length > 0
    End Sub

#End Region

End Class
