Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Namespace eBook.DataLayer
    ''' <summary>
    ''' Ayudas guardadas en dbTAB_EST.
    ''' </summary>
    Public Class CLS_HELP
        ''' <summary>
        ''' Ayudas que coinciden con el ejemplo.
        ''' </summary>
        Public Function FindBy(ByVal Help As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            Return SQLFunctions.FindBy("dbTAB_EST", Help)
        End Function

        ''' <summary>
        ''' Da de alta la ayuda y regresa su Id.
        ''' </summary>
        Public Function Insert(ByVal Help As CLS_TabEstInfo) As Integer
            Return SQLFunctions.Save("dbTAB_EST", Help)
        End Function
    End Class

    ''' <summary>
    ''' Enlace de los campos de un book con sus ayudas.
    ''' </summary>
    Public Class CLS_TAB_EST
        ''' <summary>
        ''' Id de la ayuda del campo de la plantilla del book que se enlaza por la columna BindingField; 0 si no hay.
        ''' </summary>
        Public Function GetBindingId(ByVal BookName As String, ByVal FieldName As String, ByVal BindingField As String) As Integer
            Dim Book = New BusinessLayer.CLS_Book().GetBook(BookName)
            If Book.TemplateId = 0 Then Return 0
            Dim Fields = BusinessLayer.CLS_Template_Fields.FindBy(New BusinessLayer.CLS_Template_Fields With {.TemplateId = Book.TemplateId, .FieldName = FieldName, .BindingField = BindingField})
            Return If(Fields.Count > 0, Fields(0).HelpId, 0)
        End Function
    End Class
End Namespace
