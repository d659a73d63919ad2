''' <summary>
''' Appends trace entries to a file under AppPath's Debug folder, keeping only entries allowed by
''' one module-wide level. Each public Trace method compares enumLevel with its own threshold and
''' then hands the caller name, text and level to WriteTrace. WriteTrace builds one XML element and
''' works out the file name from enumType and the startup time. It creates the folder if needed and
''' appends the element as one line. The level starts disabled, so nothing is written until Level is
''' set; moving Level onto or off LevelAll also adds or removes traceListener in Debug.Listeners.
''' </summary>
Friend Module ModuleTrace

    ''' <summary>
    ''' Set once when the module starts, so Daily, Monthly and Session file names stay fixed for the
    ''' whole run, even after the date changes.
    ''' </summary>
    Private dtStartup As DateTime = Now
    Private enumLevel As TraceLevel = TraceLevel.LevelDisabled
    Private enumType As TraceType = TraceType.TypeSingle
    Private traceListener As ClassTraceListener = New ClassTraceListener

#Region "Declarations"

    Private Declare Sub GlobalMemoryStatus Lib "coredll.dll" (ByRef ms As MEMORYSTATUS)
    Private Structure MEMORYSTATUS
        Dim dwLength As UInt32
        Dim dwMemoryLoad As UInt32
        Dim dwTotalPhys As UInt32
        Dim dwAvailPhys As UInt32
        Dim dwTotalPageFile As UInt32
        Dim dwAvailPageFile As UInt32
        Dim dwTotalVirtual As UInt32
        Dim dwAvailVirtual As UInt32
    End Structure

    Public Declare Function GetSystemMemoryDivision Lib "CoreDll.dll" ( _
            ByRef lpdwStorePages As UInt32, _
            ByRef lpdwRamPages As UInt32, _
            ByRef lpdwPageSize As UInt32) As Integer

    Public Enum TraceType As Integer
        TypeSingle
        TypeMonthly
        TypeDaily
        TypeSession
    End Enum

    ''' <summary>
    ''' The values are ordered from 0 upward, and callers test with &gt;=, so each level also
    ''' enables every lower one; for example, LevelWarning lets errors and warnings through but not
    ''' information.
    ''' </summary>
    Public Enum TraceLevel As Integer
        LevelDisabled
        LevelError
        LevelWarning
        LevelInformation
        LevelAll
    End Enum

#End Region

#Region "Properties"

    ''' <summary>
    ''' AppPath is joined to "Debug\" with no separator, so it must end with one. Single gives
    ''' "Debug\Trace.xel", and Daily adds a space and the start day before ".xel". Session adds the
    ''' time down to seconds, so runs started in different seconds get separate files.
    ''' </summary>
    Private Function TraceFileName() As String
        Dim strPath As String = AppPath & "Debug\"
        Dim strFileName As String = strPath & "Trace"
        Select Case enumType
            Case TraceType.TypeDaily
                strFileName &= " " & dtStartup.ToString("yyyy-MM-dd")
            Case TraceType.TypeMonthly
                strFileName &= " " & dtStartup.ToString("yyyy-MM")
            Case TraceType.TypeSession
                strFileName &= " " & dtStartup.ToString("yyyy-MM-dd-HH-mm-ss")
            Case TraceType.TypeSingle
                strFileName &= ""
            Case Else
                strFileName &= ""
        End Select
        strFileName &= ".xel"
        Return strFileName
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each entry is written as one element's OuterXml on its own line, so the file is a series of
    ''' fragments with no root element. Level is stored as the enum's number, for example 1 for
    ''' errors.
    ''' </summary>
    Private Sub WriteTrace(ByVal Caller As String, ByVal Text As String, ByVal Level As Integer)
        Dim xmlDocument As New Xml.XmlDocument
        Dim xmlElement As Xml.XmlElement = xmlDocument.CreateElement("Trace")
        xmlElement.SetAttribute("Caller", Caller)
        xmlElement.SetAttribute("Level", Level.ToString())
        xmlElement.SetAttribute("Time", Now.ToString("dd-MM-yyyy, HH:mm:ss"))
        ' InnerText is escaped on output, so markup in Text such as "<BR>" is stored as
        ' "&lt;BR&gt;".
        xmlElement.InnerText = Text
        ' The name is worked out on every write, so a change to Type takes effect from the next
        ' entry.
        Dim strTrace As String = TraceFileName()
        Dim strPath As String
        Dim strFile As IO.StreamWriter
        Dim AnException As Exception
        Try
            strPath = AppPath & "Debug"
            If Not IO.Directory.Exists(strPath) Then
                IO.Directory.CreateDirectory(strPath)
            End If
            ' AppendText creates the file if it does not exist.
            strFile = IO.File.AppendText(strTrace)
            strFile.WriteLine(xmlElement.OuterXml)
            strFile.Close()
            ClearObject(strFile)
        Catch AnException
            MsgBox("Exeption during Trace (" & AnException.ToString & ")", MsgBoxStyle.Critical, "Tracing...")
        End Try
        ClearObject(xmlElement)
        ClearObject(xmlDocument)
    End Sub

    Public Property Level() As TraceLevel
        Get
            Return enumLevel
        End Get
        Set(ByVal Value As TraceLevel)
            ' The listener is removed only when leaving LevelAll and added only if it is missing,
            ' so setting the same level again never adds it twice.
            If enumLevel = TraceLevel.LevelAll AndAlso Value <> TraceLevel.LevelAll Then
                If System.Diagnostics.Debug.Listeners.Contains(traceListener) Then
                    System.Diagnostics.Debug.Listeners.Remove(traceListener)
                End If
            End If
            enumLevel = Value
            If Value = TraceLevel.LevelAll AndAlso Not System.Diagnostics.Debug.Listeners.Contains(traceListener) Then
                System.Diagnostics.Debug.Listeners.Add(traceListener)
            End If
        End Set
    End Property

    Public Property Type() As TraceType
        Get
            Return enumType
        End Get
        Set(ByVal Value As TraceType)
            enumType = Value
        End Set
    End Property

    Public Sub TraceError(ByVal Caller As String, ByVal AnException As Exception)
        If enumLevel >= TraceLevel.LevelError Then
            ' The exception's full ToString output is written first, then its Message on a new
            ' line.
            WriteTrace(Caller, AnException.ToString() + vbCrLf + AnException.Message, TraceLevel.LevelError)
        End If
    End Sub

    Public Sub TraceInformation(ByVal Caller As String, ByVal Text As String)
        If enumLevel >= TraceLevel.LevelInformation Then
            WriteTrace(Caller, Text, TraceLevel.LevelInformation)
        End If
    End Sub

    Public Sub TraceMemory(ByVal Caller As String)
        If enumLevel >= TraceLevel.LevelInformation Then
            Dim intPts, intPss, intPs As UInt32
            GetSystemMemoryDivision(intPts, intPss, intPs)
            Dim ms As New MEMORYSTATUS
            GlobalMemoryStatus(ms)
            ' The status values are listed by field name in alphabetical order, not in the order
            ' of the structure.
            WriteTrace(Caller, "Memory Information:<BR>" & _
                                "Status: (" & _
                                "AvailPage=" & ms.dwAvailPageFile.ToString() & "," & _
                                "AvailPhysical=" & ms.dwAvailPhys.ToString() & "," & _
                                "AvailVirtual=" & ms.dwAvailVirtual.ToString() & "/" & _
                                "Length=" & ms.dwLength.ToString() & "," & _
                                "MemoryLoad=" & ms.dwMemoryLoad.ToString() & "/" & _
                                "TotalPage=" & ms.dwTotalPageFile.ToString() & "," & _
                                "TotalPhysical=" & ms.dwTotalPhys.ToString() & "," & _
                                "TotalVirtual=" & ms.dwTotalVirtual.ToString() & ")", TraceLevel.LevelInformation)
        End If
    End Sub

    Public Sub TraceWarning(ByVal Caller As String, ByVal Text As String)
        If enumLevel >= TraceLevel.LevelWarning Then
            WriteTrace(Caller, Text, TraceLevel.LevelWarning)
        End If
    End Sub

#End Region

End Module
