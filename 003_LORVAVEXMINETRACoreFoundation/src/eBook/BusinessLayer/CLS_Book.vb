Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Registro de books (dbBLOQUES): cve_bloq es el Id, des_bloq el nombre, tab_enc la tabla de encabezado y cve_plantilla la plantilla.
    ''' </summary>
    Public Class CLS_Book
        Public Property ConnectionString As String

        Public Sub New()
            If (Not LORVAVEX.PROCNASA.GLOBAL.CONFIG Is Nothing) Then Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End Sub

        ''' <summary>
        ''' Regresa la configuración del book por su nombre, o una vacía (Id 0, TemplateId 0) cuando no está registrado.
        ''' </summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            Try
                Dim DATA = SqlHelper.ExecuteDatatable("select * from dbBLOQUES where des_bloq = @des_bloq", Me.ConnectionString, New SqlParameter("@des_bloq", BookName))
                If DATA.Rows.Count = 0 Then Return New CLS_BookInfo
                Dim Row = DATA.Rows(0)
                Return New CLS_BookInfo With {.Id = Row("cve_bloq"), .Name = Row("des_bloq").ToString.Trim, .HeaderTableName = Row("tab_enc").ToString.Trim,
                    .ActualFolio = Row("folio"), .TemplateId = If(IsDBNull(Row("cve_plantilla")), 0, Row("cve_plantilla"))}
            Catch ex As Exception
                Throw New Exception("CLS_Book.GetBook: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Regresa el Id del book, o 0 cuando no está registrado.
        ''' </summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Return GetBook(BookName).Id
        End Function

        ''' <summary>
        ''' Guarda el nombre, la tabla de encabezado y la plantilla del book registrado.
        ''' </summary>
        Public Function Save(ByVal Book As CLS_BookInfo) As Integer
            Try
                SqlHelper.ExecuteNonQuery("update dbBLOQUES set des_bloq = @des_bloq, tab_enc = @tab_enc, cve_plantilla = @cve_plantilla where cve_bloq = @cve_bloq", Me.ConnectionString, 30,
                    New SqlParameter("@des_bloq", Book.Name), New SqlParameter("@tab_enc", Book.HeaderTableName), New SqlParameter("@cve_plantilla", Book.TemplateId), New SqlParameter("@cve_bloq", Book.Id))
                Return Book.Id
            Catch ex As Exception
                Throw New Exception("CLS_Book.Save: " & ex.Message)
            End Try
        End Function
    End Class
End Namespace
