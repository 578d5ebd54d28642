Imports LORVAVEX.PROCNASA.DataAccess
Namespace Global.LORVAVEX.MINETRA.BackEndCore
    ''' <summary>
    ''' Books del back end MINETRA destino, leídos y escritos en su base de datos (ConnectionString).
    ''' Los filtros y el orden son expresiones de DataTable.Select sobre los renglones del book.
    ''' </summary>
    Public Class CLS_BackEndMinetra
        Public Property ConnectionString As String

        ''' <summary>
        ''' Books del registro que cumplen el filtro (p. ej. "des_bloq like 'F_TAB_EST'"), con cve_bloq y des_bloq.
        ''' </summary>
        Public Function GetBooksAsync(ByVal Filter As String) As Task(Of DataRow())
            Return Task.Run(Function() SqlHelper.ExecuteDatatable("select cve_bloq, des_bloq from dbBLOQUES", ConnectionString).Select(Filter))
        End Function

        ''' <summary>
        ''' Renglones vivos del book que cumplen el filtro, en el orden pedido; Nothing cuando ninguno lo cumple.
        ''' </summary>
        Public Function GetBookRowsAsync(ByVal BookId As Integer, ByVal Filter As String, ByVal Order As String) As Task(Of DataRow())
            Return Task.Run(Function()
                                Dim Rows = SqlHelper.ExecuteDatatable("select * from " & Functions.GetHeaderTableName(GetBookName(BookId), ConnectionString) & " where NUM_DOC > 0", ConnectionString).Select(Filter, Order)
                                Return If(Rows.Length = 0, Nothing, Rows)
                            End Function)
        End Function

        ''' <summary>
        ''' Un campo para escribir: nombre, valor y tipo ("TEXTO", "CLAVE", "NUMERO", "SINO").
        ''' </summary>
        Public Function GetField_HasTable(ByVal FieldName As String, ByVal Value As Object, ByVal Type As String) As Hashtable
            Return New Hashtable From {{"FieldName", FieldName}, {"Value", Value}, {"Type", Type}}
        End Function

        ''' <summary>
        ''' Actualiza los campos del renglón NUM_DOC = Id; True cuando lo encontró.
        ''' </summary>
        Public Function UpdateRowAsync(ByVal BookId As Integer, ByVal Id As Integer, ByVal Fields As List(Of Hashtable), ByVal KeyFields As List(Of Hashtable)) As Task(Of Boolean)
            Return Task.Run(Function() Functions.UpdateinBook(GetBookName(BookId), GetFieldValues(Fields), Nothing, Id, ConnectionString) > 0)
        End Function

        ''' <summary>
        ''' Crea el renglón y devuelve su NUM_DOC; 0 cuando no pudo.
        ''' </summary>
        Public Function CreateRowAsync(ByVal BookId As Integer, ByVal Fields As List(Of Hashtable), ByVal KeyFields As List(Of Hashtable)) As Task(Of Integer)
            Return Task.Run(Function()
                                Try
                                    Return Functions.InsertinBook(GetBookName(BookId), GetFieldValues(Fields), Nothing, ConnectionString)
                                Catch ex As Exception
                                    Console.WriteLine("CLS_BackEndMinetra.CreateRowAsync: " & ex.Message)
                                    Return 0
                                End Try
                            End Function)
        End Function

        Private Function GetBookName(ByVal BookId As Integer) As String
            Return SqlHelper.ExecuteScalar("select des_bloq from dbBLOQUES where cve_bloq = @cve_bloq", ConnectionString, New SqlParameter("@cve_bloq", BookId))
        End Function

        Private Function GetFieldValues(ByVal Fields As List(Of Hashtable)) As List(Of CLS_FieldValues)
            Return Fields.Select(Function(F) New CLS_FieldValues(F("FieldName"), F("Value"), [Enum].Parse(GetType(FieldType), F("Type"), True))).ToList
        End Function
    End Class
End Namespace
