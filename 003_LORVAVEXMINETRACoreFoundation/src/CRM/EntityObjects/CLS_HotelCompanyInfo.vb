Namespace CRM.EntityObjects
    ''' <summary>
    ''' Compañía de un hotel con los datos que se replican a los books F_TAB_EST y F_TABCIA73 del back end.
    ''' </summary>
    Public Class CLS_HotelCompanyInfo
        ''' <summary>
        ''' Each String property is Nothing until set. When written through Functions.InsertinBook
        ''' or UpdateinBook, a Nothing value is sent as DBNull.
        ''' </summary>
        Public Property CveCia As String
        Public Property NomCia As String
        Public Property TypTab As String
        ''' <summary>
        ''' The only Integer property. It defaults to 0 rather than Nothing, so an unset value can't
        ''' be told apart from a written 0.
        ''' </summary>
        Public Property OriEmp As Integer
        Public Property Otro19 As String
        Public Property Otro20 As String
        Public Property Ciudad As String
        Public Property CodPos As String
        Public Property Coloni As String
        Public Property Direcc As String
        Public Property Email As String
        Public Property Estado As String
        Public Property Fax As String
        Public Property Pais As String
        Public Property RazonS As String
        Public Property RFC As String
        Public Property Telefo As String
        Public Property FolCed As String
        ''' <summary>
        ''' Conta, PuesC, Email, ExtC and TelC each come in indexes 1 to 3. These five groups run in
        ''' parallel by index, so a change to one index should be made in all five.
        ''' </summary>
        Public Property Conta1 As String
        Public Property Conta2 As String
        Public Property Conta3 As String
        Public Property PuesC1 As String
        Public Property PuesC2 As String
        Public Property PuesC3 As String
        Public Property Email1 As String
        Public Property Email2 As String
        Public Property Email3 As String
        Public Property ExtC1 As String
        Public Property ExtC2 As String
        Public Property ExtC3 As String
        Public Property TelC1 As String
        Public Property TelC2 As String
        Public Property TelC3 As String
        Public Property CvSeme As String
    End Class
End Namespace
