Imports LORVAVEX.PROCNASA.DataAccess
Namespace Common.DataLayer.DataAccess.SQL
    ''' <summary>
    ''' Consultas SQL comunes. Las tablas de configuración se leen y escriben con columnas del mismo nombre que las propiedades de su objeto y llave Id.
    ''' </summary>
    Public Class SQLFunctions
        ''' <summary>
        ''' Regresa la clave mayor ya asignada en la tabla (DBNull cuando ningún renglón cumple), o Nothing cuando la consulta falla.
        ''' </summary>
        Public Shared Function GetLastAssignedKey(ByVal TableName As String, ByVal KeyField As String, ByVal Where As String, ByVal ConnectionString As String) As Object
            Try
                Return SqlHelper.ExecuteScalar(String.Format("select max({0}) from {1} where {2}", KeyField, TableName, Where), ConnectionString)
            Catch ex As Exception
                Console.WriteLine("SQLFunctions.GetLastAssignedKey: " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Búsqueda por ejemplo: cada columna cuyo valor en Filter difiere del de un objeto nuevo se compara por igualdad.
        ''' </summary>
        Friend Shared Function FindBy(Of T As New)(ByVal TableName As String, ByVal Filter As T, Optional ByVal Columns As String() = Nothing) As List(Of T)
            Try
                Columns = If(Columns, GetType(T).GetProperties.Select(Function(p) p.Name).ToArray)
                Dim Empty As New T, Where As New List(Of String), Parameters As New List(Of SqlParameter)
                For Each Column In Columns
                    Dim Value = CallByName(Filter, Column, CallType.Get)
                    If Value IsNot Nothing AndAlso Not Value.Equals(CallByName(Empty, Column, CallType.Get)) Then
                        Where.Add(Column & " = @" & Column)
                        Parameters.Add(Parameter(Column, Value))
                    End If
                Next
                Dim Result As New List(Of T)
                For Each Row As DataRow In SqlHelper.ExecuteDatatable(String.Format("select * from {0}{1} order by Id", TableName, If(Where.Count = 0, "", " where " & String.Join(" and ", Where))), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, Parameters.ToArray).Rows
                    Dim Item As New T
                    For Each Column In Columns
                        If Not IsDBNull(Row(Column)) Then CallByName(Item, Column, CallType.Let, Row(Column))
                    Next
                    Result.Add(Item)
                Next
                Return Result
            Catch ex As Exception
                Throw New Exception(String.Format("SQLFunctions.FindBy [{0}]: {1}", TableName, ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Inserta el objeto con el siguiente Id cuando su Id es 0; si no, actualiza su renglón. Regresa el Id.
        ''' </summary>
        Friend Shared Function Save(ByVal TableName As String, ByVal Item As Object, Optional ByVal Columns As String() = Nothing) As Integer
            Try
                Columns = If(Columns, Item.GetType.GetProperties.Select(Function(p) p.Name).ToArray).Where(Function(c) c <> "Id").ToArray
                Dim Id As Integer = Item.Id
                Using Transaction As New CLS_SqlCommandWithTransaction(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Dim Parameters = Columns.Select(Function(c) Parameter(c, CallByName(Item, c, CallType.Get))).ToList
                    If Id = 0 Then
                        Transaction.ExecuteNonQuery(String.Format("insert into {0} (Id, {1}) select isnull(max(Id), 0) + 1, @{2} from {0}", TableName, String.Join(", ", Columns), String.Join(", @", Columns)), Parameters.ToArray)
                        Id = Transaction.ExecuteScalar("select max(Id) from " & TableName)
                    Else
                        Parameters.Add(Parameter("Id", Id))
                        Transaction.ExecuteNonQuery(String.Format("update {0} set {1} where Id = @Id", TableName, String.Join(", ", Columns.Select(Function(c) c & " = @" & c))), Parameters.ToArray)
                    End If
                    Transaction.Commit()
                End Using
                Return Id
            Catch ex As Exception
                Throw New Exception(String.Format("SQLFunctions.Save [{0}]: {1}", TableName, ex.Message))
            End Try
        End Function

        Private Shared Function Parameter(ByVal Name As String, ByVal Value As Object) As SqlParameter
            Return New SqlParameter("@" & Name, If(TypeOf Value Is [Enum], CInt(Value), If(Value, DBNull.Value)))
        End Function
    End Class
End Namespace
