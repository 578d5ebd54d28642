Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Catálogo de cuentas contables (book eCuentasContables): consulta de cuentas y alta automática de la cuenta de un documento bajo su cuenta mayor.
    ''' </summary>
    Public Class CLS_CuentaContableBAL
        Public Const BookName As String = "eCuentasContables"
        Public Property ConnectionString As String
        ''' <summary>
        ''' Cuentas ya dadas de alta; AltaCuenta_Automatica no repite una clave que esté aquí.
        ''' </summary>
        Public Property HelperDataTable As DataTable

        Public Sub New()
            If (Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing) Then Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' La cuenta viva con esa clave, o Nothing cuando no está en el catálogo.
        ''' </summary>
        Public Function GetCuentaInfo(ByVal CveCtaContable As String) As CLS_CuentaContableInfo
            Dim DATA = GetCuentasContablesExt("CveCtaContable", CveCtaContable)
            If CveCtaContable = "" OrElse DATA.Rows.Count = 0 Then Return Nothing
            Return New CLS_CuentaContableInfo With {.CveCtaContable = DATA.Rows(0)("CveCtaContable").ToString.Trim, .Categoria = DATA.Rows(0)("Categoria").ToString.Trim}
        End Function

        ''' <summary>
        ''' Las cuentas vivas cuyo campo Campo vale Valor (todas cuando Valor es ""), por clave.
        ''' </summary>
        Public Function GetCuentasContablesExt(ByVal Campo As String, ByVal Valor As String) As DataTable
            Try
                Dim Sql = "select * from " & Functions.GetHeaderTableName(BookName, Me.ConnectionString) & " where num_doc > 0"
                If Valor <> "" Then Sql &= " and " & Campo & " = @Valor"
                Return SqlHelper.ExecuteDatatable(Sql & " order by CveCtaContable", Me.ConnectionString, New SqlParameter("@Valor", Valor))
            Catch ex As Exception
                Throw New Exception("CLS_CuentaContableBAL.GetCuentasContablesExt: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Da de alta bajo la cuenta mayor la cuenta Prefijo.Id (Id a 5 dígitos) del primer renglón del dataset, descrita con su campo Concepto
        ''' (Concepto2 cuando aquél está vacío). Regresa la clave nueva, o Nothing cuando ya está en HelperDataTable o el dataset no trae renglón.
        ''' </summary>
        Public Function AltaCuenta_Automatica(ByRef Dataset As CLS_BookDataset, ByVal CuentaMayor As CLS_CuentaContableInfo, ByVal Id As Integer, ByVal Concepto As String, ByVal Concepto2 As String, ByVal Temporal As String, ByVal Prefijo As String) As String
            Try
                Dim Clave = Prefijo & "." & Id.ToString("00000")
                If Dataset.Tables(0).Rows.Count = 0 OrElse HelperDataTable.Rows.Cast(Of DataRow).Any(Function(Row) Row("CveCtaContable").ToString.Trim = Clave) Then Return Nothing
                Dim Descripcion = Dataset.Tables(0).Rows(0)(Concepto).ToString.Trim
                If Descripcion = "" Then Descripcion = Dataset.Tables(0).Rows(0)(Concepto2).ToString.Trim
                Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues("CveCtaContable", Clave, FieldType.Clave),
                    New CLS_FieldValues("Descripcion", Descripcion, FieldType.Texto),
                    New CLS_FieldValues("CveCtaMayor", CuentaMayor.CveCtaContable, FieldType.Clave),
                    New CLS_FieldValues("Categoria", CuentaMayor.Categoria, FieldType.Texto),
                    New CLS_FieldValues("Temporal", Temporal, FieldType.Texto)}, Nothing, Me.ConnectionString)
                Return Clave
            Catch ex As Exception
                Throw New Exception("CLS_CuentaContableBAL.AltaCuenta_Automatica: " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
