Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Namespace eBook.BusinessLayer
    ''' <summary>
    ''' Definición de un book para darlo de alta: su configuración, su descripción y su plantilla.
    ''' </summary>
    Public Class CLS_BookStructure
        Public ReadOnly Property AssemblyName As String
        Public ReadOnly Property BookInfo As CLS_BookInfo
        Public ReadOnly Property Description As String
        Public ReadOnly Property Template As CLS_Template

        Public Sub New(ByVal AssemblyName As String, ByVal BookInfo As CLS_BookInfo, ByVal Description As String, ByVal Template As CLS_Template)
            Me.AssemblyName = AssemblyName
            Me.BookInfo = BookInfo
            Me.Description = Description
            Me.Template = Template
        End Sub
    End Class
End Namespace
