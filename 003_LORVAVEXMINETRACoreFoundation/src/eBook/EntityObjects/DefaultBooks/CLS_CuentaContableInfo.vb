Namespace eBook.EntityObjects.DefaultBooks
    ''' <summary>
    ''' Una cuenta del catálogo de cuentas contables (book eCuentasContables).
    ''' </summary>
    Public Class CLS_CuentaContableInfo
        Public Property CveCtaContable As String
        Public Property Categoria As String
    End Class
End Namespace
