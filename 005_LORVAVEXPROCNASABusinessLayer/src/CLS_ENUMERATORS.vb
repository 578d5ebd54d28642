Public Class CLS_ENUMERATORS

    ''' <summary>
    ''' Medio de envío de correos; el nombre es el texto de dbCONFIG99.SendingMethod.
    ''' </summary>
    Public Enum eEmailSendingMethod
        SMTP
        SENDGRID
        GOOGLE
    End Enum

End Class
