Namespace CHK_NET.EntityObjects
    ''' <summary>
    ''' Proyecto de Guardata: servidor, usuario, contraseña y base de datos del eBook y de la base de contraseñas.
    ''' </summary>
    Public Class CLS_ProjectInfo
        Public Property EbookServer As String
        Public Property EbookUser As String
        Public Property EbookPassword As String
        Public Property EbookDatabase As String
        Public Property PasswordServer As String
        Public Property PasswordUser As String
        Public Property PasswordPassword As String
        Public Property PasswordDatabase As String
    End Class
End Namespace
