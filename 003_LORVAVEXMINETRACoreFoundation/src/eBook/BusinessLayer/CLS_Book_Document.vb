Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Un documento de un book: SetNumDocto carga en dtEnc su renglón de encabezado (NUM_DOC).
    ''' </summary>
    Public Class CLS_Book_Document
        ''' <summary>
        ''' Its HeaderTableName, as CLS_Book.GetBook fills it, names the table that SetNumDocto
        ''' reads.
        ''' </summary>
        Private Book As CLS_BookInfo
        ''' <summary>
        ''' Nothing until SetNumDocto runs. Each call replaces it with the header rows whose NUM_DOC
        ''' matches, which may be none.
        ''' </summary>
        Public dtEnc As DataTable

        Public Sub New(ByVal Book As CLS_BookInfo)
            Me.Book = Book
        End Sub

        Public Sub SetNumDocto(ByVal NumDoc As Integer)
            Try
                ' The table name goes into the SQL text; only NUM_DOC travels as a parameter.
                dtEnc = SqlHelper.ExecuteDatatable("select * from " & Book.HeaderTableName & " where NUM_DOC = @NUM_DOC", LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, New SqlParameter("@NUM_DOC", NumDoc))
            Catch ex As Exception
                Throw New Exception("CLS_Book_Document.SetNumDocto: " & ex.Message)
            End Try
        End Sub
    End Class
End Namespace
