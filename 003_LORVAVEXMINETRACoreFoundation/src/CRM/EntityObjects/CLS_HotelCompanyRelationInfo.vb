Namespace CRM.EntityObjects
    ''' <summary>
    ''' Relación de un hotel (IdHotel) con una compañía (IdCompany); Id 0 es una relación nueva.
    ''' </summary>
    Public Class CLS_HotelCompanyRelationInfo
        Public Property Id As Integer
        Public Property IdHotel As Integer
        Public Property IdCompany As Integer
    End Class
End Namespace
