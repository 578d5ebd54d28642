' Routes outgoing mail to one of three back ends, SendGrid, a Google mail client or plain SMTP,
' chosen again on every send by GetEmailSendingMethod, which reads the setting from the
' configuration database and falls back to SMTP. The SendEmailMessage overloads differ only in the
' shapes of recipients, attachments, priority, SSL and CC they accept. On the SendGrid and Google
' routes they check the sender, build a client from stored credentials with GetSendGridObject or
' GetGoogleObject, and pass the arguments on; the SMTP route hands everything to CLS_EmailSMTP_BAL
' unchanged. SendNotificationEmail also writes a calendar invitation into a temporary folder,
' attaches it, and removes the folder afterwards, while SendEmailBySendGrid packs its arguments
' into a CLS_EmailSenderInfo and goes through the instance SendEmailMessage, so it follows
' whatever method is configured.
Imports LORVAVEX.PROCNASA.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' Mostly shared entry points. Only SendEmailMessage(CLS_EmailSenderInfo) and IsValidForSend need
''' an instance, and the class keeps no per-instance state, so a fresh New CLS_Email is enough to
''' call them.
''' </summary>
Public Class CLS_Email

    ''' <summary>
    ''' Shared, writable defaults for an SMTP server and port; nothing in this class reads them, so
    ''' they matter only to callers that pass them in explicitly.
    ''' </summary>
    Public Shared LorvavexSmtpServer As String = "smtp.gmail.com"
    Public Shared LorvavexSmtpPort As Integer = 587
    ''' <summary>
    ''' Decrypted once, when the class is first initialised; if CLS_Encryption.AES256_Decrypt throws
    ''' here, the type initializer fails and every later use of CLS_Email raises
    ''' TypeInitializationException, not just access to this field.
    ''' </summary>
    Public Shared LorvavexSmtpLogin As String = CLS_Encryption.AES256_Decrypt("sUC+O/sVDuezwRIObXgJhQ==")
    ''' <summary>
    ''' Same one-time decryption as the login above, with the same effect on the whole class if it
    ''' fails.
    ''' </summary>
    Public Shared LorvavexSmtpPass As String = CLS_Encryption.AES256_Decrypt("ty+op7DdkAVlZ5VVwtfTGQ==")


    ''' <summary>
    ''' Valor TEXT del archivo de calendario: barra invertida, punto y coma, coma y saltos de línea escapados.
    ''' </summary>
    Friend Shared Function IcsText(Value As String) As String
        ' Backslash is escaped first so the backslashes added for the other characters are not
        ' doubled again, and CRLF is replaced before lone CR or LF so one Windows line break
        ' becomes a single \n. Example: "a;b,c" becomes a\;b\,c, and "x" CRLF "y" becomes x\ny
        ' with a literal backslash-n. Nothing gives "".
        Return If(Value, "").Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n")
    End Function

    'OJO desde importaciones de contratos ya no se usa este metodo, por El de SMTP del banco
    Public Shared Function SendNotificationEmail(SMTPServer As String, SMTPort As Integer, SMTP_Login As String, SMT_Pass As String, EnableSSL As Boolean, SrtFrom As String, srTo As String, displayNameFrom As String, srtSubjet As String, srtMessage As String, StartDate As Date, EndDate As Date, Location As String) As Integer
        ' Never assigned in this method, so callers receive 0; failures reach them only as
        ' exceptions.
        Dim result As Integer

        ' Read from the database on every call, so a change to the configured method takes effect
        ' on the next send without a restart.
        Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

        ' Only the three listed values are handled. A parsed value outside them, for example a
        ' numeric setting that maps to no member, matches no Case, so nothing is sent and the
        ' method still returns 0.
        Select Case strMetodoEnvio
            Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                ' The sender is required because it becomes both the ORGANIZER and an ATTENDEE of
                ' the invite built below.
                If String.IsNullOrWhiteSpace(SrtFrom) Then
                    Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                End If

                'Enviar correo via SendGrid

                Dim event_CL As New Text.StringBuilder

                ' The lines follow the iCalendar layout: a VCALENDAR wrapping one VEVENT with a
                ' nested VALARM, each opened with BEGIN and closed with END in reverse order.
                ' METHOD:REQUEST marks the file as a meeting invitation that the recipient's
                ' calendar can accept or decline.
                event_CL.AppendLine("BEGIN:VCALENDAR")
                event_CL.AppendLine("PRODID:-//SampleVendor")
                event_CL.AppendLine("VERSION:2.0")
                event_CL.AppendLine("METHOD:REQUEST")
                event_CL.AppendLine("BEGIN:VEVENT")

                ' ToUniversalTime converts the local value (a Date of unspecified kind is treated
                ' as local), and in the custom format the letters T and Z are copied literally,
                ' giving the UTC form of digits, T, digits, Z that iCalendar expects.
                event_CL.AppendLine($"DTSTART:{StartDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
                ' DTSTAMP records when this invite was generated, taken from the current UTC clock
                ' rather than the event dates.
                event_CL.AppendLine($"DTSTAMP:{Date.UtcNow:yyyyMMddTHHmmssZ}")
                event_CL.AppendLine($"DTEND:{EndDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
                event_CL.AppendLine($"LOCATION: {IcsText(Location)}")
                ' A new GUID on every call makes each invite a separate event for calendar
                ' clients; sending the same meeting twice produces two events, not an update.
                event_CL.AppendLine($"UID:{Guid.NewGuid()}")
                ' The description and summary pass through IcsText so commas, semicolons and line
                ' breaks in the message cannot break the property line.
                event_CL.AppendLine($"DESCRIPTION:{IcsText(srtMessage)}")
                ' The same escaped message is offered again as an HTML alternative description for
                ' clients that read this property.
                event_CL.AppendLine($"X-ALT-DESC;FMTTYPE=text/html:{IcsText(srtMessage)}")
                event_CL.AppendLine($"SUMMARY:{IcsText(srtSubjet)}")
                event_CL.AppendLine($"ORGANIZER:MAILTO:{SrtFrom}")
                ' Two attendees are listed: the recipient, asked to reply, and the sender under
                ' displayNameFrom, so the organizer also appears on the guest list.
                event_CL.AppendLine($"ATTENDEE;RSVP=TRUE:mailto:{srTo}")
                event_CL.AppendLine($"ATTENDEE;CN=""{displayNameFrom}"";RSVP=TRUE:mailto:{SrtFrom}")

                event_CL.AppendLine("BEGIN:VALARM")
                ' The alarm fires 15 minutes before DTSTART and only displays the text Reminder.
                event_CL.AppendLine("TRIGGER:-PT15M")
                event_CL.AppendLine("ACTION:DISPLAY")
                event_CL.AppendLine("DESCRIPTION:Reminder")
                event_CL.AppendLine("END:VALARM")
                event_CL.AppendLine("END:VEVENT")
                event_CL.AppendLine("END:VCALENDAR")

                'Localizacion del archivo
                Dim ARCHIVO_RAIZ_CALENDARIO As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly().Location), "ArchivoCalendar")
                ' A fresh GUID path does not exist yet, so the Exists check below is normally
                ' false and the folder, along with any missing ArchivoCalendar root, is created.
                Dim ARCHIVO_ICS_ESPECIFICO As String = IO.Path.Combine(ARCHIVO_RAIZ_CALENDARIO, Guid.NewGuid().ToString())
                'Direccion del archivo
                If Not IO.Directory.Exists(ARCHIVO_ICS_ESPECIFICO) Then
                    IO.Directory.CreateDirectory(ARCHIVO_ICS_ESPECIFICO)
                End If
                'Escritura del archivo
                Dim RUTA_ICS_ESPECIFICO As String = IO.Path.Combine(ARCHIVO_ICS_ESPECIFICO, "invite.ics")
                ' The file is written before the Try, so if writing fails the cleanup in Finally
                ' does not run and the just-created folder is left for the age-based sweep of a
                ' later call.
                IO.File.WriteAllText(RUTA_ICS_ESPECIFICO, event_CL.ToString())

                Try
                    Dim attachmentList As New List(Of String)
                    ' The path was just built, so the attachment list holds exactly the one invite
                    ' file.
                    If Not String.IsNullOrWhiteSpace(RUTA_ICS_ESPECIFICO) Then attachmentList.Add(RUTA_ICS_ESPECIFICO)

                    ' Arguments are positional: EnableSSL sits in the sixth slot and a fixed True
                    ' in the seventh, followed by the attachment list.
                    GetSendGridObject().SendMail(SrtFrom, displayNameFrom, srTo, srtSubjet, srtMessage, EnableSSL, True, attachmentList)

                Finally
                    ' Runs whether the send succeeded or threw, so temporary invite folders do not
                    ' pile up even when sending fails; an exception raised by the send still
                    ' propagates after this block.
                    Dim DIRECTORIO_RAIZ As IO.DirectoryInfo = New IO.DirectoryInfo(ARCHIVO_RAIZ_CALENDARIO)
                    ' The root exists at this point because the per-call subfolder was created
                    ' inside it, so GetDirectories finds at least this call's own folder.
                    Dim DIRECTORIOS_HIJOS As IO.DirectoryInfo() = DIRECTORIO_RAIZ.GetDirectories()
                    'Padre Recuperando Directorios 
                    If DIRECTORIOS_HIJOS IsNot Nothing AndAlso DIRECTORIOS_HIJOS.Count > 0 Then
                        'Hijo revision para eliminar del disco duro
                        For Each DIR_TEMP As IO.DirectoryInfo In DIRECTORIOS_HIJOS
                            ' Sweeps folders left behind by earlier calls. TimeSpan.Days counts
                            ' whole days only: a folder created 25 hours ago gives 1 and is
                            ' deleted, one created 23 hours ago gives 0 and is kept.
                            If Date.Now.Subtract(DIR_TEMP.CreationTime).Days >= 1 Then
                                Try
                                    ' Errors are swallowed so a folder locked by another send is
                                    ' simply retried by a later sweep instead of replacing the
                                    ' send's outcome with a cleanup exception.
                                    DIR_TEMP.Delete(True)
                                Catch

                                End Try
                            End If
                        Next
                    End If

                    'Elimina el directorio ICS luego de ser enviado
                    If Not String.IsNullOrWhiteSpace(ARCHIVO_ICS_ESPECIFICO) AndAlso IO.Directory.Exists(ARCHIVO_ICS_ESPECIFICO) Then
                        Try
                            IO.Directory.Delete(ARCHIVO_ICS_ESPECIFICO, True)
                        Catch

                        End Try
                    End If
                End Try
            ' Identical to the SendGrid branch in invite content, temporary folder handling and
            ' cleanup; only the client that sends the message differs.
            Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                If String.IsNullOrWhiteSpace(SrtFrom) Then
                    Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                End If

                Dim event_CL As New Text.StringBuilder

                event_CL.AppendLine("BEGIN:VCALENDAR")
                event_CL.AppendLine("PRODID:-//SampleVendor")
                event_CL.AppendLine("VERSION:2.0")
                event_CL.AppendLine("METHOD:REQUEST")
                event_CL.AppendLine("BEGIN:VEVENT")

                event_CL.AppendLine($"DTSTART:{StartDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
                event_CL.AppendLine($"DTSTAMP:{Date.UtcNow:yyyyMMddTHHmmssZ}")
                event_CL.AppendLine($"DTEND:{EndDate.ToUniversalTime():yyyyMMddTHHmmssZ}")
                event_CL.AppendLine($"LOCATION: {IcsText(Location)}")
                event_CL.AppendLine($"UID:{Guid.NewGuid()}")
                event_CL.AppendLine($"DESCRIPTION:{IcsText(srtMessage)}")
                event_CL.AppendLine($"X-ALT-DESC;FMTTYPE=text/html:{IcsText(srtMessage)}")
                event_CL.AppendLine($"SUMMARY:{IcsText(srtSubjet)}")
                event_CL.AppendLine($"ORGANIZER:MAILTO:{SrtFrom}")
                event_CL.AppendLine($"ATTENDEE;RSVP=TRUE:mailto:{srTo}")
                event_CL.AppendLine($"ATTENDEE;CN=""{displayNameFrom}"";RSVP=TRUE:mailto:{SrtFrom}")

                event_CL.AppendLine("BEGIN:VALARM")
                event_CL.AppendLine("TRIGGER:-PT15M")
                event_CL.AppendLine("ACTION:DISPLAY")
                event_CL.AppendLine("DESCRIPTION:Reminder")
                event_CL.AppendLine("END:VALARM")
                event_CL.AppendLine("END:VEVENT")
                event_CL.AppendLine("END:VCALENDAR")

                'Localizacion del archivo
                Dim ARCHIVO_RAIZ_CALENDARIO As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetCallingAssembly().Location), "ArchivoCalendar")
                Dim ARCHIVO_ICS_ESPECIFICO As String = IO.Path.Combine(ARCHIVO_RAIZ_CALENDARIO, Guid.NewGuid().ToString())
                'Direccion del archivo
                If Not IO.Directory.Exists(ARCHIVO_ICS_ESPECIFICO) Then
                    IO.Directory.CreateDirectory(ARCHIVO_ICS_ESPECIFICO)
                End If
                'Escritura del archivo
                Dim RUTA_ICS_ESPECIFICO As String = IO.Path.Combine(ARCHIVO_ICS_ESPECIFICO, "invite.ics")
                IO.File.WriteAllText(RUTA_ICS_ESPECIFICO, event_CL.ToString())

                Try
                    Dim attachmentList As New List(Of String)
                    If Not String.IsNullOrWhiteSpace(RUTA_ICS_ESPECIFICO) Then attachmentList.Add(RUTA_ICS_ESPECIFICO)

                    ' Same positional arguments as the SendGrid call: EnableSSL in the sixth slot,
                    ' True in the seventh, then the invite attachment.
                    GetGoogleObject().SendMail(SrtFrom, displayNameFrom, srTo, srtSubjet, srtMessage, EnableSSL, True, attachmentList)
                Finally
                    'Recuperando Directorios
                    Dim DIRECTORIO_RAIZ As IO.DirectoryInfo = New IO.DirectoryInfo(ARCHIVO_RAIZ_CALENDARIO)
                    ' The same sweep as the SendGrid branch: subfolders at least one whole day old
                    ' are deleted, and failures are ignored.
                    Dim DIRECTORIOS_HIJOS As IO.DirectoryInfo() = DIRECTORIO_RAIZ.GetDirectories()
                    'Padre
                    If DIRECTORIOS_HIJOS IsNot Nothing AndAlso DIRECTORIOS_HIJOS.Count > 0 Then
                        'Hijo
                        For Each DIR_TEMP As IO.DirectoryInfo In DIRECTORIOS_HIJOS
                            If Date.Now.Subtract(DIR_TEMP.CreationTime).Days >= 1 Then
                                Try
                                    DIR_TEMP.Delete(True)
                                Catch

                                End Try
                            End If
                        Next
                    End If

                    'Elimina el directorio ICS luego de ser enviado
                    If Not String.IsNullOrWhiteSpace(ARCHIVO_ICS_ESPECIFICO) AndAlso IO.Directory.Exists(ARCHIVO_ICS_ESPECIFICO) Then
                        Try
                            ' Removes this call's own invite folder, ignoring any error just as
                            ' the SendGrid branch does.
                            IO.Directory.Delete(ARCHIVO_ICS_ESPECIFICO, True)
                        Catch

                        End Try
                    End If
                End Try
            ' No invite is built on this route; the SMTP class receives all thirteen arguments,
            ' including dates and location.
            Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                CLS_EmailSMTP_BAL.SendNotificationEmail(SMTPServer, SMTPort, SMTP_Login, SMT_Pass, EnableSSL, SrtFrom, srTo, displayNameFrom, srtSubjet, srtMessage, StartDate, EndDate, Location)
        End Select
        ' Always 0 here; see the declaration of result.
        Return result

    End Function


    ''' <summary>
    ''' Single recipient, plain call. Every SendEmailMessage overload below follows the same
    ''' pattern: read the method, require a non-blank sender on the SendGrid and Google routes, then
    ''' pass the arguments to the matching client or to CLS_EmailSMTP_BAL.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String) As Integer
        Dim result As Integer

        Try
            ' Inside the Try, although GetEmailSendingMethod catches its own errors and answers
            ' SMTP instead of throwing.
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    ' Only blank or Nothing is rejected; the address format is left to the client.
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    ' Only this route uses the SMTP server, port, login and password passed in.
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage)
            End Select

        Catch ex As Exception
            ' The catch only passes the exception on unchanged; no error is handled or logged in
            ' this method.
            Throw ex
        End Try

        ' Never assigned, so 0 on every successful path.
        Return result
    End Function

    ''' <summary>
    ''' Same flow as the single-recipient overload, with recipients given as a string array that is
    ''' passed through as is.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strsTo As String(), strSubject As String, strMessage As String) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same flow again, with recipients as a List(Of String).
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds the priority and HTML flags, which each back end receives in the same two positions
    ''' after the message.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Array recipients with priority and HTML flags; nothing is filtered or reshaped before the
    ''' hand-off.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strsTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strsTo, strSubject, strMessage, HighPriority, UseHTML)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' List recipients with priority and HTML flags, otherwise identical to the array version.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds attachment paths. This method does not check that they exist; that is left to the back
    ''' end.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String)) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' List recipients together with priority, HTML and attachments.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String)) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds EnableSSL, which reaches the SendGrid and SMTP calls only.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String), EnableSSL As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)

                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via Gmail
                    GetGoogleObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)

                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' With SendMultipleEmails set, the SendGrid and Google routes send one message per recipient,
    ''' each with a one-element To list, so no recipient sees the others; otherwise the whole array
    ''' goes out in a single message.
    ''' </summary>
    Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean, SendMultipleEmails As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    Dim objMail As CLS_EmailSendGrid_BAL = GetSendGridObject()
                    If SendMultipleEmails Then
                        'Se debe de enviar a cada email individualmente. Ya que Gmail, por ejemplo, no gestiona más de 100 emails por día.
                        For Each strDestinatario As String In strTo
                            ' Blank entries are skipped only in the per-recipient loop; in the
                            ' single-send path below the array is passed through unfiltered.
                            If Not String.IsNullOrWhiteSpace(strDestinatario) Then
                                Dim strListTo As String() = {strDestinatario}
                                ' A failure for one recipient throws out of the loop, so
                                ' recipients after it are not sent to, while those before it have
                                ' already received the message.
                                objMail.SendMail(strFrom, displayNameFrom, strListTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                            End If
                        Next
                    Else
                        objMail.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                    End If


                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    Dim objMail As CLS_EmailGoogle_BAL = GetGoogleObject()
                    If SendMultipleEmails Then
                        'Se debe de enviar a cada email individualmente. Ya que Gmail, por ejemplo, no gestiona más de 100 emails por día.
                        For Each strDestinatario As String In strTo
                            If Not String.IsNullOrWhiteSpace(strDestinatario) Then
                                Dim strListTo As String() = {strDestinatario}
                                ' Same per-recipient loop for the Google client, without the SSL
                                ' flag.
                                objMail.SendMail(strFrom, displayNameFrom, strListTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                            End If
                        Next
                    Else
                        objMail.SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                    End If

                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    ' The SMTP class receives the SendMultipleEmails flag and does its own
                    ' splitting.
                    CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, SendMultipleEmails)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Array recipients and attachments with SSL but without per-recipient splitting.
    ''' </summary>
    Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    Dim objMail As CLS_EmailSendGrid_BAL = GetSendGridObject()
                    ' The From address sent is the sender stored with the SendGrid configuration
                    ' (objMail.sender); strFrom is only checked for being non-blank.
                    objMail.SendMail(objMail.sender, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via gmail
                    'No hay funcionalidad para enviar a varios correos
                    GetGoogleObject().SendMail(displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Adds a CC list. SendGrid receives it after EnableSSL; the Google client receives it without
    ''' an SSL flag.
    ''' </summary>
    Public Shared Function SendEmailMessage(SMTPServer As String, SMTPPort As Integer, SMTP_Login As String, SMTP_Pass As String, strFrom As String, displayNameFrom As String, ToList As List(Of String), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As List(Of String), EnableSSL As Boolean, ToListCC As List(Of String)) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Enviar correo via SendGrid
                    GetSendGridObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, ToListCC)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, ToListCC)

                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SMTPServer, SMTPPort, SMTP_Login, SMTP_Pass, strFrom, displayNameFrom, ToList, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, ToListCC)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Array version of the CC overload, with the same argument order per back end.
    ''' </summary>
    Public Shared Function SendEmailMessage(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, strFrom As String, displayNameFrom As String, strTo As String(), strSubject As String, strMessage As String, HighPriority As Boolean, UseHTML As Boolean, AttachFileList As String(), EnableSSL As Boolean, strToCC As String()) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetSendGridObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, strToCC)
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    If String.IsNullOrWhiteSpace(strFrom) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    GetGoogleObject().SendMail(strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, strToCC)
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    CLS_EmailSMTP_BAL.SendEmailMessage(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, strFrom, displayNameFrom, strTo, strSubject, strMessage, HighPriority, UseHTML, AttachFileList, EnableSSL, strToCC)
            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Instance entry point driven by a CLS_EmailSenderInfo. On the SendGrid and Google routes it
    ''' keeps only attachments that exist on disk and sends one message per non-blank receiver,
    ''' always at high priority; the SMTP route receives the whole object.
    ''' </summary>
    Public Function SendEmailMessage(EmailConfiguration As CLS_EmailSenderInfo) As Integer
        Dim result As Integer

        Try
            Dim strMetodoEnvio As CLS_ENUMERATORS.eEmailSendingMethod = GetEmailSendingMethod()

            Select Case strMetodoEnvio
                Case CLS_ENUMERATORS.eEmailSendingMethod.SENDGRID
                    ' A Nothing configuration or a blank Sender is rejected before any client is
                    ' built.
                    If EmailConfiguration Is Nothing OrElse String.IsNullOrWhiteSpace(EmailConfiguration.Sender) Then
                        Throw New Exception("SendEmailMessage: No recibí los parámetros completos.")
                    End If

                    'Se verifica la lista de archivos adjuntos
                    Dim attachFileList As String() = New String() {}
                    If EmailConfiguration.AttachmentList IsNot Nothing AndAlso EmailConfiguration.AttachmentList.Count > 0 Then
                        For Each strAttachFileTemp As String In EmailConfiguration.AttachmentList
                            ' Blank paths and paths that do not exist at this moment are dropped
                            ' without an error.
                            If Not String.IsNullOrWhiteSpace(strAttachFileTemp) AndAlso System.IO.File.Exists(strAttachFileTemp) Then
                                ' ReDim Preserve grows the array by one slot per kept file.
                                ' Example: entries a.pdf (exists), an empty string and b.pdf
                                ' (missing) leave attachFileList as {a.pdf}.
                                ReDim Preserve attachFileList(attachFileList.Length)
                                attachFileList(attachFileList.Length - 1) = strAttachFileTemp
                            End If
                        Next
                    End If

                    'Hay que enviar a un solo email.
                    'Esto ya que no muchos servidores SMTP no aceptan el CC y BCC
                    Dim objMailEnvio As CLS_EmailSendGrid_BAL = GetSendGridObject()
                    ' Each receiver gets its own message with a one-element To list, the approach
                    ' the comments above give for servers that do not accept CC and BCC.
                    For Each strTo As String In EmailConfiguration.ReceiverList
                        If Not String.IsNullOrWhiteSpace(strTo) Then
                            Dim strListTo As String() = {strTo}
                            ' The True in the priority slot marks every message from this method
                            ' as high priority, whatever the configuration holds.
                            objMailEnvio.SendMail(EmailConfiguration.Sender,
                                                  EmailConfiguration.DisplayName,
                                                  strListTo,
                                                  EmailConfiguration.Subject,
                                                  EmailConfiguration.Body,
                                                  True,
                                                  EmailConfiguration.UseHtml,
                                                  attachFileList,
                                                  EmailConfiguration.EnableSSL)
                        End If
                    Next
                ' This route has no check for a Nothing configuration or a blank Sender, and the
                ' Google overload used takes no sender, so Sender and EnableSSL are not used here.
                Case CLS_ENUMERATORS.eEmailSendingMethod.GOOGLE
                    'Se verifica la lista de archivos adjuntos
                    Dim attachFileList As String() = New String() {}
                    ' The same attachment filtering as the SendGrid branch: only non-blank paths
                    ' to existing files are kept.
                    If EmailConfiguration.AttachmentList IsNot Nothing AndAlso EmailConfiguration.AttachmentList.Count > 0 Then
                        For Each strAttachFileTemp As String In EmailConfiguration.AttachmentList
                            If Not String.IsNullOrWhiteSpace(strAttachFileTemp) AndAlso System.IO.File.Exists(strAttachFileTemp) Then
                                ReDim Preserve attachFileList(attachFileList.Length)
                                attachFileList(attachFileList.Length - 1) = strAttachFileTemp
                            End If
                        Next
                    End If

                    'Hay que enviar a un solo email.
                    'Esto ya que el banco no permite usar el CC y BCC
                    Dim objMailEnvio As CLS_EmailGoogle_BAL = GetGoogleObject()
                    ' One message per non-blank receiver, again always with high priority.
                    For Each strTo As String In EmailConfiguration.ReceiverList
                        If Not String.IsNullOrWhiteSpace(strTo) Then
                            Dim strListTo As String() = {strTo}
                            objMailEnvio.SendMail(EmailConfiguration.DisplayName,
                                                  strListTo,
                                                  EmailConfiguration.Subject,
                                                  EmailConfiguration.Body,
                                                  True,
                                                  EmailConfiguration.UseHtml,
                                                  attachFileList)
                        End If
                    Next
                ' Filtering of attachments and receivers is left entirely to CLS_EmailSMTP_BAL on
                ' this route.
                Case CLS_ENUMERATORS.eEmailSendingMethod.SMTP
                    'Se envía el correo según la configuraciones del mismo
                    Dim objEmailSmtp As New CLS_EmailSMTP_BAL
                    objEmailSmtp.SendEmailMessage(EmailConfiguration)
            End Select
        Catch ex As Exception
            Throw ex
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Always delegates to the Outlook path of CLS_EmailSMTP_BAL, whatever method is configured.
    ''' </summary>
    Public Shared Function SendEmailByOutlook(sSubject As String, sBody As String, sTo As List(Of String), sCC As List(Of String), AttachFileList As List(Of String)) As Integer
        Dim result As Integer

        Try
            CLS_EmailSMTP_BAL.SendEmailByOutlook(sSubject, sBody, sTo, sCC, AttachFileList)
        Catch ex1 As Exception
            ' Only the message text is kept; the original exception type and stack are not carried
            ' into the new exception.
            Throw New Exception(ex1.Message)
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Despite its name, the actual route is decided by the configured method through the instance
    ''' SendEmailMessage. No return type is declared and no value is returned, so callers get
    ''' Nothing.
    ''' </summary>
    Public Shared Function SendEmailBySendGrid(SmtpServer As String, SmtpPort As Integer, SmtpLogin As String, SmtpPass As String, sSubject As String, sBody As String, sFrom As String, sFromName As String, sTo As List(Of String), sCC As List(Of String), AttachFileList As List(Of String))

        Try
            'Esta es la clase para enviar emails
            Dim objEmailEnvio As New CLS_Email()
            Dim smtpServerConfig As New EntityObjects.CLS_EmailSenderInfo

            'Se definen las configuraciones del email SMTP que se va usar para enviar correos
            With smtpServerConfig
                .SmtpServer = SmtpServer
                .SmtpPort = SmtpPort
                .SmtpLogin = SmtpLogin
                .SmtpPassword = SmtpPass
                ' Trim is called on sFrom, sBody and sFromName, so passing Nothing for any of them
                ' throws, and the exception is re-raised below with only its message.
                .Sender = sFrom.Trim
                .Subject = sSubject
                .UseHtml = True
                ' The body always ends with one line break after trimming.
                .Body = sBody.Trim + vbNewLine
                .DisplayName = sFromName.Trim
                ' HTML and SSL are always on for mail sent through this method.
                .EnableSSL = True
            End With

            'Se cargan los archivos que se van a enviar
            Dim lstArchivosAdjuntos As New System.Collections.Specialized.StringCollection
            If AttachFileList IsNot Nothing AndAlso AttachFileList.Count > 0 Then
                'Se llena la lista de archivos adjuntos
                For Each strRutaArchivoAdjunto As String In AttachFileList
                    ' Only Nothing and empty paths are skipped here; whether the files exist is
                    ' checked later by SendEmailMessage on the SendGrid and Google routes.
                    If strRutaArchivoAdjunto IsNot Nothing AndAlso strRutaArchivoAdjunto <> "" Then
                        lstArchivosAdjuntos.Add(strRutaArchivoAdjunto)
                    End If
                Next
            End If
            smtpServerConfig.AttachmentList = lstArchivosAdjuntos

            'Se define la lista del TO
            Dim lstTo As New System.Collections.Specialized.StringCollection
            ' The To addresses come first, then the CC addresses join the same receiver list, so
            ' on the per-recipient routes each CC address receives its own message as a direct
            ' recipient.
            For Each strCorreoTO As String In sTo
                lstTo.Add(strCorreoTO.Trim)
            Next
            'Después se agregan los correos con copia
            For Each strCorreoTO As String In sCC
                lstTo.Add(strCorreoTO.Trim)
            Next

            ' AttachmentList and ReceiverList are both set before the send, because
            ' SendEmailMessage reads them directly.
            smtpServerConfig.ReceiverList = lstTo

            'Se envía el correo
            objEmailEnvio.SendEmailMessage(smtpServerConfig)
        Catch ex As Exception
            ' As in SendEmailByOutlook, only the message text survives the re-throw.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validation is fully delegated to a new CLS_EmailSMTP_BAL instance, whatever sending method
    ''' is configured.
    ''' </summary>
    Public Function IsValidForSend(EmailConfiguration As CLS_EmailSenderInfo) As Boolean
        Dim objEmailSmtp As New CLS_EmailSMTP_BAL
        Return objEmailSmtp.IsValidForSend(EmailConfiguration)
    End Function

    Public Shared Function IsValidEmailAddress(EmailAddress As String) As Boolean
        ' Address checking is delegated to the SMTP class.
        Return CLS_EmailSMTP_BAL.IsValidEmailAddress(EmailAddress)
    End Function

    Public Shared Function PerformMailTo(EmailAddress As String, Optional Subject As String = "", Optional Body As String = "") As Boolean
        ' Delegates to the SMTP class; Subject and Body default to empty strings when left out.
        Return CLS_EmailSMTP_BAL.PerformMailTo(EmailAddress, Subject, Body)
    End Function

#Region "-- Gestión de envios con SendGrid --"

    ''' <summary>
    ''' Builds a new SendGrid client from the row returned by
    ''' CLS_EmailSendGrid_BAL.GetConfigSendGrid; each call reads the configuration again.
    ''' </summary>
    Private Shared Function GetSendGridObject() As CLS_EmailSendGrid_BAL
        Dim dtmCredentials As DataRow
        Dim strApiKey As String, strSender As String

        Try
            dtmCredentials = CLS_EmailSendGrid_BAL.GetConfigSendGrid
            ' The ApiKey and Sender columns are converted to String implicitly, so a DBNull value
            ' fails the conversion and surfaces through the catch below.
            strApiKey = dtmCredentials("ApiKey")
            strSender = dtmCredentials("Sender")
            ' The configured Sender is stored on the client, which is where objMail.sender in the
            ' array-with-SSL overload comes from.
            Return New CLS_EmailSendGrid_BAL(strApiKey, strSender)
        Catch ex As Exception
            ' Any failure, including a missing column or row, is re-raised with only its message.
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

#Region "-- Gestión de envios con Gmail --"

    ''' <summary>
    ''' Builds a new Google client from the Credentials and NameApp columns returned by
    ''' CLS_EmailGoogle_BAL.GetConfigGoogle.
    ''' </summary>
    Private Shared Function GetGoogleObject() As CLS_EmailGoogle_BAL
        Dim dtmCredentials As DataRow
        Dim credentials As String, NameApp As String

        Try
            dtmCredentials = CLS_EmailGoogle_BAL.GetConfigGoogle
            ' ToString turns a DBNull column into an empty string instead of throwing, so a
            ' missing value reaches the client constructor as "".
            credentials = dtmCredentials("Credentials").ToString()
            NameApp = dtmCredentials("NameApp").ToString()
            Return New CLS_EmailGoogle_BAL(credentials, NameApp)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region


    'Pide el mentodo de envío de correos
    Public Shared Function GetEmailSendingMethod() As CLS_ENUMERATORS.eEmailSendingMethod
        ' Every failure path answers SMTP, so this method never throws to its callers.
        Try
            ' Without a configuration connection string the database is not queried at all and
            ' SMTP is used.
            If String.IsNullOrWhiteSpace([GLOBAL].CONFIG.EstuderConnectionString) Then
                Return CLS_ENUMERATORS.eEmailSendingMethod.SMTP
            End If

            ' Only the first row returned is used; TOP 1 without ORDER BY leaves the choice among
            ' several rows to the database.
            Dim sQuery As String = "SELECT TOP 1 SendingMethod FROM dbCONFIG99;"
            ' The query runs on every send, since each SendEmailMessage overload calls this method
            ' first.
            Dim dtbSendingMethod As DataTable = SqlHelper.ExecuteDatatable(sQuery, [GLOBAL].CONFIG.EstuderConnectionString)
            If dtbSendingMethod IsNot Nothing AndAlso dtbSendingMethod.Rows.Count > 0 Then
                ' Enum.Parse accepts a member name or a number in text form and is case-sensitive
                ' here. Example: SENDGRID maps to the SendGrid route, sendgrid throws and falls to
                ' SMTP in the catch, and a number matching no member parses without error but
                ' matches no Case in the senders.
                Return CType(System.Enum.Parse(GetType(CLS_ENUMERATORS.eEmailSendingMethod), dtbSendingMethod(0)("SendingMethod")), CLS_ENUMERATORS.eEmailSendingMethod)
            Else
                ' An empty table also means SMTP.
                Return CLS_ENUMERATORS.eEmailSendingMethod.SMTP
            End If
        Catch ex As Exception
            ' A failed query, a DBNull value or an unknown name all end here as SMTP.
            Return CLS_ENUMERATORS.eEmailSendingMethod.SMTP
        End Try
    End Function

End Class
