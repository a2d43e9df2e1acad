Imports System.Data.Common
Imports System.IO

''' <summary>
''' The site folder of the tests (tests/site, with the assemblies in bin/) and its SQLite database,
''' made afresh from the shipped schema and tests/hospital.sql.
''' </summary>
Public Module TestDb
    Public ReadOnly SiteDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    Private ReadOnly RepoDir As String = Path.Combine(SiteDir, "..", "..")

    ''' <summary>Makes the database afresh: the schema, tests/hospital.sql, then the given changes.</summary>
    Public Sub Create(Optional ByVal changes As String = "")
        File.Copy(Path.Combine(RepoDir, "src", "Web.config"), Path.Combine(SiteDir, "Web.config"), True)
        Dim dataDir As String = Path.Combine(SiteDir, "App_Data")
        Directory.CreateDirectory(dataDir)
        AppDomain.CurrentDomain.SetData("DataDirectory", dataDir)
        File.Delete(Path.Combine(dataDir, "hospital.db"))
        Query(File.ReadAllText(Path.Combine(RepoDir, "src", "App_Data", "schema.sql")) &
              File.ReadAllText(Path.Combine(RepoDir, "tests", "hospital.sql")) & changes)
    End Sub

    Public Function Query(ByVal sql As String) As DataTable
        Dim factory As DbProviderFactory = DbProviderFactories.GetFactory("Mono.Data.Sqlite")
        Dim table As New DataTable
        Using connection As DbConnection = factory.CreateConnection(), adapter As DbDataAdapter = factory.CreateDataAdapter()
            connection.ConnectionString = "Data Source=" & Path.Combine(SiteDir, "App_Data", "hospital.db")
            adapter.SelectCommand = connection.CreateCommand()
            adapter.SelectCommand.CommandText = sql
            adapter.Fill(table)
        End Using
        Return table
    End Function
End Module
