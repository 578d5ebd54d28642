Imports System.Collections.Specialized
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.EntityObjects

' Los correos llegan a los sustitutos de stubs/ (SMTP 2525, SendGrid 5090, Gmail y Outlook en el proceso) y se leen de MINETRA_OUT.
Public Class EmailTests
    ''' <summary>
    ''' Points at a local SQL Server on port 14330 holding the test database with dbCONFIG99; every
    ''' test that switches the sending method writes to it.
    ''' </summary>
    Const Cs = "Data Source=127.0.0.1,14330;Initial Catalog=T005;User ID=sa;Password=minetra;"
    ''' <summary>
    ''' The local substitutes write each received mail into this folder, one subfolder per service;
    ''' the environment variable overrides the default path.
    ''' </summary>
    Private ReadOnly Out As String = If(Environment.GetEnvironmentVariable("MINETRA_OUT"), "/tmp/minetra/out")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this GUID gives each test its own subject and
    ''' Recibidos ignores files left by other tests.
    ''' </summary>
    Private ReadOnly Asunto As String = "Prueba " & Guid.NewGuid.ToString("N")
    ''' <summary>
    ''' GetTempFileName creates an empty file that the constructor then fills, so the attachment
    ''' tests have a real path.
    ''' </summary>
    Private ReadOnly Adjunto As String = Path.GetTempFileName()

    Public Sub New()
        ' Only the Estuder connection and the SendGrid URL are set; code that reads
        ' SystemConnectionString would get Nothing here.
        [GLOBAL].CONFIG = New CLS_ConfigInfo With {.EstuderConnectionString = Cs, .SendGridApiUrl = "http://127.0.0.1:5090"}
        ' Accepts every server certificate for the whole process, so TLS connections to the local
        ' substitutes do not fail on certificate checks.
        Net.ServicePointManager.ServerCertificateValidationCallback = Function() True
        File.WriteAllText(Adjunto, "Factura")
    End Sub

    Private Sub Metodo(Nombre As String)
        ' Rewrites SendingMethod on every row of dbCONFIG99; tests in one xUnit class run one
        ' after another, so each test sees the method it set.
        SqlHelper.ExecuteNonQuery("UPDATE dbCONFIG99 SET SendingMethod = @Metodo", Cs, 30, New SqlParameter("@Metodo", Nombre))
    End Sub

    Private Function Recibidos(Servicio As String) As String()
        ' Reads every file in the service's subfolder and keeps those that contain this test's
        ' subject; a missing subfolder throws DirectoryNotFoundException.
        Return Directory.GetFiles(Path.Combine(Out, Servicio)).Select(AddressOf File.ReadAllText).Where(Function(x) x.Contains(Asunto)).ToArray()
    End Function

    <Theory, InlineData("SMTP", "smtp"), InlineData("SENDGRID", "sendgrid"), InlineData("GOOGLE", "gmail")>
    Sub SendEmailMessagePorCadaMetodo(Nombre As String, Servicio As String)
        Metodo(Nombre)
        ' Two To addresses and one copy go in a single call, so Single() proves that one mail was
        ' produced instead of one per recipient.
        CLS_Email.SendEmailMessage("127.0.0.1", 2525, "", "", "sistema@minetra.test", "Sistema", New List(Of String) From {"ana@minetra.test", "luis@minetra.test"}, Asunto, "<b>Hola</b>", True, True, New List(Of String) From {Adjunto}, False, New List(Of String) From {"jefe@minetra.test"})
        Dim Correo = Recibidos(Servicio).Single()
        ' The second recipient, the copy and the attachment name must all appear in that same
        ' stored mail.
        Assert.Contains("luis@minetra.test", Correo)
        Assert.Contains("jefe@minetra.test", Correo)
        Assert.Contains(Path.GetFileName(Adjunto), Correo)
    End Sub

    <Theory, InlineData("SMTP", "smtp"), InlineData("SENDGRID", "sendgrid"), InlineData("GOOGLE", "gmail")>
    Sub SendNotificationEmailAdjuntaInvitacion(Nombre As String, Servicio As String)
        Metodo(Nombre)
        ' The location holds a comma so its escaped form can be checked in the invitation;
        ' EnableSSL is True against the local SMTP port.
        CLS_Email.SendNotificationEmail("127.0.0.1", 2525, "", "", True, "sistema@minetra.test", "ana@minetra.test", "Sistema", Asunto, "Junta, sala" & vbLf & "Piso 2", Now, Now.AddHours(1), "Sala 1, piso 2")
        Dim Correo = Recibidos(Servicio).Single()
        ' El invite.ics va en base64; cada línea empieza con su propiedad y las comas van escapadas.
        Dim Ics = Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Match(Correo, "QkVHSU46VkNBTEVOREFS[A-Za-z0-9+/\r\n]*=*").Value.Replace(vbCr, "").Replace(vbLf, "")))
        Assert.Contains("Sala 1\, piso 2", Ics)
        ' The pattern demands uppercase letters or hyphens followed by ';' or ':', so a value
        ' broken onto its own line, such as 'Piso 2', would fail.
        Assert.All(Ics.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries), Sub(Linea) Assert.Matches("^[A-Z-]+[;:]", Linea))
    End Sub

    <Fact> Sub SendEmailBySendGridPorSmtpUnCorreoPorDestinatario()
        Metodo("SMTP")
        ' With SMTP selected, one To address and one copy address must come out as two stored
        ' mails.
        CLS_Email.SendEmailBySendGrid("127.0.0.1", 2525, "usuario", "clave", Asunto, "Hola", "sistema@minetra.test", "Sistema", New List(Of String) From {"ana@minetra.test"}, New List(Of String) From {"luis@minetra.test"}, Nothing)
        Assert.Equal(2, Recibidos("smtp").Length)
    End Sub

    <Fact> Sub SendEmailByOutlook()
        ' The copy list is Nothing, and the stored record must contain the attachment's full path.
        CLS_Email.SendEmailByOutlook(Asunto, "Hola", New List(Of String) From {"ana@minetra.test"}, Nothing, New List(Of String) From {Adjunto})
        Assert.Contains(Adjunto, Recibidos("outlook").Single())
    End Sub

    <Fact> Sub ValidaDirecciones()
        Assert.True(CLS_Email.IsValidEmailAddress("ana@minetra.test"))
        Assert.False(CLS_Email.IsValidEmailAddress("ana"))
        ' A server, a valid sender and one valid receiver pass; blanking only the sender must then
        ' fail.
        Dim Info As New CLS_EmailSenderInfo With {.SmtpServer = "127.0.0.1", .Sender = "sistema@minetra.test", .ReceiverList = New StringCollection From {"ana@minetra.test"}}
        Assert.True(New CLS_Email().IsValidForSend(Info))
        Info.Sender = ""
        Assert.False(New CLS_Email().IsValidForSend(Info))
    End Sub

    <Fact> Sub GoogleConfigYResultado()
        ' The configuration row supplies the Credentials and NameApp columns used to build the
        ' Google sender.
        Dim Config = CLS_EmailGoogle_BAL.GetConfigGoogle()
        Dim Google As New CLS_EmailGoogle_BAL(Config("Credentials"), Config("NameApp"))
        ' The result object carries Message and Sended; with empty credentials the last call must
        ' return Sended False instead of throwing.
        Assert.Equal("Correo enviado correctamente.", Google.SendMail("sistema@minetra.test", "Sistema", "ana@minetra.test", Asunto, "Hola", False, False).Message)
        Assert.True(Google.SendMail("Sistema", "ana@minetra.test", Asunto, "Hola").Sended)
        Assert.False(New CLS_EmailGoogle_BAL("", "").SendMail("Sistema", {"ana@minetra.test"}, Asunto, "Hola", False, False, {}).Sended)
    End Sub

    <Fact> Sub GooglePorDestinatarioLlevaElAdjuntoComoParte()
        Metodo("GOOGLE")
        ' Per-recipient sending is on, so two separate mails must arrive, each carrying the
        ' attachment.
        CLS_Email.SendEmailMessage("127.0.0.1", 2525, "", "", "sistema@minetra.test", "Sistema", {"ana@minetra.test", "luis@minetra.test"}, Asunto, "Hola", False, False, {Adjunto}, False, True)
        Dim Correos = Recibidos("gmail")
        Assert.Equal(2, Correos.Length)
        For Each Correo In Correos
            ' Splitting once at the first blank line isolates the header block, where the
            ' multipart/mixed content type must appear.
            Assert.Contains("multipart/mixed", Correo.Split({vbLf & vbLf}, 2, StringSplitOptions.None)(0))
            Assert.Contains($"filename=""{Path.GetFileName(Adjunto)}""", Correo)
        Next
    End Sub

    <Fact> Sub GoogleConCopiaYAdjuntos()
        Dim Google As New CLS_EmailGoogle_BAL(CLS_EmailGoogle_BAL.GetConfigGoogle()("Credentials"), "MINETRA")
        Dim Para As New List(Of String) From {"ana@minetra.test"}, Copia As New List(Of String) From {"jefe@minetra.test"}, Adjuntos As New List(Of String) From {Adjunto}
        ' Both overloads, with and without an explicit sender, must produce a Cc header and the
        ' attachment.
        Assert.True(Google.SendMail("sistema@minetra.test", "Sistema", Para, Copia, Asunto, "Hola", Adjuntos).Sended)
        Assert.True(Google.SendMail(Asunto, "Hola", Para, Copia, Adjuntos).Sended)
        Dim Correos = Recibidos("gmail")
        Assert.Equal(2, Correos.Length)
        For Each Correo In Correos
            Assert.Contains("Cc: jefe@minetra.test", Correo)
            Assert.Contains($"filename=""{Path.GetFileName(Adjunto)}""", Correo)
        Next
    End Sub

    <Fact> Sub GoogleEvaluadoresEnUnSoloTo()
        Dim Google As New CLS_EmailGoogle_BAL(CLS_EmailGoogle_BAL.GetConfigGoogle()("Credentials"), "MINETRA")
        ' Both addresses must share one To header in a single mail rather than producing two
        ' mails.
        Assert.True(Google.SendMail("Sistema", New List(Of String) From {"ana@minetra.test", "luis@minetra.test"}, Asunto, "Hola", New List(Of String)).Sended)
        Assert.Contains("To: ana@minetra.test, luis@minetra.test", Recibidos("gmail").Single())
    End Sub

    <Fact> Sub RemitenteEnBlanco()
        Metodo("SENDGRID")
        ' With SENDGRID selected, a blank server and sender must be rejected with the
        ' incomplete-parameters message.
        Assert.Contains("No recibí los parámetros completos", Assert.Throws(Of Exception)(Sub() CLS_Email.SendEmailMessage("", 0, "", "", "", "", "ana@minetra.test", Asunto, "Hola")).Message)
    End Sub

    <Fact> Sub DireccionEquivocada()
        Metodo("SMTP")
        ' An address without a domain must fail inside the SMTP sender, so the message starts with
        ' that class's method prefix.
        Assert.StartsWith("CLS_EmailSMTP_BAL.SendEmailMessage:", Assert.Throws(Of Exception)(Sub() CLS_Email.SendEmailMessage("127.0.0.1", 2525, "", "", "sistema@minetra.test", "", "ana", Asunto, "Hola")).Message)
    End Sub

    <Fact> Sub MetodoDesconocidoEsSmtp()
        Metodo("FAX")
        ' A SendingMethod text that matches no enum member must fall back to SMTP.
        Assert.Equal(CLS_ENUMERATORS.eEmailSendingMethod.SMTP, CLS_Email.GetEmailSendingMethod())
    End Sub

    <Fact> Sub AdjuntoInexistente()
        Metodo("SMTP")
        ' A missing attachment path must throw and leave no mail with this subject in the SMTP
        ' folder.
        Assert.Throws(Of Exception)(Sub() CLS_Email.SendEmailMessage("127.0.0.1", 2525, "", "", "sistema@minetra.test", "", "ana@minetra.test", Asunto, "Hola", False, False, New List(Of String) From {"/no/existe.pdf"}))
        Assert.Empty(Recibidos("smtp"))
    End Sub

    <Fact> Sub SqlHelperYTransaccion()
        ' A GUID in the table name keeps runs from colliding in the shared database.
        Dim Tabla = "TT" & Guid.NewGuid.ToString("N")
        SqlHelper.ExecuteNonQuery($"CREATE TABLE {Tabla} (Id INT PRIMARY KEY, Nombre NVARCHAR(50))", Cs)
        SqlHelper.ExecuteNonQuery($"INSERT INTO {Tabla} VALUES (1, @Nombre)", Cs, 30, New SqlParameter("@Nombre", "Ana"))
        Using Transaccion As New CLS_SqlCommandWithTransaction(Cs)
            Transaccion.ExecuteNonQuery($"UPDATE {Tabla} SET Nombre = 'Luis' WHERE Id = 1")
            ' The transaction's own uncommitted update is already visible to its next query.
            Assert.Equal("Luis", Transaccion.ExecuteScalar($"SELECT Nombre FROM {Tabla} WHERE Id = @Id", New SqlParameter("@Id", 1)))
            ' Rollback discards the update, which the first assertion after both blocks confirms.
            Transaccion.Rollback()
        End Using
        Using Transaccion As New CLS_SqlCommandWithTransaction(Cs)
            Transaccion.ExecuteNonQuery($"INSERT INTO {Tabla} VALUES (2, 'Eva')")
            ' The count includes the existing row plus the new uncommitted one, giving 2.
            Assert.Equal(2, Transaccion.ExecuteDatable($"SELECT * FROM {Tabla}").Rows.Count)
            Transaccion.Commit()
        End Using
        Assert.Equal("Ana", SqlHelper.ExecuteScalar($"SELECT Nombre FROM {Tabla} WHERE Id = 1", Cs))
        ' Row 2 is readable on a fresh connection only because the second transaction committed.
        Assert.Equal("Eva", SqlHelper.ExecuteDatatable($"SELECT Nombre FROM {Tabla} WHERE Id = @Id", Cs, New SqlParameter("@Id", 2)).Rows(0)(0))
    End Sub

End Class
