Namespace Global.LORVAVEX.PROCNASA.DataAccess

    ''' <summary>
    ''' Una conexión abierta con su transacción: quien la crea ejecuta en ella sus sentencias y al final hace Commit o Rollback.
    ''' </summary>
    Public Class CLS_SqlCommandWithTransaction
        Implements IDisposable

        Public ReadOnly Property Connection As SqlConnection
        Public ReadOnly Property Transaction As SqlTransaction

        ''' <summary>
        ''' The connection is opened and the transaction started right away, so the object holds a
        ''' live connection from construction until Commit, Rollback or Dispose.
        ''' </summary>
        Public Sub New(ConnectionString As String)
            Connection = New SqlConnection(ConnectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction()
        End Sub

        Private Function CreateCommand(Sql As String, Parameters As SqlParameter()) As SqlCommand
            ' The command has to carry Transaction because SqlClient refuses to run a command on a
            ' connection with a pending transaction unless the command is enlisted in it.
            Dim Command As New SqlCommand(Sql, Connection, Transaction)
            Command.Parameters.AddRange(Parameters)
            Return Command
        End Function

        Public Function ExecuteDatable(Sql As String, ParamArray Parameters As SqlParameter()) As DataTable
            Using Command = CreateCommand(Sql, Parameters)
                ' Fill reuses the connection that is already open and leaves it open, so later
                ' statements still run inside the same transaction.
                Return SqlHelper.Fill(Command)
            End Using
        End Function

        Public Function ExecuteNonQuery(Sql As String, ParamArray Parameters As SqlParameter()) As Integer
            Using Command = CreateCommand(Sql, Parameters)
                Return Command.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar(Sql As String, ParamArray Parameters As SqlParameter()) As Object
            Using Command = CreateCommand(Sql, Parameters)
                Return Command.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Commit and Rollback both close the connection, so the object can be used once: any
        ''' Execute call made afterwards fails.
        ''' </summary>
        Public Sub Commit()
            Transaction.Commit()
            Connection.Close()
        End Sub

        Public Sub Rollback()
            Transaction.Rollback()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing an uncommitted SqlTransaction rolls it back, so leaving a Using block
            ' without calling Commit undoes the work.
            Transaction.Dispose()
            Connection.Dispose()
        End Sub

    End Class

End Namespace
