Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Los renglones de encabezado de un book que cumplen el filtro, en la primera tabla del DataSet.
    ''' </summary>
    Public Class CLS_BookDataset
        Inherits DataSet

        Public Sub New(ByVal Book As String, ByVal Filter As String)
            Try
                Tables.Add(SqlHelper.ExecuteDatatable(String.Format("select * from {0} where {1}", Functions.GetHeaderTableName(Book), Filter), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString))
            Catch ex As Exception
                Throw New Exception("CLS_BookDataset: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
