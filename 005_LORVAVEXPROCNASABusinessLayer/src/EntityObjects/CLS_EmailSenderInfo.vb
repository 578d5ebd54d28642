Imports System.Collections.Specialized

Namespace Global.LORVAVEX.PROCNASA.EntityObjects

    ''' <summary>
    ''' Servidor SMTP, remitente, mensaje, adjuntos y destinatarios de un envío; se manda un correo por destinatario.
    ''' </summary>
    Public Class CLS_EmailSenderInfo
        Public Property SmtpServer As String
        Public Property SmtpPort As Integer
        Public Property SmtpLogin As String
        Public Property SmtpPassword As String
        Public Property EnableSSL As Boolean
        Public Property Sender As String
        Public Property DisplayName As String
        Public Property Subject As String
        Public Property Body As String
        Public Property UseHtml As Boolean
        Public Property AttachmentList As StringCollection
        Public Property ReceiverList As StringCollection
    End Class

End Namespace
