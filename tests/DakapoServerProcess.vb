Imports System.Diagnostics

''' <summary>The web service stand-in in stubs/, run for a test on a copy of its data.</summary>
Friend Class DakapoServerProcess
    Implements IDisposable

    Public Const Port As Integer = 18431
    Public Shared ReadOnly Url As String = "http://127.0.0.1:" & Port & "/dakapo.asmx"
    Private ReadOnly strFolder As String = Path.Combine(Path.GetTempPath, "DakapoServer" & Guid.NewGuid.ToString("N"))
    Private objProcess As Process

    Public Sub New()
        Directory.CreateDirectory(strFolder)
        File.Copy(Program.Folder & "Daten.xml", Path.Combine(strFolder, "Daten.xml"))
        objProcess = Process.Start(New ProcessStartInfo("mono", """" & Program.Folder & "DakapoServer.exe"" " & Port & " """ & Path.Combine(strFolder, "Daten.xml") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        objProcess.StandardOutput.ReadLine()
    End Sub

    ''' <summary>Every upload the server received, one XML fragment a line.</summary>
    Public ReadOnly Property Uploads() As String
        Get
            Dim strFile As String = Path.Combine(strFolder, "Uploads.log")
            Return If(File.Exists(strFile), File.ReadAllText(strFile), "")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not objProcess.HasExited Then objProcess.Kill()
        objProcess.WaitForExit()
        Directory.Delete(strFolder, True)
    End Sub

End Class
