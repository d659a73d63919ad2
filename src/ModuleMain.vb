Option Explicit On

Imports System.Data.SqlServerCe
Imports Microsoft.WindowsCE.Forms

Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

'<summary>This module is the basis of the application.
'It stores all shared functions and variables.</summary>
Friend Module ModuleMain

#Region "Constants"

	Public Const cnstAdminPasswort As String = "<ADMIN_PASSWORD>"
	'Default password for login
	Public Const cnstAppName As String = "Dakapo! Mobil"
	'Application Name

	'Name of file to store backup of raw data
	Public Const cnstBackupFile As String = "Beobachtung_"
	'Name of file to store backup of observations to use in layout-plan
	Public Const cnstBackupKartierbogen As String = "Kartierbogen_"

	'Name of configuration file
	Public Const cnstConfigFile As String = "AppSettings.xml"
	'Number of changes before an database commit command is done
	Public Const cnstDBChangesBeforeCommit As Integer = 20
	'Name of database file
	Public Const cnstDBFile As String = "Dakapo.sdf"
	'Name of file to store structure of database
	Public Const cnstDBStructureFile As String = "Tabellen.sql"

	'Key to encrypt and decrypt passwords
	Public Const cnstEncryptionKey As String = "<ENCRYPTION_KEY>"

	'Representation of 'no plot' assigned in selection box
	Public Const cnstKeinFundort As String = "kein"
	'Representation of 'no synonym-type' assigned in selection box
	Public Const cnstSelectSynonymArtLatein As String = "[Art (lat), kein Synonym]"
	'Representation of 'no synonym-type' assigned in selection box
	Public Const cnstSelectSynonymArtDeutsch As String = "[Art (dt), kein Synonym]"

	'Allowed chars for date check
	Private Const cnstLegalCharsDate As String = "1234567890.-/"
	'Allowed chars for number check
	Private Const cnstLegalCharsNumber As String = "1234567890"

#End Region

#Region "Class-Variables"

	''' <summary>
	''' One connection shared by the whole app; Main opens it and closes it at the end.
	''' </summary>
	Private objDBConnection As SqlCeConnection 'Connection of the database

	Private booPreferredOther As Boolean = False
	'Answer in observations 'other' is expanded and focused
	Private booPreferredVorkartierung As Boolean = False
	'Checkbox for state of seeings in observations

	Private intUserNr As Integer = -1
	'Internal Number of user which is authorized

	Private frmActive As Form = Nothing
	'Contains the current active form
	Private frmStartUp As FormStartUp = Nothing
	'Contains the current form of startup !?

	Private strAppPath As String = String.Empty
	'Path of application -> PathHelp + Application Name + Version
	Private strPathBackup As String = String.Empty
	'Path for backup files
	Private strPathBackupSelected As String = String.Empty
	'Path for backup files currently used
	Private strPathWebservice As String = String.Empty
	'Path for new data source

	Private strPreferredSE As String = String.Empty
	'Last selected SECode in observations
	Private strPreferredStadium As String = String.Empty
	'Last selected stage in observations
	Private strPreferredSynonymtyp As String = String.Empty
	'Last selected synonym type in observations
	Private strPreferredVerhalten As String = String.Empty
	'Last selected observation type in observations

	Private strUserLogin As String = String.Empty
	'Login of authorized user
	Private strUserName As String = String.Empty
	'Name of authorized user
	Private strUserPasswort As String = String.Empty
	'Passwort of authorized user

	Private objEncryption As ClassEncryption = Nothing
	'Class to encrypt and decrypt passwords

#End Region

#Region "Properties"

	Public Property ActiveForm() As Form
		Get
			Return frmActive
		End Get
		Set(ByVal Value As Form)
			frmActive = Value
		End Set
	End Property

	Public Property AppPath() As String
		Get
			Return strAppPath
		End Get
		Set(ByVal Value As String)
			strAppPath = Value
			' A trailing separator is kept so file names such as the database and settings file
			' can be appended directly.
			If Not strAppPath.EndsWith(Path.DirectorySeparatorChar) Then
				strAppPath &= Path.DirectorySeparatorChar
			End If
		End Set
	End Property

	Public ReadOnly Property BackupAvailable() As Boolean
		Get
			' False until PathBackup is set. GetDirectoryName on a path ending in a separator
			' yields that directory itself, so this tests the folder.
			Return ((strPathBackup.Length > 0) AndAlso Directory.Exists(Path.GetDirectoryName(strPathBackup)))
		End Get
	End Property

	Public ReadOnly Property DBConnection() As SqlCeConnection
		Get
			Return objDBConnection
		End Get
	End Property

	Public ReadOnly Property Encryption() As ClassEncryption
		Get
			Return objEncryption
		End Get
	End Property

	Public Property PathBackup() As String
		Get
			Return strPathBackupSelected
		End Get
		Set(ByVal Value As String)
			' The requested path is kept even when unusable, because ConfigSave writes this value
			' back and the chosen folder must survive a start without it.
			strPathBackup = Value
			If Not strPathBackup.EndsWith(Path.DirectorySeparatorChar) Then
				strPathBackup &= Path.DirectorySeparatorChar
			End If
			If BackupAvailable Then
				strPathBackupSelected = strPathBackup
			Else
				' Fallback when the backup folder is missing: files go to the temp directory, and
				' CheckBackupTemp later offers to move them.
				Dim strPathTemp As String = Path.GetTempPath
				If Not strPathTemp.EndsWith(Path.DirectorySeparatorChar) Then
					strPathTemp &= Path.DirectorySeparatorChar
				End If
				strPathBackupSelected = strPathTemp
			End If
		End Set
	End Property

	Public Property PathWebservice() As String
		Get
			Return strPathWebservice
		End Get
		Set(ByVal Value As String)
			strPathWebservice = Value
		End Set
	End Property

	Public Property PreferredOther() As Boolean
		Get
			Return booPreferredOther
		End Get
		Set(ByVal Value As Boolean)
			booPreferredOther = Value
		End Set
	End Property

	Public Property PreferredSE() As String
		Get
			Return strPreferredSE
		End Get
		Set(ByVal Value As String)
			strPreferredSE = Value
		End Set
	End Property

	Public Property PreferredStadium() As String
		Get
			Return strPreferredStadium
		End Get
		Set(ByVal Value As String)
			strPreferredStadium = Value
		End Set
	End Property

	Public Property PreferredSynonymtyp() As String
		Get
			Return strPreferredSynonymtyp
		End Get
		Set(ByVal Value As String)
			strPreferredSynonymtyp = Value
		End Set
	End Property

	Public Property PreferredVerhalten() As String
		Get
			Return strPreferredVerhalten
		End Get
		Set(ByVal Value As String)
			strPreferredVerhalten = Value
		End Set
	End Property

	Public Property PreferredVorkartierung() As Boolean
		Get
			Return booPreferredVorkartierung
		End Get
		Set(ByVal Value As Boolean)
			booPreferredVorkartierung = Value
		End Set
	End Property

	Public Property UserLogin() As String
		Get
			Return strUserLogin
		End Get
		Set(ByVal Value As String)
			strUserLogin = Value
		End Set
	End Property

	Public Property UserName() As String
		Get
			Return strUserName
		End Get
		Set(ByVal Value As String)
			strUserName = Value
		End Set
	End Property

	Public Property UserNr() As Integer
		Get
			Return intUserNr
		End Get
		Set(ByVal Value As Integer)
			intUserNr = Value
		End Set
	End Property

	Public Property UserPasswort() As String
		Get
			Return strUserPasswort
		End Get
		Set(ByVal Value As String)
			strUserPasswort = Value
		End Set

	End Property

	Public ReadOnly Property Version() As String
		Get
			Dim strVersion As String = "Version "
			Dim objAssemblyName As AssemblyName = _
			 [Assembly].GetExecutingAssembly.GetName()
			' ToString(3) keeps major, minor and build and drops the revision.
			strVersion &= objAssemblyName.Version.ToString(3)

			Dim dtmDate As Date
			dtmDate = New Date(2000, 1, 1)

			' The build number is read as a count of days from the base date, and only the month
			' and year of that day are shown.
			dtmDate = dtmDate.AddDays(objAssemblyName.Version.Build)
			strVersion &= dtmDate.ToString(", MMMM yyyy")

			Return strVersion
		End Get
	End Property

#End Region

#Region "Functions"

	'<summary>Check text input on allowed text for date.</summary>
	'<description>Illegal characters are filtered, if date-string is not complete,
	'digits in day, month and year are added to fit the representation of date-type.</description>
	Public Function CheckDate(ByVal strText As String) As String
		' Cleaning runs in three steps: drop anything but digits and separators, unify separators
		' to '-', then pad or rebuild by length. Lengths 1, 3, 4 and 6 to 9 come back only
		' filtered.
		Dim intCounter As Integer
		Dim strDate As String = strText

		'Check on allowed chars for a date
		intCounter = 0
		' The counter only advances when a char is kept, because Remove shifts the next char into
		' the current index.
		Do While intCounter < strDate.Length
			If cnstLegalCharsDate.IndexOf(strDate.Chars(intCounter)) >= 0 Then
				'char is allowed
				intCounter += 1
			Else
				'char is not allowed
				strDate = strDate.Remove(intCounter, 1)
			End If
		Loop
		' After this only digits and '-' remain, so every Integer.Parse below sees digits only and
		' cannot fail.
		strDate = strDate.Replace(".", "-")
		strDate = strDate.Replace("/", "-")

		'Fit to 'dd-mm-yyyy'
		Select Case strDate.Length
			' "5." becomes "05-", so the day has two digits while the user is still typing.
			Case 2
				If (strDate.EndsWith("-")) And (Char.IsNumber(strDate.Chars(0))) Then
					strDate = "0" & strDate
				End If
			' "05/3/" becomes "05-03-" once the month separator is typed.
			Case 5
				If (strDate.EndsWith("-")) And (Char.IsNumber(strDate.Chars(3))) Then
					If strDate.Chars(2).ToString.Equals("-") Then
						strDate = strDate.Substring(0, 3) & "0" & strDate.Substring(3, 2)
					End If
				End If
			' Characters at index 2 and 5 are not checked; the result is always rebuilt with '-'
			' there. A part that contains '-' or is out of range is replaced by today's value, so
			' "31-13-2024" keeps day and year and takes the current month.
			Case 10 'dd-mm-yyyy
				Dim strDay As String
				Dim strMonth As String
				Dim strYear As String
				Dim intDate As Integer

				strDay = strDate.Substring(0, 2)
				If strDay.IndexOf("-") >= 0 Then
					strDay = Format(Today(), "dd")
				Else
					intDate = Integer.Parse(strDay)
					If intDate > 0 And intDate < 32 Then
						strDay = Format(intDate, "00")
					Else
						strDay = Format(Today(), "dd")
					End If
				End If
				strMonth = strDate.Substring(3, 2)
				If strMonth.IndexOf("-") >= 0 Then
					strMonth = Format(Today(), "MM")
				Else
					intDate = Integer.Parse(strMonth)
					If intDate > 0 And intDate < 13 Then
						strMonth = Format(intDate, "00")
					Else
						strMonth = Format(Today(), "MM")
					End If
				End If
				strYear = strDate.Substring(6, 4)
				If strYear.IndexOf("-") >= 0 Then
					strYear = Format(Today(), "yyyy")
				Else
					intDate = Integer.Parse(strYear)
					' Format "00" pads to at least two digits, so a four-digit year stays as
					' typed.
					If intDate >= 0 And intDate < 10000 Then
						strYear = Format(intDate, "00")
					Else
						strYear = Format(Today(), "yyyy")
					End If
				End If
				strDate = strDay & "-" & strMonth & "-" & strYear
			' Longer input is cut to ten chars without the checks of the ten-char case.
			Case Is > 10
				strDate = strDate.Substring(0, 10)
		End Select
		Return strDate
	End Function

	Public Sub CheckBackupTemp()
		' Moves or deletes backup files left in the temp directory. It runs after every login, so
		' files written while the backup folder was missing are offered again.
		Dim clsBackupFiles As ArrayList
		Dim intChoice As MsgBoxResult
		Dim objEnumerator As IEnumerator 'Iterate through list of backupfiles
		Dim objEnumeratorCopy As IEnumerator 'Iterate through list of backupfiles
		Dim strPathTemp As String = Path.GetTempPath
		Dim strFileSource As String
		Dim strFileDestination As String

		'No backup should be made
		If PathBackup = strPathTemp Then
			' When the temp directory itself is the backup target, those files are already in
			' place.
			Exit Sub
		End If

		'Create list of backup-files in temp dir
		clsBackupFiles = New ArrayList
		For Each strFileSource In Directory.GetFiles(strPathTemp, "*.xml")
			' The patterns must match cnstBackupFile and cnstBackupKartierbogen followed by a
			' number.
			If (Regex.IsMatch(System.IO.Path.GetFileName(strFileSource), "^Beobachtung_[0-9]+.xml$")) OrElse _
			   (Regex.IsMatch(System.IO.Path.GetFileName(strFileSource), "^Kartierbogen_[0-9]+.xml$")) Then
				clsBackupFiles.Add(strFileSource)
			End If
		Next

		'Ask user for correct backup-folder if backup-files available
		If clsBackupFiles.Count > 0 Then
			intChoice = MsgBox("Es befinden sich Backup-Daten im temporären" & _
			 " Verzeichnis. Möchten Sie diese in das Backup-Verzeichnis" & _
			 " verschieben? Nein löscht die Dateien.", MsgBoxStyle.YesNoCancel, "Backup Daten...")
			' Lets the screen repaint after the message box closes, before the file work starts.
			Application.DoEvents()
			' Cancel leaves the files, so the question comes back at the next login.
			If intChoice = MsgBoxResult.Yes Then
				Try
					objEnumeratorCopy = clsBackupFiles.GetEnumerator
					While objEnumeratorCopy.MoveNext
						strFileSource = CType(objEnumeratorCopy.Current, String)
						Try
							strFileDestination = PathBackup & System.IO.Path.GetFileName(strFileSource)
							' An existing target is never overwritten; the source stays in the
							' temp directory.
							If File.Exists(strFileDestination) Then
								MsgBox("Ziel-Datei ist bereits vorhanden! Die Datei kann nicht kopiert werden.", MsgBoxStyle.Exclamation, "Datei kopieren...")
							Else
								' The source is deleted only after a successful copy. If FileCopy
								' gives up it throws, the catch below reports it and the loop goes
								' on with the next file.
								FileCopy(strFileSource, strFileDestination, True)
								'After copying a file, delete source file
								FileDelete(strFileSource)
							End If
						Catch ex As Exception
							MsgBox("Exception: " & ex.ToString, MsgBoxStyle.Critical, "Fehler...")
						End Try
					End While
				Finally
					If TypeOf objEnumeratorCopy Is IDisposable Then
						CType(objEnumeratorCopy, IDisposable).Dispose()
					End If
				End Try

			ElseIf intChoice = MsgBoxResult.No Then
				Try
					objEnumerator = clsBackupFiles.GetEnumerator
					While objEnumerator.MoveNext
						strFileSource = CType(objEnumerator.Current, String)
						Try
							FileDelete(strFileSource)
						Catch ex As Exception
							MsgBox("Exception: " & ex.ToString, MsgBoxStyle.Critical, "Fehler...")
						End Try
					End While
				Finally
					If TypeOf objEnumerator Is IDisposable Then
						CType(objEnumerator, IDisposable).Dispose()
					End If
				End Try
			End If
			ClearObject(intChoice)
		End If
		ClearObject(clsBackupFiles)
	End Sub

	'<summary>Checking a number input box on legal text.</summary>
	'<description>Delete all included unallowed chars.</description>
	Public Function CheckNumber(ByVal strText As String) As String
		Dim intCounter As Integer
		Dim strNumber As String = strText

		' Same removal loop as CheckDate. Only digits survive, so signs and decimal separators
		' vanish: "-12,5" becomes "125", and input without digits becomes an empty string.
		intCounter = 0
		Do While intCounter < strNumber.Length
			If cnstLegalCharsNumber.IndexOf(strNumber.Chars(intCounter)) >= 0 Then
				'char is allowed
				intCounter += 1
			Else
				'char is not allowed
				strNumber = strNumber.Remove(intCounter, 1)
			End If
		Loop
		Return strNumber
	End Function

	'<summary>Clear objects in a list.</summary>
	'<description>If object in list is a ClassListItemLink, the link in list item is deleted.</description>
	Public Sub ClearComboBoxList(ByVal objList As ComboBox.ObjectCollection)
		Dim objObject As Object
		Dim objEnumerator As IEnumerator 'Iterate through list items

		' Only the links are cut so the linked objects can be freed; the items stay in the list.
		Try 'Iterate through list items
			objEnumerator = objList.GetEnumerator
			While objEnumerator.MoveNext
				objObject = objEnumerator.Current
				If TypeOf objObject Is ClassListItemLink Then
					CType(objObject, ClassListItemLink).LinkedObject = Nothing
				End If
			End While
		Finally
			If TypeOf objEnumerator Is IDisposable Then
				CType(objEnumerator, IDisposable).Dispose()
			End If
		End Try
		objObject = Nothing
	End Sub

	'<summary>Clear objects.</summary>
	'<description>Delete all objects and dispose these objects.</description>
	Public Sub ClearObject(ByRef objObject As Object)
		' Reflection lets any object be passed, disposable or not; only a public parameterless
		' Dispose is called. Since the argument is ByRef, the caller's variable is set to Nothing.
		If Not IsNothing(objObject) Then
			Dim clsDispose As System.Reflection.MethodInfo

			clsDispose = objObject.GetType.GetMethod("Dispose")
			If Not IsNothing(clsDispose) Then
				If clsDispose.GetParameters.Length = 0 Then
					clsDispose.Invoke(objObject, Nothing)
				End If
			End If
			clsDispose = Nothing
		End If
		objObject = Nothing
	End Sub

	'<summary>Load press prepared data from a file for fast access</summary>
	Public Function ConfigLoad() As Boolean
		Dim xmlDocument As New Xml.XmlDocument
		Dim xmlNodeCategoryPath As Xml.XmlElement
		Dim xmlNodeSetting As Xml.XmlElement

		'When the files exists
		If Not File.Exists(AppPath & cnstConfigFile) Then
			' A missing file is not an error; current values stay as defaults.
			Return True
		End If

		'Try to open file
		Try
			xmlDocument.Load(AppPath & cnstConfigFile)
		Catch ex As Exception
			MsgBox("Das Laden der Einstellungen ist fehlgeschlagen.", MsgBoxStyle.Exclamation, "Laden der Einstellungen...")
			' On a load failure no setting is changed.
			Return False
		End Try
		' The expected layout is the one ConfigSave writes: Category elements with a Name
		' attribute holding Setting elements.
		For Each xmlNodeCategoryPath In xmlDocument.DocumentElement.ChildNodes
			Dim strName As String = xmlNodeCategoryPath.GetAttribute("Name")

			Select Case strName
				Case "Path"
					For Each xmlNodeSetting In xmlNodeCategoryPath.ChildNodes
						Dim strNameSetting As String = xmlNodeSetting.GetAttribute("Name")

						Select Case strNameSetting
							' Goes through the property so a missing folder falls back to the temp
							' directory.
							Case "Backup"
								'Backup-Path
								PathBackup = xmlNodeSetting.InnerText

							Case "TraceLevel"
								Dim strTraceLevel As String = xmlNodeSetting.InnerText

								' An unknown value disables tracing.
								If strTraceLevel = "LevelDisabled" Then
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelDisabled
								ElseIf strTraceLevel = "LevelError" Then
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelError
								ElseIf strTraceLevel = "LevelWarning" Then
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelWarning
								ElseIf strTraceLevel = "LevelInformation" Then
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelInformation
								ElseIf strTraceLevel = "LevelAll" Then
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelAll
								Else
									ModuleTrace.Level = ModuleTrace.TraceLevel.LevelDisabled
								End If

							Case "TraceType"
								Dim strTraceType As String = xmlNodeSetting.InnerText

								' Unknown values fall back to TypeSingle.
								If strTraceType = "TypeSingle" Then
									ModuleTrace.Type = ModuleTrace.TraceType.TypeSingle
								ElseIf strTraceType = "TypeMonthly" Then
									ModuleTrace.Type = ModuleTrace.TraceType.TypeMonthly
								ElseIf strTraceType = "TypeDaily" Then
									ModuleTrace.Type = ModuleTrace.TraceType.TypeDaily
								ElseIf strTraceType = "TypeSession" Then
									ModuleTrace.Type = ModuleTrace.TraceType.TypeSession
								Else
									ModuleTrace.Type = ModuleTrace.TraceType.TypeSingle
								End If

							Case "Webservice"
								'Webservice-Path
								strPathWebservice = xmlNodeSetting.InnerText

							Case Else
								'nothing to do, deprecated setting

						End Select
					Next

				Case Else
					'nothing to do, deprecated settings

			End Select
		Next
		Return True
	End Function

	'<summary>Store press prepared data to a file for later reuse.</summary>
	Public Function ConfigSave() As Boolean
		Dim xmlDocument As New Xml.XmlDocument
		Dim xmlNodeAppSettings As Xml.XmlElement
		Dim xmlNodeCategory As Xml.XmlElement
		Dim xmlNodeSetting As Xml.XmlElement

		'Root node
		xmlNodeAppSettings = xmlDocument.CreateElement("AppSettings")
		xmlDocument.AppendChild(xmlNodeAppSettings)

		'Category Path
		xmlNodeCategory = xmlDocument.CreateElement("Category")
		xmlNodeCategory.SetAttribute("Name", "Path")
		xmlNodeAppSettings.AppendChild(xmlNodeCategory)

		xmlNodeSetting = xmlDocument.CreateElement("Setting")
		xmlNodeSetting.SetAttribute("Name", "Backup")
		' The requested path is written, not the selected one, so a temp fallback never replaces
		' the configured folder.
		xmlNodeSetting.InnerText = strPathBackup
		xmlNodeCategory.AppendChild(xmlNodeSetting)

		'Trace settings
		xmlNodeSetting = xmlDocument.CreateElement("Setting")
		xmlNodeSetting.SetAttribute("Name", "TraceLevel")
		' The enum names written here are the strings ConfigLoad compares against; renaming a
		' member loses the setting on the next start.
		xmlNodeSetting.InnerText = ModuleTrace.Level.ToString
		xmlNodeCategory.AppendChild(xmlNodeSetting)

		xmlNodeSetting = xmlDocument.CreateElement("Setting")
		xmlNodeSetting.SetAttribute("Name", "TraceType")
		xmlNodeSetting.InnerText = ModuleTrace.Type.ToString
		xmlNodeCategory.AppendChild(xmlNodeSetting)

		'Webservice setting
		xmlNodeSetting = xmlDocument.CreateElement("Setting")
		xmlNodeSetting.SetAttribute("Name", "Webservice")
		xmlNodeSetting.InnerText = strPathWebservice
		xmlNodeCategory.AppendChild(xmlNodeSetting)

		Try
			xmlDocument.Save(AppPath & cnstConfigFile)
			Return True
		Catch ex As Exception
			MsgBox("Das Speichern der Einstellungen ist fehlgeschlagen.", MsgBoxStyle.Exclamation, "Speichern der Einstellungen...")
			Return False
		End Try
	End Function

	'<summary>Copy one file to antoher extended with additional error handler.</summary>
	Public Sub FileCopy(ByVal FileSource As String, ByVal FileDestination As String, ByVal Overwrite As Boolean)
		Dim clsException As Exception
		Dim booError As Boolean
		Dim booRetry As Boolean = False

		' Retries as long as the user answers Yes. The DirectoryNotFoundException catch must stay
		' before IOException, which it derives from. Other exception types are not caught and
		' leave at once.
		Do
			booError = False
			Try
				File.Copy(FileSource, FileDestination, Overwrite)
			Catch clsExceptionDirectoryNotFound As System.IO.DirectoryNotFoundException
				booError = True
				clsException = clsExceptionDirectoryNotFound
			Catch clsExceptionIO As System.IO.IOException
				booError = True
				clsException = clsExceptionIO
			End Try
			If booError Then
				TraceError("ModuleMain.FileCopy", clsException)
				booRetry = (MsgBox("Fehler beim Kopieren der Datei """ & FileSource & _
				 """ zu """ & FileDestination & """ aufgetreten!" & vbNewLine & _
				 "Versuch wiederholen?", MsgBoxStyle.YesNo, "Fehler...") = MsgBoxResult.Yes)
			End If
		Loop While booError And booRetry

		' Giving up raises ClassExceptionApplication, whose user text names the operation and the
		' exception type.
		If booError Then
			Throw New ClassExceptionApplication("Filecopy - " & clsException.Message, _
			 "Kopiervorgang abgebrochen (" & clsException.GetType.ToString & ")")
		End If
		ClearObject(clsException)
	End Sub

	'<summary>Delete one file extended with additional error handler.</summary>
	Public Sub FileDelete(ByVal FileName As String)
		Dim clsException As Exception
		Dim booError As Boolean
		Dim booRetry As Boolean = False

		' Same retry scheme as FileCopy.
		Do
			booError = False
			Try
				File.Delete(FileName)
			Catch clsExceptionDirectoryNotFound As System.IO.DirectoryNotFoundException
				booError = True
				clsException = clsExceptionDirectoryNotFound
			Catch clsExceptionIO As System.IO.IOException
				booError = True
				clsException = clsExceptionIO
			End Try
			If booError Then
				TraceError("ModuleMain.FileDelete", clsException)
				booRetry = (MsgBox("Fehler beim Löschen der Datei """ & FileName & _
				 """ aufgetreten!" & vbNewLine & _
				 "Versuch wiederholen?", MsgBoxStyle.YesNo, "Fehler...") = MsgBoxResult.Yes)
			End If
		Loop While booError And booRetry

		If booError Then
			Throw New ClassExceptionApplication("FileDelete - " & clsException.Message, _
			 "Löschvorgang abgebrochen (" & clsException.GetType.ToString & ")")
		End If

		ClearObject(clsException)
	End Sub

	'<summary>Ask for the identiy of the last inserted data set.</summary>
	Public Function GetIdentity() As Integer
		Dim clsCommand As SqlCeCommand

		Try
			' @@IDENTITY is read on the shared connection, so this must run right after the INSERT
			' on that connection. With no prior insert the result is not a number, and the parse
			' failure is rethrown as ClassExceptionApplication.
			clsCommand = New SqlCeCommand("SELECT @@IDENTITY", DBConnection)
			Return Integer.Parse(clsCommand.ExecuteScalar.ToString)

		Catch ex As Exception
			Throw New ClassExceptionApplication("Error while fetching Identity - " & ex.Message, _
			  "Fehler bei Bestätigung des eingefügten Datensatzes.")

		Finally
			ClearObject(clsCommand)
		End Try
	End Function

	'<summary>Trace and inform handling routine</summary>
	Public Sub HandleException(ByVal Location As String, ByVal AnException As Exception, _
	 Optional ByVal InformUser As Boolean = True)
		Dim strMessage As String

		'Trace error information 
		TraceError(Location, AnException)

		'Inform user about error
		If InformUser Then
			' Only ClassExceptionApplication carries a text meant for the user; other exceptions
			' show their type name.
			If TypeOf AnException Is ClassExceptionApplication Then
				strMessage = CType(AnException, ClassExceptionApplication).UserMessage
			Else
				strMessage = "Es ist ein Fehler vom Typ """ & _
				 AnException.GetType.ToString & _
				 """aufgetreten!"
			End If
			MsgBox(strMessage, MsgBoxStyle.Critical, "Fehler...")
		End If

		'Use breakpoint, if debugger is attached
		If System.Diagnostics.Debugger.IsAttached Then
			System.Diagnostics.Debugger.Break()
		End If
	End Sub

	'<summary>Entry point of our application.</summary>
	Public Sub Main()
		Dim frmStartUp As New FormStartUp("Starte ...")
		frmStartUp.Show()
		Application.DoEvents()

		Dim booAllLoaded As Boolean = True

		'Load encryption
		frmStartUp.StartUpText = "Verschlüsselung ..."
		' Created first so later forms can use Encryption.
		objEncryption = New ClassEncryption(cnstEncryptionKey)

		' CodeBase is the executable's file URI; the AppPath setter adds the separator.
		AppPath = Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath)

		'Load database
		frmStartUp.StartUpText = "Datenbank ..."
		Dim strConnection As String = "data source=" & AppPath & cnstDBFile
		objDBConnection = New SqlCeConnection(strConnection)
		' An existing file is only opened; its structure is not compared with the script.
		If File.Exists(AppPath & cnstDBFile) Then
			Try
				DBConnection.Open()
			Catch
				MsgBox("Verbindung zur Datenbank fehlgeschlagen!", _
				 MsgBoxStyle.Critical, "Datenbank Fehler...")
				booAllLoaded = False
			End Try
		Else
			If File.Exists(AppPath & cnstDBStructureFile) Then
				Try
					Dim objEngine As SqlCeEngine
					objEngine = New SqlCeEngine(strConnection)
					objEngine.CreateDatabase()
					objEngine.Dispose()
					Try
						Dim strFileText As String
						Dim strCommand As String
						Dim strCommands() As String
						Dim objReader As StreamReader
						Dim objSQLCommand As SqlCeCommand

						DBConnection.Open()
						objReader = File.OpenText(AppPath & cnstDBStructureFile)
						strFileText = objReader.ReadToEnd
						objReader.Close()
						' The script is split at every ';', so it may hold ';' only as a statement
						' separator.
						strCommands = strFileText.Split(";"c)
						objSQLCommand = DBConnection.CreateCommand
						For Each strCommand In strCommands
							objSQLCommand.CommandText = strCommand.Trim
							objSQLCommand.ExecuteNonQuery()
						Next

					Catch ex As Exception
						If DBConnection.State = ConnectionState.Open Then
							DBConnection.Close()
						End If
						' A half-built database is removed so the next start tries to create it
						' again instead of opening it.
						File.Delete(AppPath & cnstDBFile)
						MsgBox("Datenbank konnte nicht erstellt werden!" & vbNewLine & _
						 "Fehler bei der Ausführung des SQL-Skriptes.", MsgBoxStyle.Critical, "Datenbank" & _
						 " Fehler")
						booAllLoaded = False
					End Try

				Catch ex As Exception
					MsgBox("Datenbank konnte nicht erstellt werden!" & vbNewLine & _
					 "Fehler bei der Erzeugung der Datebank.", MsgBoxStyle.Critical, "Datenbank Fehler")
					booAllLoaded = False
				End Try
			Else
				MsgBox("Datenbankstruktur konnte nicht gefunden werden!", _
				 MsgBoxStyle.Critical, "Datenbank Fehler")
				booAllLoaded = False
			End If

		End If

		'Load Settings
		frmStartUp.StartUpText = "Einstellungen ..."
		' Runs even when the database failed, so trace settings are known; its result is not
		' checked. It must run before CheckBackupTemp, which depends on PathBackup.
		ConfigLoad()
		'Set preferences
		PreferredSE = ""
		PreferredStadium = ""
		PreferredSynonymtyp = ""
		PreferredVerhalten = ""
		PreferredVorkartierung = False

		'Process user inputs
		If booAllLoaded Then
			Dim booNextLogin As Boolean = True

			' Closing the main form with OK or cancelling the login ends the loop; any other
			' result or an exception in the main form goes back to login.
			Do
				ModuleTrace.TraceMemory("ModuleMain.Main")
				frmStartUp.StartUpText = "Anmeldung ..."
				Dim frmLogin As New FormLogin
				If frmLogin.ShowDialog() = DialogResult.OK Then
					frmStartUp.StartUpText = "Start ..."
					CheckBackupTemp()
					Dim frmMain As New FormMain
					Try
						booNextLogin = (frmMain.ShowDialog = DialogResult.OK)
					Catch ex As Exception
						HandleException("ModuleMain.Main (MainForm Loop)", ex)
						booNextLogin = False
					End Try
					ClearObject(frmMain)
				Else
					booNextLogin = True
				End If
				ClearObject(frmLogin)
			Loop Until booNextLogin

			'Save settings
			frmStartUp.StartUpText = "... Einstellungen"
			' Settings are only saved after a successful database start.
			ConfigSave()
		End If

		'Free database
		frmStartUp.StartUpText = "... Datenbank"
		' Close and dispose only when open; after a failed open the object is left as is.
		If DBConnection.State = ConnectionState.Open Then
			DBConnection.Close()
			DBConnection.Dispose()
			objDBConnection = Nothing
		End If

		'End application
		frmStartUp.StartUpText = "... Beenden"
		frmStartUp.CloseForm()

		frmStartUp.Dispose()
		frmStartUp = Nothing
	End Sub

	'<summary>Save a document to a file extends with additional error handler.</summary>
	Public Sub SaveXML(ByVal Document As Xml.XmlDocument, ByVal FileName As String)
		Dim clsException As Exception
		Dim booError As Boolean
		Dim booRetry As Boolean = False

		' Same retry scheme as FileCopy.
		Do
			booError = False
			Try
				Document.Save(FileName)
			Catch clsExceptionDirectoryNotFound As System.IO.DirectoryNotFoundException
				booError = True
				clsException = clsExceptionDirectoryNotFound
			Catch clsExceptionIO As System.IO.IOException
				booError = True
				clsException = clsExceptionIO
			End Try
			If booError Then
				TraceError("ModuleMain.SaveXML", clsException)
				booRetry = (MsgBox("Fehler beim Schreiben der Datei """ & FileName & """ aufgetreten!" & vbNewLine & _
				 "Versuch wiederholen?", MsgBoxStyle.YesNo, "Fehler...") = MsgBoxResult.Yes)
			End If
		Loop While booError And booRetry

		If booError Then
			Throw New ClassExceptionApplication("SaveXML - " & clsException.Message, _
			 "Speichervorgang abgebrochen (" & clsException.GetType.ToString & ")")
		End If

		ClearObject(clsException)
	End Sub

	'<summary>Set input-panel visibility in a safe way.</summary>
	'<description>Input-panel can only be set visible or invisible, if reverse
	'action is neccessary, an exception procudes an error.</description>
	Public Sub SetInputPanel(ByVal objPanel As InputPanel, ByVal booVisible As Boolean)
		If booVisible Then
			If Not objPanel.Enabled Then
				objPanel.Enabled = True
			End If
		Else
			If objPanel.Enabled Then
				objPanel.Enabled = False
			End If
		End If
	End Sub

	'<summary>Set preferred selected item in a combobox</summary>
	Public Sub SetPreferred(ByVal cmbBox As ComboBox, ByVal strPreferred As String, _
	 ByVal intDefault As Integer)
		Dim intIndex As Integer
		Dim objListItem As ClassListItemLink
		Dim objEnumerator As IEnumerator 'Iterate through list items

		' An empty box is left untouched. Every item must be a ClassListItemLink or the cast
		' throws. Matching is by exact ToString text, and intDefault is used when nothing matches,
		' so it must be a valid index or -1.
		If cmbBox.Items.Count > 0 Then
			intIndex = intDefault
			Try  'Set preferred item
				objEnumerator = cmbBox.Items.GetEnumerator
				While objEnumerator.MoveNext
					objListItem = CType(objEnumerator.Current, ClassListItemLink)
					If objListItem.ToString.Equals(strPreferred) Then
						intIndex = cmbBox.Items.IndexOf(objListItem)
						Exit While
					End If
				End While
			Finally
				If TypeOf objEnumerator Is IDisposable Then
					CType(objEnumerator, IDisposable).Dispose()
				End If
			End Try
			cmbBox.SelectedIndex = intIndex
		End If
	End Sub

	'<summary>Convert string to be usable in SQL-query</summary>
	Public Function SQLDataString(ByVal strText As String) As String
		' Doubles each single quote for use inside a quoted SQL literal, so it's becomes it''s;
		' Nothing throws.
		Return strText.Replace("'", "''")
	End Function

#End Region

End Module
