Imports System.Reflection
Imports System.Data.SqlServerCe

''' <summary>Starts the program as its user does, and opens its database for the screens.</summary>
Friend Module Program

    Public ReadOnly Property Folder() As String
        Get
            Return Path.GetDirectoryName(New Uri(GetType(ModuleMain).Assembly.CodeBase).LocalPath) & Path.DirectorySeparatorChar
        End Get
    End Property

    ''' <summary>Removes what earlier runs left beside the exe.</summary>
    Public Sub Clean()
        Ui.Reset()
        For Each strFile As String In {"Dakapo.sdf", "AppSettings.xml"}
            File.Delete(Folder & strFile)
        Next
        If Directory.Exists(Folder & "Debug") Then Directory.Delete(Folder & "Debug", True)
        ModuleTrace.Level = ModuleTrace.TraceLevel.LevelDisabled
        ModuleTrace.Type = ModuleTrace.TraceType.TypeSingle
        PathWebservice = ""
        PathBackup = Path.GetTempPath
    End Sub

    ''' <summary>Runs Main; the login screen gets the given action, else it is cancelled.</summary>
    Public Sub Start(Optional ByVal OnLogin As Action(Of FormLogin) = Nothing)
        If OnLogin Is Nothing Then OnLogin = Sub(f) f.btnAbbrechen.PerformClick()
        Ui.OnForm(Of FormLogin)(OnLogin)
        ModuleMain.Main()
    End Sub

    ''' <summary>A new database made by the program's first start, then opened for the screens.</summary>
    Public Sub Fresh()
        Clean()
        Start()
        Dim objConnection As New SqlCeConnection("data source=" & AppPath & cnstDBFile)
        objConnection.Open()
        GetType(ModuleMain).GetField("objDBConnection", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, objConnection)
    End Sub

    Public Function Scalar(ByVal Sql As String) As Object
        Return New SqlCeCommand(Sql, DBConnection).ExecuteScalar()
    End Function

    Public Sub Execute(ByVal Sql As String)
        Dim objCommand As New SqlCeCommand(Sql, DBConnection)
        objCommand.ExecuteNonQuery()
    End Sub

End Module
