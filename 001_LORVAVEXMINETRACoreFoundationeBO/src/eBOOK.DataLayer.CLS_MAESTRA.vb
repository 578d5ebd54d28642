Imports LORVAVEX.PROCNASA.DataAccess

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

    ''' <summary>
    ''' Registro de books (dbBLOQUES): de un book a su tabla de encabezado.
    ''' </summary>
    Public Class CLS_MAESTRA
        ''' <summary>
        ''' When left as Nothing, the first GetHeaderTableName overload reads the registry through
        ''' the system connection string in GLOBAL.CONFIG, because Functions.GetHeaderTableName
        ''' falls back to it.
        ''' </summary>
        Public Property ConnectionString As String

        Public Function GetHeaderTableName(Book As String) As String
            Return Common.DataLayer.Functions.GetHeaderTableName(Book, Me.ConnectionString)
        End Function

        ''' <summary>
        ''' Reads the registry inside the caller's transaction, so it sees that transaction's
        ''' uncommitted changes. It returns the same trimmed name, or "" when no row matches.
        ''' </summary>
        Public Function GetHeaderTableName(Book As String, Transaction As CLS_SqlCommandWithTransaction) As String
            Dim DATA = Transaction.ExecuteDatable("SELECT tab_enc FROM dbBLOQUES WHERE des_bloq = @Book", New SqlParameter("@Book", Book))
            If DATA.Rows.Count = 0 Then Return ""
            Return DATA.Rows(0).Item("tab_enc").ToString.Trim
        End Function
    End Class

End Namespace
