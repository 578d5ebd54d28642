Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.PROCNASA.DataAccess

Namespace eBOOK.DataLayer.DefaultBooks
    ''' <summary>
    ''' Acceso a datos del book "eSupplier". Con Transaction asignada, FindBy corre en esa transacción.
    ''' </summary>
    Public Class CLS_SupplierDAO
        Inherits CLS_CompanyDAO
        ''' <summary>
        ''' Passed to the base constructor, so every table lookup in CLS_CompanyDAO resolves the
        ''' header table registered for this book name.
        ''' </summary>
        Public Const BookName As String = "eSupplier"
        ''' <summary>
        ''' Only FindBy reads this property; GetEntityObject, GetEntityObjectByRfc and
        ''' GetEntityObjects always pass Nothing and run on ConnectionString outside any
        ''' transaction.
        ''' </summary>
        Public Property Transaction As CLS_SqlCommandWithTransaction

        Public Sub New()
            MyBase.New(BookName)
        End Sub

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_SupplierInfo
            ' No num_doc > 0 condition here, so a negative Id can return a deleted row;
            ' FirstOrDefault gives Nothing when no row matches.
            Return GetList(Of CLS_SupplierInfo)("num_doc = @Id", Nothing, New SqlParameter("@Id", Id)).FirstOrDefault
        End Function

        Public Function GetEntityObjectByRfc(ByVal Rfc As String) As CLS_SupplierInfo
            ' Deleted rows are excluded; if several live rows share the RFC, the first by
            ' NombreComercial is returned.
            Return GetList(Of CLS_SupplierInfo)("RFC = @RFC and num_doc > 0", Nothing, New SqlParameter("@RFC", Rfc)).FirstOrDefault
        End Function

        Public Function GetEntityObjects() As List(Of CLS_SupplierInfo)
            ' Every live supplier, in GetList's NombreComercial order.
            Return GetList(Of CLS_SupplierInfo)("num_doc > 0", Nothing)
        End Function

        Public Function FindBy(ByVal Supplier As CLS_SupplierInfo) As List(Of CLS_SupplierInfo)
            Return FindByExample(Supplier, Me.Transaction)
        End Function
    End Class
End Namespace
