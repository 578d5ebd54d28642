Imports System.Net.Mail
Imports LORVAVEX.PROCNASA.EntityObjects

''' <summary>
''' Envía correos por SMTP (System.Net.Mail), por Outlook o con el programa de correo del equipo (mailto:).
''' </summary>
Public Class CLS_EmailSMTP_BAL

    ''' <summary>
    ''' Builds an iCalendar meeting request in memory and hands it to Send. Send attaches it as
    ''' invite.ics next to an HTML body that goes only to srTo, and the organizer and attendee lines
    ''' reuse the sender and receiver addresses.
    ''' </summary>
    Public Shared Sub SendNotificationEmail(SMTPServer As String, SMTPort As Integer, SMTP_Login As String, SMT_Pass As String, EnableSSL As Boolean, SrtFrom As String, srTo As String, displayNameFrom As String, srtSubjet As String, srtMessage As String, StartDate As Date, EndDate As Date, Location As String)
        Dim event_CL As New Text.StringBuilder
        event_CL.AppendLine("BEGIN:VCALENDAR")
        event_CL.AppendLine("VERSION:2.0")
        event_CL.AppendLine("METHOD:REQUEST")
        event_CL.AppendLine("BEGIN:VEVENT")
        ' A new GUID on every call makes calendar clients treat each request as a distinct event,
        ' never as an update of an earlier one.
        event_CL.AppendLine($"UID:{Guid.NewGuid()}")
        event_CL.AppendLine($"DTSTAMP:{Date.UtcNow:yyyyMMddTHHmmssZ}")
        ' ToUniversalTime treats Local and Unspecified dates as local time, and the literal Z
        ' marks UTC; for example, a 10:00 start on a machine at UTC−6 is written as T160000Z.
        event_CL.AppendLine($"DTSTART:{StartDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
        event_CL.AppendLine($"DTEND:{EndDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
        event_CL.AppendLine($"LOCATION:{CLS_Email.IcsText(Location)}")
        event_CL.AppendLine($"SUMMARY:{CLS_Email.IcsText(srtSubjet)}")
        event_CL.AppendLine($"ORGANIZER;CN=""{displayNameFrom}"":mailto:{SrtFrom}")
        event_CL.AppendLine($"ATTENDEE;RSVP=TRUE:mailto:{srTo}")
        event_CL.AppendLine("END:VEVENT")
        event_CL.AppendLine("END:VCALENDAR")

        Try
            ' High priority is off and HTML is on, with no file attachments or copies; the
            ' calendar string is the only extra part.
            Send(SMTPServer, SMTPort, SMTP_Login, SMT_Pass, EnableSSL, SrtFrom, displayNameFrom, {srTo}, srtSubjet, srtMessage, False, True, Nothing, Nothing, event_CL.ToString())
        Catch ex As Exception
            ' Only the inner exception's message text is kept, prefixed with this method's name so
            ' callers can see which entry point failed.
            Throw New Exception("CLS_EmailSMTP_BAL.SendNotificationEmail: " & ex.Message)
        End Try
    End Sub

    Public Shared Sub SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, Optional HighPriority As Boolean = False, Optional UseHTML As Boolean = False, Optional AttachFileList As List(Of String) = Nothing)
        ' Wraps the single address in an array and goes to the IEnumerable overload, so SSL stays
        ' off and no copy addresses are sent.
        SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, {strTo}, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
    End Sub

    ''' <summary>
    ''' Un solo correo a todos los destinatarios (y con copia a ToListCC).
    ''' </summary>
    Public Shared Sub SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As IEnumerable(Of String), strSubject As String, strMessage As String, Optional HighPriority As Boolean = False, Optional UseHTML As Boolean = False, Optional AttachFileList As IEnumerable(Of String) = Nothing, Optional EnableSSL As Boolean = False, Optional ToListCC As IEnumerable(Of String) = Nothing)
        Try
            Send(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, EnableSSL, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, ToListCC, Nothing)
        Catch ex As Exception
            Throw New Exception("CLS_EmailSMTP_BAL.SendEmailMessage: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Con SendMultipleEmails se manda un correo por destinatario.
    ''' </summary>
    Public Shared Sub SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean, SendMultipleEmails As Boolean)
        ' Without per-recipient sending, the whole array goes into one mail; the String() arrays
        ' bind to the IEnumerable(Of String) parameters of that overload.
        If Not SendMultipleEmails Then
            SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            Return
        End If
        ' Each receiver gets a separate mail with the same subject, body and attachments. If one
        ' send throws, the loop stops, and the earlier receivers have already been sent theirs.
        For Each strReceiver As String In strTo
            SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, {strReceiver}, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
        Next
    End Sub

    ''' <summary>
    ''' Un correo por cada destinatario de ReceiverList, con el servidor y el mensaje de EmailConfiguration.
    ''' </summary>
    Public Sub SendEmailMessage(EmailConfiguration As CLS_EmailSenderInfo)
        ' All addresses are checked before any mail goes out, so one bad receiver stops the whole
        ' batch instead of failing part-way.
        If Not IsValidForSend(EmailConfiguration) Then
            Throw New Exception("CLS_EmailSMTP_BAL.SendEmailMessage: No recibí los parámetros completos.")
        End If
        With EmailConfiguration
            For Each strReceiver As String In .ReceiverList
                ' High priority is always off here and no copies are sent; a Nothing
                ' AttachmentList stays Nothing through ?. and Send then treats it as no
                ' attachments.
                SendEmailMessage(.SmtpServer, .SmtpPort, .SmtpLogin, .SmtpPassword, .Sender, .DisplayName, {strReceiver}, .Subject, .Body, False, .UseHtml, .AttachmentList?.Cast(Of String)(), .EnableSSL)
            Next
        End With
    End Sub

    Private Shared Sub Send(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, EnableSSL As Boolean, strFrom As String, displayNameFrom As String, ToList As IEnumerable(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As IEnumerable(Of String), ToListCC As IEnumerable(Of String), Calendar As String)
        ' Disposing the MailMessage also disposes its attachments, which releases the files they
        ' opened.
        Using objMail As New MailMessage With {.From = New MailAddress(strFrom, displayNameFrom), .Subject = strSubject, .Body = strMessage, .IsBodyHtml = UseHTML, .Priority = If(HighPriority, MailPriority.High, MailPriority.Normal)}
            For Each strTo As String In ToList
                ' MailAddressCollection.Add parses each entry and throws FormatException for text
                ' without a valid address, before anything is sent; the public overloads add their
                ' own prefix to that message.
                objMail.To.Add(strTo)
            Next
            ' A Nothing copy list or attachment list becomes an empty array, so callers may omit
            ' either one.
            For Each strCC As String In If(ToListCC, New String() {})
                objMail.CC.Add(strCC)
            Next
            For Each strFile As String In If(AttachFileList, New String() {})
                ' Each Attachment opens its file when it is constructed, so a missing path throws
                ' here, before the SMTP connection is made.
                objMail.Attachments.Add(New Attachment(strFile))
            Next
            If Calendar IsNot Nothing Then
                ' The calendar text becomes an in-memory text/calendar part named invite.ics with
                ' UTF-8 encoding; only SendNotificationEmail passes a value that is not Nothing.
                objMail.Attachments.Add(Attachment.CreateAttachmentFromString(Calendar, "invite.ics", New Text.UTF8Encoding(), "text/calendar"))
            End If

            Using objSmtp As New SmtpClient(SMTPServer, SMTPPort) With {.EnableSsl = EnableSSL}
                ' A blank or whitespace login leaves Credentials unset, so the client connects
                ' without authenticating and the password is ignored.
                If Not String.IsNullOrWhiteSpace(SMTP_Login) Then objSmtp.Credentials = New Net.NetworkCredential(SMTP_Login, SMTP_Pass)
                objSmtp.Send(objMail)
            End Using
        End Using
    End Sub

    Public Shared Sub SendEmailByOutlook(sSubject As String, sBody As String, sTo As List(Of String), sCC As List(Of String), AttachFileList As List(Of String))
        Try
            ' Late-bound COM automation: members are resolved at run time, so a wrong member name
            ' fails only when it executes and is reported through the catch below.
            Dim olApp As Object = CreateObject("Outlook.Application")
            Dim olMail As Object = olApp.CreateItem(0)
            olMail.To = String.Join(";", sTo)
            ' Addresses are joined with semicolons, the separator Outlook accepts in its To and CC
            ' fields; a Nothing CC list gives an empty CC.
            olMail.CC = String.Join(";", If(sCC, New List(Of String)))
            olMail.Subject = sSubject
            olMail.Body = sBody
            For Each strFile As String In If(AttachFileList, New List(Of String))
                olMail.Attachments.Add(strFile)
            Next
            olMail.Send()
        Catch ex As Exception
            Throw New Exception("CLS_EmailSMTP_BAL.SendEmailByOutlook: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hay servidor, el remitente es válido y hay al menos un destinatario, todos válidos.
    ''' </summary>
    Public Function IsValidForSend(EmailConfiguration As CLS_EmailSenderInfo) As Boolean
        ' AndAlso short-circuits, so a Nothing configuration or ReceiverList returns False instead
        ' of throwing; receivers are checked with the same exact-match rule as the sender.
        Return EmailConfiguration IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(EmailConfiguration.SmtpServer) AndAlso IsValidEmailAddress(EmailConfiguration.Sender) AndAlso
            EmailConfiguration.ReceiverList IsNot Nothing AndAlso EmailConfiguration.ReceiverList.Count > 0 AndAlso EmailConfiguration.ReceiverList.Cast(Of String)().All(AddressOf IsValidEmailAddress)
    End Function

    Public Shared Function IsValidEmailAddress(EmailAddress As String) As Boolean
        Try
            ' Parsing alone accepts a display-name form such as Name <user@host>, but its Address
            ' is only the inner part, so it differs from the input and gives False; input that
            ' fails to parse, or Nothing, throws and also gives False.
            Return New MailAddress(EmailAddress).Address = EmailAddress
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Abre el programa de correo del equipo con un enlace mailto:; False cuando no se pudo abrir.
    ''' </summary>
    Public Shared Function PerformMailTo(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
        Try
            ' Subject and body are percent-encoded so that spaces, & and ? cannot break the query
            ' string: 'a & b' becomes a%20%26%20b. The address is inserted without encoding, and
            ' any failure to start the handler returns False.
            Process.Start($"mailto:{EmailAddress}?subject={Uri.EscapeDataString(Subject)}&body={Uri.EscapeDataString(Body)}")
            Return True
        Catch
            Return False
        End Try
    End Function

End Class
