Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Acceso a datos de un book de empresas: cada propiedad de CLS_CompanyInfo es una columna de la tabla de encabezado del book, NUM_DOC es el Id y los renglones vivos tienen num_doc &gt; 0.
    ''' </summary>
    Public MustInherit Class CLS_CompanyDAO
        Private ReadOnly Book As String
        Public Property ConnectionString As String

        Protected Sub New(ByVal Book As String)
            Me.Book = Book
            If (Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing) AndAlso (Not String.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) Then
                Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

        Protected Function GetTableName(Optional ByVal Transaction As CLS_SqlCommandWithTransaction = Nothing) As String
            Dim MaesterTablename = If(Transaction Is Nothing, Functions.GetHeaderTableName(Book, Me.ConnectionString), (New CLS_MAESTRA).GetHeaderTableName(Book, Transaction))
            If String.IsNullOrEmpty(MaesterTablename) Then Throw New Exception(String.Format("No encontré la tabla de encabezado del book [{0}].", Book))
            Return MaesterTablename
        End Function

        ''' <summary>
        ''' Ejecuta Sql con {0} = la tabla de encabezado del book.
        ''' </summary>
        Protected Function GetDataTable(ByVal Sql As String, ByVal ParamArray Parameters As SqlParameter()) As DataTable
            Return SqlHelper.ExecuteDatatable(String.Format(Sql, GetTableName()), Me.ConnectionString, Parameters)
        End Function

        ''' <summary>
        ''' Los renglones que cumplen Where, ordenados por NombreComercial; en la transacción cuando no es Nothing.
        ''' </summary>
        Protected Function GetList(Of T As {CLS_CompanyInfo, New})(ByVal Where As String, ByVal Transaction As CLS_SqlCommandWithTransaction, ByVal ParamArray Parameters As SqlParameter()) As List(Of T)
            Dim eSql As String = String.Format("select * from {0} where {1} ORDER BY NombreComercial", GetTableName(Transaction), Where)
            Dim DATA = If(Transaction Is Nothing, SqlHelper.ExecuteDatatable(eSql, Me.ConnectionString, Parameters), Transaction.ExecuteDatable(eSql, Parameters))
            Dim Result As New List(Of T)
            For Each Row As DataRow In DATA.Rows
                Dim Item As New T
                For Each Field In GetType(T).GetProperties
                    Dim Value = Row.Item(If(Field.Name = "Id", "NUM_DOC", Field.Name))
                    If Not IsDBNull(Value) Then CallByName(Item, Field.Name, CallType.Let, Value)
                Next
                Result.Add(Item)
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Búsqueda por ejemplo: cada propiedad distinta de la de un objeto nuevo es un filtro de igualdad. Nothing cuando nada coincide.
        ''' </summary>
        Protected Function FindByExample(Of T As {CLS_CompanyInfo, New})(ByVal Info As T, ByVal Transaction As CLS_SqlCommandWithTransaction) As List(Of T)
            Dim Blank As New T
            Dim MyWhere As New System.Text.StringBuilder
            Dim Parameters As New List(Of SqlParameter)
            For Each Field In GetType(T).GetProperties
                If String.Compare(Field.GetValue(Info) & "", Field.GetValue(Blank) & "", True) <> 0 Then
                    MyWhere.AppendFormat("{0} = @p{1} and ", If(Field.Name = "Id", "num_doc", Field.Name), Parameters.Count)
                    Parameters.Add(New SqlParameter("@p" & Parameters.Count, Field.GetValue(Info)))
                End If
            Next
            'solo los que que NO estan borrados
            Dim Result = GetList(Of T)(MyWhere.Append("num_doc > 0").ToString, Transaction, Parameters.ToArray)
            Return If(Result.Count > 0, Result, Nothing)
        End Function

        ''' <summary>
        ''' Escribe un renglón nuevo con todos los campos y regresa su NUM_DOC.
        ''' </summary>
        Public Function Insert(ByVal Info As CLS_CompanyInfo) As Integer
            Return Functions.InsertinBook(Book, GetFieldValues(Info), Nothing, Me.ConnectionString)
        End Function

        Public Function Update(ByVal Info As CLS_CompanyInfo) As Integer
            Return Functions.UpdateinBook(Book, GetFieldValues(Info), Nothing, Info.Id, Me.ConnectionString)
        End Function

        Public Function UpdateObservacion(ByVal id As Integer, ByVal observ As String) As Integer
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET Observaciones = @observ WHERE num_doc = @id", GetTableName()), Me.ConnectionString, 30, New SqlParameter("@observ", observ), New SqlParameter("@id", id))
        End Function

        Private Shared Function GetFieldValues(ByVal Info As CLS_CompanyInfo) As List(Of CLS_FieldValues)
            Return GetType(CLS_CompanyInfo).GetProperties.Where(Function(Field) Field.Name <> "Id").Select(Function(Field) New CLS_FieldValues(Field.Name, Field.GetValue(Info), If(Field.PropertyType Is GetType(String), FieldType.Texto, If(Field.PropertyType Is GetType(Boolean), FieldType.SiNo, FieldType.Numero)))).ToList
        End Function
    End Class
End Namespace
