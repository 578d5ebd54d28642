Public Class CLS_ServerZeroClient
    ''' <summary>
    ''' Respuesta estándar de un servicio o complemento: OK y, si falla, su descripción.
    ''' </summary>
    Public Class Response
        Public Property OK As Boolean
        Public Property Description As String
    End Class
End Class
