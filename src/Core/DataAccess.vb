Imports System.Configuration
Imports Mono.Data.Sqlite

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>Runs SQL with parameters on the database of Web.config's connection string.</summary>
    Public Class DataAccess

        ''' <summary>The folder of the database and the log: APP_DATA_DIR when the start script sets it, else App_Data.</summary>
        Public Shared ReadOnly Property DataDirectory As String
            Get
                Return If(Environment.GetEnvironmentVariable("APP_DATA_DIR"), CStr(AppDomain.CurrentDomain.GetData("DataDirectory")))
            End Get
        End Property

        ''' <summary>Runs a query whose values are @p0, @p1, ... in the order given.</summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim connectionString = ConfigurationManager.ConnectionStrings("Hospital").ConnectionString
            Using connection As New SqliteConnection(connectionString.Replace("|DataDirectory|", DataDirectory & "/"))
                Using command As New SqliteCommand(sql, connection)
                    For i As Integer = 0 To values.Length - 1
                        command.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                    Next
                    Dim table As New DataTable
                    Using adapter As New SqliteDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                    Return table
                End Using
            End Using
        End Function

    End Class

End Namespace
