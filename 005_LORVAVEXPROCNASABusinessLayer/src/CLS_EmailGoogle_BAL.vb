' Sends email through the Gmail API, using OAuth client secrets held as JSON text in Credentials.
' Each public SendMail overload does the same four steps: it authorizes for the send-only Gmail
' scope with GoogleWebAuthorizationBroker, which caches the token in a fixed folder under the
' user's personal directory; it builds a GmailService; it asks one of the private builders to turn
' its arguments into raw internet-message text encoded as base64url; and it calls
' Users.Messages.Send for "me". The overloads differ in recipient shape (one string, array or
' list, optional Cc), attachments, HTML or plain text, priority headers, and whether Validate runs
' first. Every SendMail catches its exceptions and reports them in a ResultEmail, while
' GetConfigGoogle rethrows. Credentials and ApplicationName must be set, through the two-argument
' constructor or the properties, before any send.
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Gmail.v1
Imports Google.Apis.Gmail.v1.Data
Imports Google.Apis.Services
Imports Google.Apis.Util.Store
Imports System.IO
Imports System.Text
Imports System.Threading
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' Instances hold no state besides Credentials and ApplicationName. Each send call builds its own
''' credential and GmailService, so nothing is reused between calls except the token cache on disk.
''' </summary>
Public Class CLS_EmailGoogle_BAL

    ''' <summary>
    ''' Outcome of one send. Sended is True only when Send.Execute returned without throwing.
    ''' Message then holds a fixed success text. Otherwise it holds "Error: " plus the exception
    ''' message, or the plain text returned by Validate.
    ''' </summary>
    Public Class ResultEmail
        Public Property Sended As Boolean
        Public Property Message As String
    End Class

    ''' <summary>
    ''' Obtiene la información para el envío de correos electrónicos desde la base de datos
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetConfigGoogle() As DataRow
        ' The database read is wrapped so that any failure leaves this method as an exception. The
        ' empty outcomes (blank connection string, no table, no rows) are not exceptions: they all
        ' come back as Nothing, so callers must test for Nothing before reading the Credentials
        ' and NameApp columns.
        Try
            If Not String.IsNullOrWhiteSpace([GLOBAL].CONFIG.EstuderConnectionString) Then
                Dim dt As DataTable
                ' TOP 1 limits the result to a single row. Its two columns line up with the two
                ' arguments of the constructor that takes Credentials and NameApp.
                Dim Sql As String = "SELECT TOP 1 Credentials, NameApp FROM dbCONFIG99;"
                dt = SqlHelper.ExecuteDatatable(Sql, [GLOBAL].CONFIG.EstuderConnectionString)
                ' A table of Nothing and a table with zero rows are treated alike and fall through
                ' to Return Nothing.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Return dt.Rows(0)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            ' The replacement exception keeps only the original message text, prefixed with
            ' "GetConfigGoogle: ". For example, a timeout message "X" becomes "GetConfigGoogle:
            ' X".
            Throw New Exception("GetConfigGoogle: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Leaves Credentials and ApplicationName as Nothing. They must be assigned before sending.
    ''' Otherwise the overloads that call Validate return its error text, and the others fail inside
    ''' their Try and report the exception message.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Credentials receives the client-secrets JSON itself, not a file path. NameApp becomes
    ''' ApplicationName, which is passed to every GmailService this instance creates.
    ''' </summary>
    Public Sub New(Credentials As String, NameApp As String)
        Me.Credentials = Credentials
        Me.ApplicationName = NameApp
    End Sub

    ''' <summary>
    ''' Client-secrets JSON text, as GetConfigGoogle reads it. Every overload parses it as JSON.
    ''' </summary>
    Public Property Credentials As String

    ''' <summary>
    ''' Passed unchanged as the GmailService application name on every send. Validate rejects a
    ''' blank value, but only the overloads that call Validate enforce it.
    ''' </summary>
    Public Property ApplicationName As String



    ' Funciones 
    'Send mail new  (De es un string y highPriority boolean)
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As ResultEmail
        ' Single To string plus a list of attachment paths, built by the CreateMessages overload
        ' that skips paths that do not exist. No Validate call here: a Nothing Credentials makes
        ' Encoding.GetBytes throw inside the Try, and the caller gets an error result instead of
        ' an exception.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' GoogleClientSecrets.Load reads from a stream, so the JSON text is wrapped in a
            ' MemoryStream. The Using block disposes the stream right after the secrets are parsed
            ' and before the credential is used. Malformed JSON throws here and is reported
            ' through the Catch.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                ' Tokens are cached in a folder whose path is fixed under the current user's
                ' personal folder. FileDataStore with True takes that path as a full folder path.
                ' Every overload uses this same folder and the same key "user", so all instances
                ' running as one OS user share a single cached authorization, whatever their
                ' Credentials.
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                ' Calling .Result blocks the calling thread until authorization finishes, and
                ' wraps a failure in an AggregateException whose message ends up in ResultEmail.
                ' When no usable cached token exists, the broker starts its interactive consent
                ' flow. The only scope requested is GmailSend, which allows sending but not
                ' reading mail.
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using


            ' A new GmailService is built for each call from the fresh credential. The builder
            ' call and the Send call that follow both run inside the Try, so a bad recipient list
            ' or an unreadable file is reported, not thrown.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessages(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml, attachFileList)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            ' Reached only when Execute did not throw. The "me" user id in the call above
            ' addresses the mailbox of the account the credential belongs to.
            sended = True

        Catch ex As Exception
            ' Only the top-level message is kept. Inner exceptions and the stack trace are
            ' dropped.
            errorMessage = ex.Message
        End Try

        ' The success text and the "Error: " prefix are fixed. Callers branching on the outcome
        ' should test Sended, not the text.
        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' Recipient list, no attachments, no Validate call. The List overload of CreateMessages writes
    ''' a single text part and always writes the three priority headers, with normal values when
    ''' highPriority is False. A Nothing toList makes String.Join throw, which is reported as an
    ''' error.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' Same authorization as in the other overloads: same stream handling, token folder,
            ' "user" key and send-only scope.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using


            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessages(strFrom, displayNameFrom, toList, strSubject, strMessage, highPriority, useHtml)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            ' Set only after the service accepted the message.
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' Array form of the list overload above. The array overload of CreateMessages joins recipients
    ''' the same way, so both produce identical text for the same addresses. A Nothing array throws
    ''' in String.Join and is reported as an error.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo() As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' Same authorization block as the other overloads. A change to the token path or scope
            ' here has to be repeated in every overload to keep them consistent.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using


            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessages(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    ''' <summary>
    ''' Plainest list variant, with no Validate call. The five-argument CreateMessages always writes
    ''' text/plain with no priority headers, so HTML tags in strMessage arrive as literal text.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String) As ResultEmail
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            ' Service setup as elsewhere; ApplicationName is used even if blank, since this
            ' overload skips Validate.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessages(strFrom, displayNameFrom, toList, strSubject, strMessage)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    'Send mail new
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean) As ResultEmail
        ' Single To string without attachments. The CreateMessage used here writes X-Priority and
        ' Importance only when highPriority is True, unlike the CreateMessages builders, which
        ' always write them. No Validate call.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            ' Service setup as elsewhere.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessage(strFrom, displayNameFrom, strTo, strSubject, strMessage, highPriority, useHtml)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    ''' <summary>
    ''' Agrega la funcion de envio de correos con archivos adjuntos (con nombres desde la fuente)
    ''' </summary>
    ''' <param name="displayNameFrom"></param>
    ''' <param name="strTo"></param>
    ''' <param name="strSubject"></param>
    ''' <param name="strMessage"></param>
    ''' <param name="highPriority"></param>
    ''' <param name="useHtml"></param>
    ''' <param name="attachFileList"></param>
    ''' <returns></returns>
    Public Function SendMail(
    displayNameFrom As String,
        strTo() As String,
        strSubject As String,
        strMessage As String,
        highPriority As Boolean,
        useHtml As Boolean,
        attachFileList() As String) As ResultEmail

        ' Takes no sender address: the builder writes From as the display name followed by the
        ' literal "<me>". Attachments stay an array and go to the CreateMessage that reads each
        ' file without checking that it exists.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""


        ' Validate runs before the Try and before any network call. It returns Nothing when both
        ' properties are present, or a ready failure result that is passed straight back.
        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult


        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            ' In the builder call below, strTo.ToList() has no Nothing check. A Nothing array
            ' throws there and is reported as an error.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessage(displayNameFrom, strTo.ToList(), strSubject, strMessage, highPriority, useHtml, attachFileList)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            ' Reached only after a successful Execute.
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    Public Function SendMail(
    strFrom As String,
    displayNameFrom As String,
        strTo() As String,
        strSubject As String,
        strMessage As String) As ResultEmail

        ' Array recipients with no priority, format or attachment arguments, and no Validate call.
        ' It uses the five-argument CreateMessage, which always writes text/html and writes no
        ' MIME-Version header.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential
        Try

            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' ToList has no Nothing guard. A Nothing strTo throws here and comes back as an error
            ' result.
            Dim toList As List(Of String) = strTo.ToList
            'Create Message
            Dim gmailMessage As Message = CreateMessage(strFrom, displayNameFrom, toList, strSubject, strMessage)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' Agrega la funcion de envio de correos con archivos adjuntos (con nombres desde la fuente)
    ''' </summary>
    ''' <param name="strFrom"></param>
    ''' <param name="displayNameFrom"></param>
    ''' <param name="toList"></param>
    ''' <param name="strSubject"></param>
    ''' <param name="strMessage"></param>
    ''' <param name="highPriority"></param>
    ''' <param name="useHtml"></param>
    ''' <param name="attachFileList"></param>
    ''' <returns></returns>
    Public Function SendMail(
    strFrom As String,
    displayNameFrom As String,
        toList As List(Of String),
        strSubject As String,
        strMessage As String,
        highPriority As Boolean,
        useHtml As Boolean,
        attachFileList As List(Of String)) As ResultEmail

        ' List variant with attachments that runs Validate first. It delegates to the
        ' nine-argument CreateMessage, which reads each attachment without checking that it
        ' exists, so one missing file makes the whole send fail.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' A Nothing attachment list becomes an empty list, which sends the builder down its
            ' single-part branch. The builder call below passes useHtml before highPriority to
            ' match the callee's UseHTML, HighPriority order. Both are Boolean, so swapping them
            ' would still compile while exchanging format and priority.
            Dim attachments As List(Of String)
            attachments = If(attachFileList IsNot Nothing, attachFileList, New List(Of String))

            'Create Message
            Dim gmailMessage As Message = CreateMessage(strFrom, displayNameFrom, toList, strSubject, strMessage, useHtml, highPriority, attachments, New List(Of String))

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            ' Cc is always an empty list in this overload, so the builder writes no Cc header.
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    ''' <summary>
    ''' Array form of the Cc overload. Each array is turned into a List, with Nothing becoming an
    ''' empty list, so the builder never receives Nothing for To, Cc or attachments.
    ''' </summary>
    Public Function SendMail(strFrom As String, displayNameFrom As String, strTo() As String, strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList() As String, strToCc() As String) As ResultEmail
        Dim sended As Boolean = False
        Dim errorMessage As String = ""


        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            Dim toList As List(Of String)
            ' An empty To list still produces a "To: " header with nothing after it. Any rejection
            ' comes from the API and is reported through the Catch.
            toList = If(strTo IsNot Nothing, strTo.ToList, New List(Of String))

            Dim toListCc As List(Of String)
            ' An empty Cc list means the builder writes no Cc header.
            toListCc = If(strToCc IsNot Nothing, strToCc.ToList, New List(Of String))

            Dim attachments As List(Of String)
            ' Paths are read in the builder with no existence check. A missing file therefore
            ' fails the whole send instead of being skipped.
            attachments = If(attachFileList IsNot Nothing, attachFileList.ToList, New List(Of String))

            'Create Message
            Dim gmailMessage As Message = CreateMessage(strFrom, displayNameFrom, toList, strSubject, strMessage, useHtml, highPriority, attachments, toListCc)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    Public Function SendMail(strFrom As String, displayNameFrom As String, toList As List(Of String), strSubject As String, strMessage As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String), toListCc As List(Of String)) As ResultEmail
        ' Same as the array form, but the lists go straight to the builder. Nothing for Cc or
        ' attachments is tolerated by the builder's Any checks. A Nothing toList makes String.Join
        ' throw, which is reported as an error.
        Dim sended As Boolean = False
        Dim errorMessage As String = ""


        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try


            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using



            ' Argument order in the builder call below again puts useHtml before highPriority,
            ' matching the callee.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessage(strFrom, displayNameFrom, toList, strSubject, strMessage, useHtml, highPriority, attachFileList, toListCc)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = sended, .Message = If(sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    Public Function SendMail(FromEmail As String, DisplayName As String, strTo() As String, Subject As String, Body As String, HighPriority As Boolean, UseHTML As Boolean, attachFileList() As String) As ResultEmail
        ' Array recipients with array attachments. It uses the eight-argument CreateMessage, which
        ' skips attachment paths that do not exist instead of failing. A Nothing attachFileList
        ' gives a single-part message.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            Dim toList As List(Of String)
            ' Nothing becomes an empty list, so String.Join gets a list and writes an empty To
            ' value.
            toList = If(strTo IsNot Nothing, strTo.ToList, New List(Of String))

            Dim Msg As Message = CreateMessage(FromEmail, DisplayName, toList, Subject, Body, UseHTML, HighPriority, attachFileList)
            servicee.Users.Messages.Send(Msg, "me").Execute()
            Sended = True


        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' envio de correo simple
    ''' </summary>
    Public Function SendMail(FromEmail As String, DisplayName As String, ToEmail As String, Subject As String, Body As String) As ResultEmail
        ' Single recipient with an HTML body and no attachments. CreateMessageWithoutAttachment
        ' writes neither MIME-Version nor priority headers.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' A Nothing ToEmail still yields a one-element list. String.Join treats the Nothing
            ' element as empty, so the To header ends up blank.
            Dim toList As New List(Of String) From {ToEmail}

            Dim Msg As Message = CreateMessageWithoutAttachment(FromEmail, DisplayName, toList, Subject, Body)
            servicee.Users.Messages.Send(Msg, "me").Execute()
            Sended = True


        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' Envio Multi Correos
    Public Function SendMail(Subject As String, Body As String, MailToList As List(Of String), AttachFileList As List(Of String)) As ResultEmail
        ' No sender arguments and no Validate call. The four-argument CreateMessageWithAttachment
        ' writes no From header, and its body part is always text/html.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""
        Dim credential As UserCredential

        Try

            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            ' Service setup as elsewhere. A Nothing MailToList makes the builder's String.Join
            ' throw inside the Try.
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            'Create Message
            Dim gmailMessage As Message = CreateMessageWithAttachment(MailToList, Subject, Body, AttachFileList)

            'SendMail
            servicee.Users.Messages.Send(gmailMessage, "me").Execute()
            Sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    ''' <summary>
    ''' Agrega la funcion SendMail con un nuevo parametro de Copia y la primera opción será la de enviar el correo desde nuestras credenciales pero con un dominio personalizado.
    ''' </summary>
    ''' <param name="SenderEmail"></param>
    ''' <param name="SenderDisplayName"></param>
    ''' <param name="MailToList"></param>
    ''' <param name="MailToListCC"></param>
    ''' <param name="Subject"></param>
    ''' <param name="Body"></param>
    ''' <param name="AttachFileList"></param>
    ''' <returns></returns>
    Public Function SendMail(SenderEmail As String, SenderDisplayName As String, MailToList As List(Of String), MailToListCC As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As ResultEmail
        ' Sends from the given address and display name with Cc and attachments. Before building,
        ' it appends a small grey footer to the HTML body that lists the attachment paths and then
        ' the Cc entries. The body must therefore be HTML for the footer to render.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using

            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' Full paths, not just file names, go into the footer. For example, attachments
            ' {"C:\a.pdf", "C:\b.xlsx"} with an empty Cc give a footer of "C:\a.pdf, C:\b.xlsx "
            ' with a trailing space. String.Join throws on a Nothing list, so here both
            ' AttachFileList and MailToListCC must be non-Nothing, even though the builder itself
            ' accepts Nothing.
            Dim Bodyn As String = $"{Body}<br><br><font face='verdana' color='#BDBDBD' size='1'>{String.Join(", ", AttachFileList)} {String.Join(", ", MailToListCC)}</font>"
            Dim Msg As Message = CreateMessageWithAttachment(SenderEmail, SenderDisplayName, MailToList, MailToListCC, Subject, Bodyn, AttachFileList)
            servicee.Users.Messages.Send(Msg, "me").Execute()
            ' Set only after the message with the footer was accepted.
            Sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' Envio de correos con copia (cc) y archivos adjuntos
    ''' </summary>
    ''' <param name="Subject"></param>
    ''' <param name="Body"></param>
    ''' <param name="MailToList"></param>
    ''' <param name="MailToListCC"></param>
    ''' <param name="AttachFileList"></param>
    ''' <returns></returns>
    Public Function SendMail(Subject As String, Body As String, MailToList As List(Of String), MailToListCC As List(Of String), AttachFileList As List(Of String)) As ResultEmail
        ' Cc and attachments with no sender arguments. The builder writes no From header. Validate
        ' runs first.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' With these argument types, overload resolution picks the CreateMessageWithAttachment
            ' that takes To and Cc lists first.
            Dim Msg As Message = CreateMessageWithAttachment(MailToList, MailToListCC, Subject, Body, AttachFileList)
            servicee.Users.Messages.Send(Msg, "me").Execute()
            Sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' FUNCION UTILIZADA PARA EL ENVIO DE EVALUADORES.
    Public Function SendMail(DisplayName As String, Emails As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As ResultEmail
        ' Several recipients in one To header. The builder writes From as the display name only,
        ' with no address in angle brackets.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult

        Try
            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })

            ' A String first argument selects the builder overload that takes a display name, not
            ' the one that takes two lists.
            Dim Msg As Message = CreateMessageWithAttachment(DisplayName, Emails, Subject, Body, AttachFileList)
            servicee.Users.Messages.Send(Msg, "me").Execute()
            Sended = True

        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function


    ''' <summary>
    ''' envio de correo simple
    ''' </summary>
    Public Function SendMail(DisplayName As String, Email As String, Subject As String, Body As String) As ResultEmail
        ' Single-recipient form of the display-name overload, always without attachments.
        Dim Sended As Boolean = False
        Dim errorMessage As String = ""

        Dim validaResult As ResultEmail = Me.Validate
        If validaResult IsNot Nothing Then Return validaResult


        Try

            Dim credential As UserCredential
            ' Same authorization as the other overloads.
            Using stream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Credentials))
                Dim credPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
                credPath = Path.Combine(credPath, ".credentials/gmail-dotnet-quickstart.json")
                credential = GoogleWebAuthorizationBroker.AuthorizeAsync(
                    GoogleClientSecrets.Load(stream).Secrets,
                    {GmailService.Scope.GmailSend},
                    "user",
                    CancellationToken.None,
                    New FileDataStore(credPath, True)).Result
            End Using
            Dim servicee As New GmailService(New BaseClientService.Initializer() With {
                .HttpClientInitializer = credential,
                .ApplicationName = ApplicationName
            })
            ' The one address is wrapped in a list so the multi-recipient builder can be reused.
            Dim emails As New List(Of String)
            emails.Add(Email)

            ' The empty attachment list still passes through the multipart path of that builder.
            ' After the body, the opening delimiter is followed directly by the closing one.
            Dim Msg As Message = CreateMessageWithAttachment(DisplayName, emails, Subject, Body, New List(Of String))
            servicee.Users.Messages.Send(Msg, "me").Execute()
            Sended = True


        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return New ResultEmail With {.Sended = Sended, .Message = If(Sended, "Correo enviado correctamente.", $"Error: {errorMessage}")}
    End Function

    '-----------------------------------
    ' Función para validar credenciales
    '-----------------------------------
    Private Function Validate() As ResultEmail
        ' Checks run in order, so when both values are blank only the credentials text is
        ' returned. Whitespace-only values count as blank. A present value is not checked for
        ' valid JSON here; that surfaces later when the secrets are loaded.
        If String.IsNullOrWhiteSpace(Credentials) Then
            Return New ResultEmail With {.Sended = False, .Message = "La ruta del archivo de credenciales no es válida o está vacía."}
        End If
        If String.IsNullOrWhiteSpace(ApplicationName) Then
            Return New ResultEmail With {.Sended = False, .Message = "El nombre de la aplicación esta vacía."}
        End If
        ' Nothing signals that both checks passed; every caller tests for Nothing before
        ' continuing.
        Return Nothing
    End Function


    '-----------------------------------
    ' Funciones Para enviar correos.
    '-----------------------------------

    ''' <summary>
    ''' Adiciona la posibilidad de enviar correos con archivos adjuntos con sus nombres desde la fuente.
    ''' </summary>
    Private Function CreateMessages(strFrom As String, displayNameFrom As String, strTo As String, subject As String, body As String, highPriority As Boolean, useHtml As Boolean, attachFileList As List(Of String)) As Message
        ' The boundary wraps a new GUID in marker text so that it is very unlikely to occur inside
        ' the body or the base64 data. If it did occur, the message would be split at the wrong
        ' place.
        Dim boundary As String = "====boundary_" & Guid.NewGuid().ToString & "===="
        Dim sb As New StringBuilder()
        ' For highPriority True the three headers become "1", "High", "High"; for False they
        ' become "3", "Normal", "Normal".
        Dim xPriority As String = If(highPriority, "1", "3")

        sb.AppendLine($"From: {displayNameFrom} <{strFrom}>")
        sb.AppendLine($"To: {strTo}")
        sb.AppendLine($"Subject: {subject}")
        sb.AppendLine("MIME-Version: 1.0")
        ' Header lines end at the first empty line below. Everything after it is the multipart
        ' body, so headers appended later would be read as content.
        sb.AppendLine($"Content-Type: multipart/mixed; boundary=""{boundary}""")
        sb.AppendLine("X-Priority: " & xPriority)
        sb.AppendLine("X-MSMail-Priority: " & If(highPriority, "High", "Normal"))
        sb.AppendLine("Importance: " & If(highPriority, "High", "Normal"))
        sb.AppendLine()
        ' The text part is always written, so with no attachments the message is still
        ' multipart/mixed with a single part.
        sb.AppendLine($"--{boundary}")
        sb.AppendLine($"Content-Type: {(If(useHtml, "text/html", "text/plain"))}; charset=""UTF-8""")
        sb.AppendLine("Content-Transfer-Encoding: 7bit")
        sb.AppendLine()
        sb.AppendLine(body)

        ' Agregar los adjuntos uno por uno
        If attachFileList IsNot Nothing AndAlso attachFileList.Any() Then
            For Each attachFile As String In attachFileList
                ' Paths that do not exist are skipped silently. The send still succeeds without
                ' those files, and the caller is not told which were dropped.
                If System.IO.File.Exists(attachFile) Then
                    ' The whole file is read into memory and encoded as one base64 line, growing
                    ' by about a third. For example, a 3,000,000-byte file becomes 4,000,000
                    ' characters, and the outer base64url step then grows the whole message by a
                    ' third again.
                    Dim fileBase64 As String = Convert.ToBase64String(System.IO.File.ReadAllBytes(attachFile))
                    ' GetFileName drops the directory, so the recipient sees only the name, for
                    ' example "report.pdf" from "C:\out\report.pdf". The same name fills both the
                    ' Content-Type name and the Content-Disposition filename.
                    Dim fileName As String = System.IO.Path.GetFileName(attachFile)

                    sb.AppendLine()
                    sb.AppendLine($"--{boundary}")
                    sb.AppendLine($"Content-Type: application/octet-stream; name=""{fileName}""")
                    sb.AppendLine("Content-Transfer-Encoding: base64")
                    sb.AppendLine($"Content-Disposition: attachment; filename=""{fileName}""")
                    sb.AppendLine()
                    sb.AppendLine(fileBase64)
                End If
            Next
        End If

        sb.AppendLine()
        ' The trailing "--" marks the closing delimiter. Without it, the last part would not be
        ' properly terminated.
        sb.AppendLine($"--{boundary}--")

        ' The Gmail Raw field takes base64url without padding. Standard base64 output has "+"
        ' replaced by "-", "/" by "_", and each "=" removed. For example, the bytes FB FF encode
        ' to "+/8=" and end up as "-_8".
        Dim msg64 As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = msg64}
    End Function

    ''' <summary>
    ''' Single-part message without attachments. Priority headers are always written, and there is
    ''' no boundary and no Content-Transfer-Encoding header.
    ''' </summary>
    Private Function CreateMessages(strFrom As String, displayNameFrom As String, toList As List(Of String), subject As String, body As String, highPriority As Boolean, useHtml As Boolean) As Message
        Dim sb As New StringBuilder
        Dim xPriority As String = If(highPriority, "1", "3")

        ' Entries are joined with a comma and a space. For example, entries "A" and "B" give "To:
        ' A, B".
        sb.AppendLine("To: " & String.Join(", ", toList))
        sb.AppendLine($"From: {displayNameFrom} <{strFrom}>")
        sb.AppendLine("Subject: " & subject)
        sb.AppendLine("MIME-Version: 1.0")
        sb.AppendLine("X-Priority: " & xPriority)
        sb.AppendLine("X-MSMail-Priority: " & If(highPriority, "High", "Normal"))
        sb.AppendLine("Importance: " & If(highPriority, "High", "Normal"))
        sb.AppendLine("Content-Type: " & If(useHtml, "text/html", "text/plain") & "; charset=UTF-8")
        sb.AppendLine()
        sb.AppendLine(body)

        ' Same base64url conversion as every builder: no padding and URL-safe characters.
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Same output as the List version above for the same recipients, differing only in the
    ''' parameter type. A change to one should be mirrored in the other.
    ''' </summary>
    Private Function CreateMessages(strFrom As String, displayNameFrom As String, strTo() As String, subject As String, body As String, highPriority As Boolean, useHtml As Boolean) As Message
        Dim sb As New StringBuilder
        Dim xPriority As String = If(highPriority, "1", "3")

        sb.AppendLine("To: " & String.Join(", ", strTo))
        sb.AppendLine($"From: {displayNameFrom} <{strFrom}>")
        sb.AppendLine("Subject: " & subject)
        sb.AppendLine("MIME-Version: 1.0")
        sb.AppendLine("X-Priority: " & xPriority)
        sb.AppendLine("X-MSMail-Priority: " & If(highPriority, "High", "Normal"))
        sb.AppendLine("Importance: " & If(highPriority, "High", "Normal"))
        sb.AppendLine("Content-Type: " & If(useHtml, "text/html", "text/plain") & "; charset=UTF-8")
        sb.AppendLine()
        sb.AppendLine(body)

        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Always text/plain, with no priority headers and no attachments, whatever the caller's
    ''' content.
    ''' </summary>
    Private Function CreateMessages(strFrom As String, displayNameFrom As String, toList As List(Of String), subject As String, body As String) As Message
        Dim textmess As StringBuilder = New StringBuilder
        textmess.AppendLine("To: " & String.Join(", ", toList))
        textmess.AppendLine($"From: {displayNameFrom} <{strFrom}>")
        textmess.AppendLine("Subject: " & subject)
        textmess.AppendLine("MIME-Version: 1.0")
        textmess.AppendLine("Content-Type: text/plain; charset=UTF-8")
        textmess.AppendLine()
        textmess.AppendLine(body)
        ' Base64url conversion as in the other builders.
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(textmess.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Single To string. Unlike the CreateMessages builders, the priority headers appear only when
    ''' highPriority is True, and the normal case writes none at all.
    ''' </summary>
    Private Function CreateMessage(strFrom As String, displayNameFrom As String, strTo As String, subject As String, body As String, highPriority As Boolean, useHtml As Boolean) As Message
        Dim textmess As New StringBuilder
        Dim contentType As String = If(useHtml, "text/html", "text/plain")

        textmess.AppendLine("To: " & strTo)
        textmess.AppendLine($"From: {displayNameFrom} <{strFrom}>")
        textmess.AppendLine("Subject: " & subject)
        textmess.AppendLine("MIME-Version: 1.0")
        textmess.AppendLine("Content-Type: " & contentType & "; charset=UTF-8")
        ' Low or normal priority leaves the headers out, so the mail client's default applies.
        If highPriority Then
            textmess.AppendLine("X-Priority: 1")
            textmess.AppendLine("Importance: High")
        End If
        textmess.AppendLine()
        textmess.AppendLine(body)

        ' Base64url conversion as in the other builders.
        Dim messageText As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(textmess.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = messageText}

    End Function

    ''' <summary>
    ''' From carries the display name and the literal "&lt;me&gt;" instead of a caller-supplied
    ''' address. The message is multipart only when the attachment array has at least one entry.
    ''' </summary>
    Private Function CreateMessage(displayName As String, emails As List(Of String), subject As String, body As String, highPriority As Boolean, useHtml As Boolean, attachFileList() As String) As Message
        Dim result As Message = New Message()
        Dim sb As StringBuilder = New StringBuilder()

        ' Lista de correos o usuarios a los que se le deben enviar el mensaje
        sb.AppendLine("To: " & String.Join(", ", emails))
        sb.AppendLine($"From: {displayName} <me>")
        sb.AppendLine("Subject: " & subject)

        If highPriority Then
            sb.AppendLine("X-Priority: 1")
            sb.AppendLine("X-MSMail-Priority: High")
            sb.AppendLine("Importance: High")
        End If

        ' Cabeceras del mensaje MIME
        sb.AppendLine("MIME-Version: 1.0")

        ' Determinar si hay archivos adjuntos
        If attachFileList IsNot Nothing AndAlso attachFileList.Length > 0 Then
            ' The "N" format writes the GUID as 32 hex digits without dashes, so the boundary is
            ' "boundary_" followed by 32 characters.
            Dim boundary As String = "boundary_" & Guid.NewGuid().ToString("N")

            sb.AppendLine($"Content-Type: multipart/mixed; boundary=""{boundary}""")

            ' Agregar el cuerpo del mensaje
            sb.AppendLine()
            sb.AppendLine($"--{boundary}")
            sb.AppendLine($"Content-Type: {If(useHtml, "text/html", "text/plain")}; charset=utf-8")
            sb.AppendLine("Content-Transfer-Encoding: 7bit")
            sb.AppendLine()
            sb.AppendLine(body)

            ' Agregar los adjuntos
            If attachFileList IsNot Nothing AndAlso attachFileList.Any() Then
                For Each filePath As String In attachFileList
                    ' No existence check here. A missing path makes ReadAllBytes throw, SendMail's
                    ' Catch turns it into an error result, and nothing is sent.
                    Dim base64FileContent As String = Convert.ToBase64String(IO.File.ReadAllBytes(filePath))

                    sb.AppendLine()
                    sb.AppendLine("--" & boundary)
                    ' Only the file name, without its directory, goes into both name parameters.
                    sb.AppendLine("Content-Type: application/octet-stream; name=""" & IO.Path.GetFileName(filePath) & """")
                    sb.AppendLine("Content-Transfer-Encoding: base64")
                    sb.AppendLine($"Content-Disposition: attachment; filename=""{IO.Path.GetFileName(filePath)}""")
                    sb.AppendLine()
                    sb.AppendLine(base64FileContent)
                Next
            End If

            ' Finalizar el boundary
            sb.AppendLine()
            ' Closing delimiter written once, after the last attachment.
            sb.AppendLine($"--{boundary}--")
        Else
            ' Si no hay adjuntos, solo un contenido MIME simple
            sb.AppendLine($"Content-Type: {If(useHtml, "text/html", "text/plain")}; charset=utf-8")
            sb.AppendLine()
            sb.AppendLine(body)
        End If

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        ' Asignar el mensaje al resultado
        result.Raw = msg

        ' Raw holds the base64url text built above.
        Return result
    End Function

    ''' <summary>
    ''' Always text/html with no MIME-Version header. Not reached by any SendMail shown here; the
    ''' array-recipient SendMail goes through this signature.
    ''' </summary>
    Private Function CreateMessage(FromEmail As String, DisplayName As String, Emails As List(Of String), Subject As String, Body As String) As Message
        Dim Sb As New StringBuilder

        Sb.AppendLine("To: " & String.Join(", ", Emails))
        Sb.AppendLine($"From: {DisplayName} <{FromEmail}>")
        Sb.AppendLine("Subject: " & Subject)
        Sb.AppendLine("Content-Type: text/html; charset=utf-8")
        Sb.AppendLine()
        Sb.AppendLine(Body)

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        ' Base64url conversion as in the other builders.
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Writes MIME headers before To and Subject and writes no From header. The header order does
    ''' not matter, but every header must come before the blank line that ends them.
    ''' </summary>
    Private Function CreateMessageWithAttachment(Emails As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As Message

        ' The boundary is "====Boundary", then the GUID with its dashes removed (32 hex digits),
        ' then "====".
        Dim Boundary As String = "====Boundary" & Guid.NewGuid().ToString.Replace("-", "") & "===="
        Dim Sb As New StringBuilder

        Sb.AppendLine("MIME-Version: 1.0")
        Sb.AppendLine("Content-Type: multipart/mixed; boundary=""" & Boundary & """")
        Sb.Append("To: ")
        Sb.AppendLine(String.Join(", ", Emails))
        Sb.AppendLine($"Subject: {Subject}")
        Sb.AppendLine()
        Sb.AppendLine("--" & Boundary)
        Sb.AppendLine("Content-Type: text/html; charset=UTF-8")
        Sb.AppendLine("Content-Transfer-Encoding: 7bit")
        Sb.AppendLine()
        Sb.AppendLine(Body)
        ' This blank line ends the body part. Attachment parts then follow their delimiters
        ' directly, without extra blank lines.
        Sb.AppendLine()

        ' Agregar Archivos adjuntos
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
            For Each Filepath In AttachFileList
                ' No existence check. A missing file throws, and the send is reported as failed.
                Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                Sb.AppendLine("--" & Boundary)
                Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                Sb.AppendLine("Content-Transfer-Encoding: base64")
                Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                Sb.AppendLine()
                Sb.AppendLine(base64FileContent)
            Next
        End If

        ' The closing delimiter is written even when there are no attachments, so the message
        ' always has exactly one text part plus one part per file.
        Sb.AppendLine("--" & Boundary & "--")

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        ' Base64url conversion as in the other builders.
        Return New Message With {.Raw = msg}
    End Function

    'Send mensaje con archivos's adjuntos y copia (cc)
    Private Function CreateMessageWithAttachment(SenderEmail As String, SenderDisplayName As String, Emails As List(Of String), EmailsCC As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As Message

        ' Same layout as the four-argument version, plus a From header with an address and an
        ' optional Cc header.
        Dim Boundary As String = "====Boundary" & Guid.NewGuid().ToString.Replace("-", "") & "===="
        Dim Sb As New StringBuilder

        Sb.AppendLine("MIME-Version: 1.0")
        Sb.AppendLine("Content-Type: multipart/mixed; boundary=""" & Boundary & """")

        Sb.AppendLine($"From: {SenderDisplayName} <{SenderEmail}>")
        Sb.AppendLine("To: " & String.Join(", ", Emails))

        ' Both Nothing and an empty list omit the Cc header entirely, instead of writing it with
        ' no value.
        If EmailsCC IsNot Nothing AndAlso EmailsCC.Any() Then
            Sb.AppendLine("Cc: " & String.Join(", ", EmailsCC))
        End If

        Sb.AppendLine("Subject: " & Subject)
        Sb.AppendLine()
        Sb.AppendLine("--" & Boundary)
        Sb.AppendLine("Content-Type: text/html; charset=UTF-8")
        Sb.AppendLine("Content-Transfer-Encoding: 7bit")
        Sb.AppendLine()
        Sb.AppendLine(Body)
        Sb.AppendLine()

        ' Agregar Archivos adjuntos
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
            For Each Filepath In AttachFileList
                ' No existence check. A missing file throws, and the send is reported as failed.
                Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                Sb.AppendLine("--" & Boundary)
                Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                Sb.AppendLine("Content-Transfer-Encoding: base64")
                Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                Sb.AppendLine()
                Sb.AppendLine(base64FileContent)
            Next
        End If

        ' Closing delimiter after the last part.
        Sb.AppendLine("--" & Boundary & "--")

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        ' Base64url conversion as in the other builders.
        Return New Message With {.Raw = msg}
    End Function

    'Send mail con archivos adjuntos y un nivel mas de copia (cc)
    Private Function CreateMessageWithAttachment(Emails As List(Of String), EmailsCC As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As Message

        ' Same as the four-argument version with an optional Cc header added. There is still no
        ' From header.
        Dim Boundary As String = "====Boundary" & Guid.NewGuid().ToString.Replace("-", "") & "===="
        Dim Sb As New StringBuilder

        Sb.AppendLine("MIME-Version: 1.0")
        Sb.AppendLine("Content-Type: multipart/mixed; boundary=""" & Boundary & """")
        Sb.Append("To: ")
        Sb.AppendLine(String.Join(", ", Emails))
        ' Cc is written only for a non-empty list.
        If EmailsCC IsNot Nothing AndAlso EmailsCC.Any() Then
            Sb.Append("Cc: ")
            Sb.AppendLine(String.Join(", ", EmailsCC))
        End If
        Sb.AppendLine($"Subject: {Subject}")
        Sb.AppendLine()
        Sb.AppendLine("--" & Boundary)
        Sb.AppendLine("Content-Type: text/html; charset=UTF-8")
        Sb.AppendLine("Content-Transfer-Encoding: 7bit")
        Sb.AppendLine()
        Sb.AppendLine(Body)
        Sb.AppendLine()

        ' Agregar Archivos adjuntos
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
            For Each Filepath In AttachFileList
                ' No existence check. A missing file throws, and the send is reported as failed.
                Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                Sb.AppendLine("--" & Boundary)
                Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                Sb.AppendLine("Content-Transfer-Encoding: base64")
                Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                Sb.AppendLine()
                Sb.AppendLine(base64FileContent)
            Next
        End If

        ' Closing delimiter after the last part.
        Sb.AppendLine("--" & Boundary & "--")

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        Return New Message With {.Raw = msg}
    End Function
    ''' <summary>
    ''' From carries only the display name, with no address. Unlike the other builders, each part
    ''' here is followed by a delimiter instead of preceded by one, so every attachment's headers
    ''' start right after the previous delimiter.
    ''' </summary>
    Private Function CreateMessageWithAttachment(DisplayName As String, Emails As List(Of String), Subject As String, Body As String, AttachFileList As List(Of String)) As Message

        Dim Boundary As String = "====Boundary" & Guid.NewGuid().ToString.Replace("-", "") & "===="
        Dim Sb As New StringBuilder

        Sb.AppendLine("To: " & String.Join(", ", Emails))
        Sb.AppendLine($"From: {DisplayName}")
        Sb.AppendLine($"Subject: {Subject}")
        Sb.AppendLine($"Content-Type: multipart/mixed; boundary=""{Boundary}""")
        Sb.AppendLine("MIME-Version: 1.0")
        Sb.AppendLine()
        Sb.AppendLine("--" & Boundary)
        Sb.AppendLine("Content-Type: text/html; charset=UTF-8")
        Sb.AppendLine("Content-Transfer-Encoding: 7bit")
        Sb.AppendLine()
        Sb.AppendLine(Body)
        ' Written even with no attachments. In that case the closing delimiter below follows this
        ' line directly.
        Sb.AppendLine("--" & Boundary)
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
            For Each Filepath In AttachFileList
                ' No existence check. A missing file throws, and the send is reported as failed.
                Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                Sb.AppendLine("Content-Transfer-Encoding: base64")
                Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                Sb.AppendLine()
                Sb.AppendLine(base64FileContent)
                ' Delimiter after each attachment. The last one is followed by the closing
                ' delimiter, giving "--B" and then "--B--" on consecutive lines.
                Sb.AppendLine("--" & Boundary)
            Next

        End If

        ' Closing delimiter, written in every case.
        Sb.AppendLine("--" & Boundary & "--")

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        ' Base64url conversion as in the other builders.
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' HTML-only single part with no MIME-Version, priority or transfer-encoding headers. The
    ''' single-recipient SendMail wraps its one address in a list before calling this.
    ''' </summary>
    Private Function CreateMessageWithoutAttachment(FromEmail As String, DisplayName As String, Emails As List(Of String), Subject As String, Body As String) As Message
        Dim Sb As New StringBuilder

        Sb.AppendLine("To: " & String.Join(", ", Emails))
        Sb.AppendLine($"From: {DisplayName} <{FromEmail}>")
        Sb.AppendLine("Subject: " & Subject)
        Sb.AppendLine("Content-Type: text/html; charset=utf-8")
        Sb.AppendLine()
        Sb.AppendLine(Body)

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")

        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Priority headers are written only when HighPriority is True. Attachment paths that do not
    ''' exist are skipped, unlike in the list-based builders, which throw on them.
    ''' </summary>
    Private Function CreateMessage(FromEmail As String, DisplayName As String, Emails As List(Of String), Subject As String, Body As String, UseHTML As Boolean, HighPriority As Boolean, AttachFileList() As String) As Message
        Dim Sb As New StringBuilder

        Sb.AppendLine("To: " & String.Join(", ", Emails))
        Sb.AppendLine($"From: {DisplayName} <{FromEmail}>")
        Sb.AppendLine("Subject: " & Subject)

        If HighPriority Then
            Sb.AppendLine("X-Priority: 1")
            Sb.AppendLine("X-MSMail-Priority: High")
            Sb.AppendLine("Importance: High")
        End If

        Sb.AppendLine("MIME-Version: 1.0")

        ' The branch depends on the array having entries, not on the files existing. If every path
        ' is missing, the result is multipart with only the body part.
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
            ' The boundary is "boundary_" plus 32 hex digits, as in the display-name builder.
            Dim Boundary As String = "boundary_" & Guid.NewGuid().ToString("N")
            Sb.AppendLine($"Content-Type: multipart/mixed; boundary=""{Boundary}""")
            Sb.AppendLine()
            Sb.AppendLine($"--{Boundary}")
            Sb.AppendLine($"Content-Type: {If(UseHTML, "text/html", "text/plain")}; charset=utf-8")
            Sb.AppendLine("Content-Transfer-Encoding: 7bit")
            Sb.AppendLine()
            Sb.AppendLine(Body)

            For Each Filepath In AttachFileList
                ' Skips missing files silently, so the send can succeed with fewer attachments
                ' than requested.
                If System.IO.File.Exists(Filepath) Then
                    Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                    Sb.AppendLine()
                    Sb.AppendLine($"--{Boundary}")
                    Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                    Sb.AppendLine("Content-Transfer-Encoding: base64")
                    Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                    Sb.AppendLine()
                    Sb.AppendLine(base64FileContent)
                End If
            Next

            Sb.AppendLine()
            ' Closing delimiter after the last part that was written.
            Sb.AppendLine($"--{Boundary}--")
        Else
            ' Single-part branch. Unlike the nine-argument builder, it also writes a 7bit
            ' transfer-encoding header.
            Sb.AppendLine($"Content-Type: {If(UseHTML, "text/html", "text/plain")}; charset=utf-8")
            Sb.AppendLine("Content-Transfer-Encoding: 7bit")
            Sb.AppendLine()
            Sb.AppendLine(Body)
        End If

        ' Base64url conversion as in the other builders.
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        Return New Message With {.Raw = msg}
    End Function

    ''' <summary>
    ''' Agrega la función de enviar corres con posibles adjuntos y posibles receptores de Coarbon Copy.
    ''' </summary>
    ''' <param name="FromEmail"></param>
    ''' <param name="DisplayName"></param>
    ''' <param name="Emails"></param>
    ''' <param name="Subject"></param>
    ''' <param name="Body"></param>
    ''' <param name="UseHTML"></param>
    ''' <param name="HighPriority"></param>
    ''' <param name="AttachFileList"></param>
    ''' <param name="EmailsCc"></param>
    ''' <returns></returns>
    Private Function CreateMessage(FromEmail As String, DisplayName As String, Emails As List(Of String), Subject As String, Body As String, UseHTML As Boolean, HighPriority As Boolean, AttachFileList As List(Of String), EmailsCc As List(Of String)) As Message
        ' Cc is written before From here. Header order has no effect on delivery, but every header
        ' must still come before the blank line.
        Dim Sb As New StringBuilder

        Sb.AppendLine("To: " & String.Join(", ", Emails))
        ' A Nothing or empty Cc list omits the Cc header. Callers that turn Nothing into an empty
        ' list get the same result.
        If EmailsCc IsNot Nothing AndAlso EmailsCc.Any() Then
            Sb.AppendLine("Cc: " & String.Join(", ", EmailsCc))
        End If
        Sb.AppendLine($"From: {DisplayName} <{FromEmail}>")
        Sb.AppendLine("Subject: " & Subject)

        If HighPriority Then
            Sb.AppendLine("X-Priority: 1")
            Sb.AppendLine("X-MSMail-Priority: High")
            Sb.AppendLine("Importance: High")
        End If

        Sb.AppendLine("MIME-Version: 1.0")
        ' The multipart branch is taken only for a non-empty list. Nothing and an empty list both
        ' give a single-part message.
        If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then

            Dim Boundary As String = "boundary_" & Guid.NewGuid().ToString("N")
            Sb.AppendLine($"Content-Type: multipart/mixed; boundary=""{Boundary}""")
            Sb.AppendLine()
            Sb.AppendLine($"--{Boundary}")
            Sb.AppendLine($"Content-Type: {If(UseHTML, "text/html", "text/plain")}; charset=utf-8")
            Sb.AppendLine("Content-Transfer-Encoding: 7bit")
            Sb.AppendLine()
            Sb.AppendLine(Body)

            If AttachFileList IsNot Nothing AndAlso AttachFileList.Any() Then
                For Each Filepath In AttachFileList
                    ' No existence check. A missing file makes ReadAllBytes throw, SendMail
                    ' reports the error, and no mail is sent.
                    Dim base64FileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Filepath))
                    Sb.AppendLine()
                    Sb.AppendLine($"--{Boundary}")
                    Sb.AppendLine("Content-Type: application/octet-stream; name=""" & System.IO.Path.GetFileName(Filepath) & """")
                    Sb.AppendLine("Content-Transfer-Encoding: base64")
                    Sb.AppendLine($"Content-Disposition: attachment; filename=""{System.IO.Path.GetFileName(Filepath)}""")
                    Sb.AppendLine()
                    Sb.AppendLine(base64FileContent)
                Next
            End If

            Sb.AppendLine()
            ' Closing delimiter after the last attachment.
            Sb.AppendLine($"--{Boundary}--")
        Else
            ' Single-part branch without a transfer-encoding header, otherwise the same layout as
            ' the eight-argument builder's plain branch.
            Sb.AppendLine($"Content-Type: {If(UseHTML, "text/html", "text/plain")}; charset=utf-8")
            Sb.AppendLine()
            Sb.AppendLine(Body)
        End If

        'Convertir el mensaje a Base64Url
        Dim msg As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sb.ToString())).Replace("+", "-").Replace("/", "_").Replace("=", "")
        ' Raw holds the base64url text, which the calling SendMail passes to Users.Messages.Send.
        Return New Message With {.Raw = msg}
    End Function

End Class
