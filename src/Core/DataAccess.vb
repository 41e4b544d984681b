Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Opens the chart's PostgreSQL database (connection string "CAS" of web.config) and reads queries into tables.
    ''' </summary>
    Friend Module DataAccess

        ''' <summary>
        ''' The caller owns the opened connection and must dispose it.
        ''' </summary>
        Friend Function OpenConnection() As NpgsqlConnection
            ' If there is no "CAS" entry, the indexer returns Nothing and this line throws.
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Return con
        End Function

        Friend Function GetDataTable(ByVal sSql As String, ByVal ParamArray params() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            ' Each call opens and closes its own connection, so a read never joins a caller's
            ' transaction.
            Using con = OpenConnection(), cmd As New NpgsqlCommand(sSql, con)
                cmd.Parameters.AddRange(params)
                Using reader = cmd.ExecuteReader()
                    ' The table's columns take the query's column names and types.
                    dt.Load(reader)
                End Using
            End Using
            Return dt
        End Function

    End Module

End Namespace
