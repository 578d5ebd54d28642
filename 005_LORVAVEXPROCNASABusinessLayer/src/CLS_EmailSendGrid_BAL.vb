Imports SendGrid
Imports SendGrid.Helpers.Mail
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' Envía correos por la API web de SendGrid, en la dirección de [GLOBAL].CONFIG.SendGridApiUrl.
''' </summary>
Public Class CLS_EmailSendGrid_BAL

    Public Property ApiKey As String
    Public Property Sender As String

    Public Sub New(ApiKey As String, Sender As String)
        Me.ApiKey = ApiKey
        Me.Sender = Sender
    End Sub

    ''' <summary>
    ''' ApiKey y Sender de dbCONFIG99, o Nothing cuando la tabla está vacía.
    ''' </summary>
    Public Shared Function GetConfigSendGrid() As DataRow
        Try
            ' Runs against EstuderConnectionString, so [GLOBAL].CONFIG must be set before the
            ' call; any SQL error is rethrown with only its message, prefixed by the method name.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable("SELECT TOP 1 ApiKey, Sender FROM dbCONFIG99;", [GLOBAL].CONFIG.EstuderConnectionString)
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        Catch ex As Exception
            Throw New Exception("CLS_EmailSendGrid_BAL.GetConfigSendGrid: " & ex.Message)
        End Try
    End Function

    Public Sub SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, Optional highPriority As Boolean = False, Optional useHtml As Boolean = False, Optional attachFileList As List(Of String) = Nothing)
        ' Wraps the one address in an array; SSL and copies keep the defaults of the list
        ' overload.
        SendMail(strFrom, displayNameFrom, {strTo}, strSubject, strMessage, highPriority, useHtml, attachFileList)
    End Sub

    ''' <summary>
    ''' Un solo correo a todos los destinatarios. La API siempre va cifrada, así que enableSSL no cambia nada.
    ''' </summary>
    Public Sub SendMail(strFrom As String, displayNameFrom As String, toList As IEnumerable(Of String), strSubject As String, strMessage As String, Optional highPriority As Boolean = False, Optional useHtml As Boolean = False, Optional attachFileList As IEnumerable(Of String) = Nothing, Optional enableSSL As Boolean = True, Optional toListCc As IEnumerable(Of String) = Nothing)
        Try
            Dim objMessage As New SendGridMessage With {.From = New EmailAddress(strFrom, displayNameFrom), .Subject = strSubject}
            ' Each address is wrapped without a display name and all of them go into the same
            ' message; toList must not be Nothing.
            objMessage.AddTos(toList.Select(Function(x) New EmailAddress(x)).ToList())
            ' Copies are added only when the list has entries, so Nothing and an empty list are
            ' handled alike.
            If toListCc IsNot Nothing AndAlso toListCc.Any() Then objMessage.AddCcs(toListCc.Select(Function(x) New EmailAddress(x)).ToList())
            If useHtml Then objMessage.HtmlContent = strMessage Else objMessage.PlainTextContent = strMessage
            ' High priority is signalled only through the X-Priority header with value 1; normal
            ' mails carry no priority header.
            If highPriority Then objMessage.AddHeader("X-Priority", "1")
            If attachFileList IsNot Nothing Then
                For Each strFile As String In attachFileList
                    ' Each file is read whole into memory and sent base64-encoded under its bare
                    ' file name, so files with the same name from different folders arrive with
                    ' identical names; a missing file throws before the request is made.
                    objMessage.AddAttachment(Path.GetFileName(strFile), Convert.ToBase64String(File.ReadAllBytes(strFile)))
                Next
            End If

            ' Blocks on the async send so the method stays synchronous; a client is built on each
            ' call from ApiKey and the host in SendGridApiUrl.
            Dim objResponse As Response = New SendGridClient(ApiKey, [GLOBAL].CONFIG.SendGridApiUrl).SendEmailAsync(objMessage).GetAwaiter().GetResult()
            If Not objResponse.IsSuccessStatusCode Then
                ' A non-success reply becomes an exception carrying the numeric status and the
                ' response body, which the catch then prefixes, giving for example
                ' CLS_EmailSendGrid_BAL.SendMail: SendGrid respondió 401: followed by the body.
                Throw New Exception($"SendGrid respondió {CInt(objResponse.StatusCode)}: {objResponse.Body.ReadAsStringAsync().GetAwaiter().GetResult()}")
            End If
        Catch ex As Exception
            Throw New Exception("CLS_EmailSendGrid_BAL.SendMail: " & ex.Message)
        End Try
    End Sub

End Class
