Imports System.Configuration
Imports System.Data.Common

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Runs SQL against the hospital database that the "Hospital" connection string names; its
    ''' provider name picks the ADO.NET provider. Values are bound in order as @p0, @p1, ...
    ''' </summary>
    Friend Module DataAccess
        ''' <summary>
        ''' Reads the "Hospital" entry again on each call, so the provider named in config is the
        ''' one every query uses.
        ''' </summary>
        Private Function Factory() As DbProviderFactory
            Return DbProviderFactories.GetFactory(ConfigurationManager.ConnectionStrings("Hospital").ProviderName)
        End Function

        Private Function NewCommand(ByVal factory As DbProviderFactory, ByVal sql As String, ByVal values() As Object) As DbCommand
            Dim connection As DbConnection = factory.CreateConnection()
            connection.ConnectionString = ConfigurationManager.ConnectionStrings("Hospital").ConnectionString
            Dim command As DbCommand = connection.CreateCommand()
            command.CommandText = sql
            ' With no values the range 0 To -1 is empty and the command gets no parameters.
            For i As Integer = 0 To values.Length - 1
                Dim parameter As DbParameter = command.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = values(i)
                command.Parameters.Add(parameter)
            Next
            Return command
        End Function

        Public Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Dim provider As DbProviderFactory = Factory()
            ' The Using block disposes the adapter, the connection and the command, even when Fill
            ' throws.
            Using command As DbCommand = NewCommand(provider, sql, values), connection As DbConnection = command.Connection,
                  adapter As DbDataAdapter = provider.CreateDataAdapter()
                adapter.SelectCommand = command
                ' Fill opens the closed connection itself and closes it again, so no Open is
                ' needed here.
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>Returns the number of rows changed.</summary>
        Public Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using command As DbCommand = NewCommand(Factory(), sql, values), connection As DbConnection = command.Connection
                ' Unlike Fill, ExecuteNonQuery needs an open connection.
                connection.Open()
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Module
End Namespace
