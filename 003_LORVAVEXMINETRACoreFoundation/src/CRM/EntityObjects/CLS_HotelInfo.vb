Namespace CRM.EntityObjects
    ''' <summary>
    ''' Hotel que replica sus compañías; ConnectionStatus dice en qué paso va.
    ''' </summary>
    Public Class CLS_HotelInfo
        Public Property ConnectionStatus As String
    End Class
End Namespace
