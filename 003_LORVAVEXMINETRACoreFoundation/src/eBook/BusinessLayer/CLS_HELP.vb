Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Ayudas: búsqueda por ejemplo y guardado (alta cuando Id = 0).
    ''' </summary>
    Public Class CLS_HELP
        Inherits DataLayer.CLS_HELP

        Public Function Save(ByVal Help As CLS_TabEstInfo) As Integer
            Return Insert(Help)
        End Function

        ''' <summary>
        ''' Id de la ayuda con esa descripción; si no existe la crea sobre la tabla de encabezado del book. 0 cuando el book no está registrado.
        ''' </summary>
        Friend Shared Function GetOrCreate(ByVal BookName As String, ByVal Description As String, ByVal Field1 As String, ByVal Header1 As String, Optional ByVal Field2 As String = Nothing, Optional ByVal Header2 As String = Nothing) As Integer
            Dim Book = New CLS_Book().GetBook(BookName)
            If Book.Id = 0 Then Return 0
            Dim HelpBAL As New CLS_HELP
            Dim Helps = HelpBAL.FindBy(New CLS_TabEstInfo With {.Description = Description})
            If Helps.Count > 0 Then Return Helps(0).Id
            Return HelpBAL.Save(New CLS_TabEstInfo With {.Description = Description, .Field1 = Field1, .Header1 = Header1, .Field2 = Field2, .Header2 = Header2,
                .TableName = Book.HeaderTableName, .Code = "AF4-" & Book.Id, .Status = 1})
        End Function
    End Class
End Namespace
