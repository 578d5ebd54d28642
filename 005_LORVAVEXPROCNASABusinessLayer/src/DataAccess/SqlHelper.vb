Namespace Global.LORVAVEX.PROCNASA.DataAccess

    ''' <summary>
    ''' Acceso a SQL Server con System.Data.SqlClient: una conexión por llamada.
    ''' </summary>
    Public Class SqlHelper

        Public Shared Function ExecuteDatatable(Sql As String, ConnectionString As String, ParamArray Parameters As SqlParameter()) As DataTable
            ' The connection is not opened here because SqlDataAdapter.Fill opens a closed
            ' connection itself and closes it again when it is done.
            Using Connection As New SqlConnection(ConnectionString)
                Using Command As New SqlCommand(Sql, Connection)
                    Command.Parameters.AddRange(Parameters)
                    Return Fill(Command)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Los renglones que devuelve el comando (también el de una transacción).
        ''' </summary>
        Friend Shared Function Fill(Command As SqlCommand) As DataTable
            ' A query that returns no rows still yields a DataTable with its columns and zero
            ' rows, never Nothing.
            Dim Result As New DataTable
            Using Adapter As New SqlDataAdapter(Command)
                Adapter.Fill(Result)
            End Using
            Return Result
        End Function

        Public Shared Function ExecuteNonQuery(Sql As String, ConnectionString As String, Optional CommandTimeout As Integer = 30) As Integer
            ' Passes an empty parameter array so parameterless calls need none. Because Parameters
            ' is a ParamArray placed after CommandTimeout, callers that pass parameters must give
            ' the timeout explicitly, for example 30.
            Return ExecuteNonQuery(Sql, ConnectionString, CommandTimeout, New SqlParameter() {})
        End Function

        Public Shared Function ExecuteNonQuery(Sql As String, ConnectionString As String, CommandTimeout As Integer, ParamArray Parameters As SqlParameter()) As Integer
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Using Command As New SqlCommand(Sql, Connection)
                    Command.CommandTimeout = CommandTimeout
                    Command.Parameters.AddRange(Parameters)
                    ' Returns the number of rows affected; for statements such as CREATE TABLE it
                    ' returns -1.
                    Return Command.ExecuteNonQuery()
                End Using
            End Using
        End Function

        Public Shared Function ExecuteScalar(Sql As String, ConnectionString As String, ParamArray Parameters As SqlParameter()) As Object
            Using Connection As New SqlConnection(ConnectionString)
                Connection.Open()
                Using Command As New SqlCommand(Sql, Connection)
                    Command.Parameters.AddRange(Parameters)
                    ' Returns the first column of the first row: Nothing when there are no rows,
                    ' and DBNull.Value when that cell is NULL.
                    Return Command.ExecuteScalar()
                End Using
            End Using
        End Function

        Public Shared Function BuildSQLConnectionString(Server As String, User As String, Password As String, DataBase As String) As String
            ' The builder quotes values that contain separators, so a password containing ';'
            ' cannot be read as the start of another keyword.
            Dim Builder As New SqlConnectionStringBuilder With {.DataSource = Server, .UserID = User, .Password = Password, .InitialCatalog = DataBase}
            Return Builder.ConnectionString
        End Function

    End Class

End Namespace
