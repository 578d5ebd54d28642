Imports LORVAVEX.PROCNASA.DataAccess

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

    ''' <summary>
    ''' Tipo de un campo que se escribe en un book; decide el tipo del parámetro SQL.
    ''' </summary>
    Public Enum FieldType
        Texto
        Clave
        Numero
        SiNo
    End Enum

    ''' <summary>
    ''' Un campo de un book con el valor que se va a escribir.
    ''' </summary>
    Public Class CLS_FieldValues
        Public Property FieldName As String
        Public Property Value As Object
        Public Property Type As FieldType

        Public Sub New(FieldName As String, Value As Object, Type As FieldType)
            Me.FieldName = FieldName
            Me.Value = Value
            Me.Type = Type
        End Sub
    End Class

    ''' <summary>
    ''' Lectura del registro de books (dbBLOQUES) y escritura de renglones en la tabla de encabezado de un book.
    ''' </summary>
    Public Class Functions

        ''' <summary>
        ''' Tabla de encabezado del book; "" cuando el registro no lo tiene.
        ''' </summary>
        Public Shared Function GetHeaderTableName(Book As String, Optional ConnectionString As String = Nothing) As String
            If ConnectionString Is Nothing Then ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim DATA = SqlHelper.ExecuteDatatable("SELECT tab_enc FROM dbBLOQUES WHERE des_bloq = @Book", ConnectionString, New SqlParameter("@Book", Book))
            If DATA.Rows.Count = 0 Then Return ""
            Return DATA.Rows(0).Item("tab_enc").ToString.Trim
        End Function

        ''' <summary>
        ''' Inserta un renglón con el siguiente NUM_DOC del book (folio del registro, nunca menor al mayor NUM_DOC + 1) y lo devuelve.
        ''' </summary>
        Public Shared Function InsertinBook(Book As String, Fields As List(Of CLS_FieldValues), Details As Object, ConnectionString As String) As Integer
            Dim TableName = GetTableName(Book, ConnectionString)
            Using Transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
                Dim Max = Transaction.ExecuteScalar("SELECT ISNULL(MAX(NUM_DOC), 0) FROM " & TableName)
                Transaction.ExecuteNonQuery("UPDATE dbBLOQUES SET folio = CASE WHEN folio < @Max THEN @Max ELSE folio END + 1 WHERE des_bloq = @Book", New SqlParameter("@Max", CInt(Max)), New SqlParameter("@Book", Book))
                Dim Result As Integer = Transaction.ExecuteScalar("SELECT folio FROM dbBLOQUES WHERE des_bloq = @Book", New SqlParameter("@Book", Book))
                Dim Names = String.Join(", ", Fields.Select(Function(F) F.FieldName))
                Dim Values = String.Join(", ", Fields.Select(Function(F, I) "@p" & I))
                Dim Parameters = GetParameters(Fields)
                Parameters.Add(New SqlParameter("@NUM_DOC", Result))
                Transaction.ExecuteNonQuery(String.Format("INSERT INTO {0} (NUM_DOC, {1}) VALUES (@NUM_DOC, {2})", TableName, Names, Values), Parameters.ToArray)
                Transaction.Commit()
                Return Result
            End Using
        End Function

        ''' <summary>
        ''' Actualiza los campos del renglón NUM_DOC = Id; devuelve los renglones afectados.
        ''' </summary>
        Public Shared Function UpdateinBook(Book As String, Fields As List(Of CLS_FieldValues), Details As Object, Id As Integer, ConnectionString As String) As Integer
            Dim TableName = GetTableName(Book, ConnectionString)
            Dim Sets = String.Join(", ", Fields.Select(Function(F, I) F.FieldName & " = @p" & I))
            Dim Parameters = GetParameters(Fields)
            Parameters.Add(New SqlParameter("@Id", Id))
            Return SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET {1} WHERE NUM_DOC = @Id", TableName, Sets), ConnectionString, 30, Parameters.ToArray)
        End Function

        Private Shared Function GetTableName(Book As String, ConnectionString As String) As String
            Dim TableName = GetHeaderTableName(Book, ConnectionString)
            If String.IsNullOrEmpty(TableName) Then Throw New Exception(String.Format("No encontré la tabla de encabezado del book [{0}].", Book))
            Return TableName
        End Function

        Private Shared Function GetParameters(Fields As List(Of CLS_FieldValues)) As List(Of SqlParameter)
            Dim Types = {SqlDbType.NVarChar, SqlDbType.NVarChar, SqlDbType.Decimal, SqlDbType.Bit}
            Return Fields.Select(Function(F, I) New SqlParameter("@p" & I, Types(F.Type)) With {.Value = If(F.Value, DBNull.Value)}).ToList
        End Function

    End Class

End Namespace
