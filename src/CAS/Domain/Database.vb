Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Runs a query on the database named by the "CAS" connection string and returns its rows.
    ''' </summary>
    Friend Module Database

        ''' <summary>
        ''' The table is named, as ViewState needs to keep it, and its columns are in upper case,
        ''' as the pages read them.
        ''' </summary>
        Friend Function Fill(ByVal tableName As String, ByVal sql As String, ByVal ParamArray parameters() As NpgsqlParameter) As DataTable
            Dim table As New DataTable(tableName)
            Using connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using command As New NpgsqlCommand(sql, connection)
                    command.Parameters.AddRange(parameters)
                    Using adapter As New NpgsqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            For Each column As DataColumn In table.Columns
                column.ColumnName = column.ColumnName.ToUpperInvariant()
            Next
            Return table
        End Function

    End Module

End Namespace
