// Stand-in for an SMTP server (127.0.0.1:2525): EHLO/HELO, STARTTLS (self-signed certificate made at start), MAIL, RCPT, DATA, QUIT; stores each message as a .eml under $MINETRA_OUT/smtp.
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

static class SmtpReceiver
{
    public static async Task Run()
    {
        var folder = Path.Combine(Environment.GetEnvironmentVariable("MINETRA_OUT") ?? "/tmp/minetra/out", "smtp");
        Directory.CreateDirectory(folder);
        var request = new CertificateRequest("CN=127.0.0.1", RSA.Create(2048), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
        var certificate = X509CertificateLoader.LoadPkcs12(request.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1)).Export(X509ContentType.Pfx), null);
        var listener = new TcpListener(IPAddress.Loopback, 2525);
        listener.Start();
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(() => Serve(client, certificate, folder));
        }
    }

    static async Task Serve(TcpClient client, X509Certificate2 certificate, string folder)
    {
        using var _ = client;
        Stream stream = client.GetStream();
        var reader = new StreamReader(stream, Encoding.Latin1);
        var writer = new StreamWriter(stream, Encoding.Latin1) { NewLine = "\r\n", AutoFlush = true };
        await writer.WriteLineAsync("220 127.0.0.1 SMTP");
        string line;
        while ((line = await reader.ReadLineAsync()) != null)
        {
            switch (line.Split(' ')[0].ToUpperInvariant())
            {
                case "EHLO":
                    await writer.WriteLineAsync(stream is SslStream ? "250 127.0.0.1" : "250-127.0.0.1\r\n250 STARTTLS");
                    break;
                case "STARTTLS":
                    await writer.WriteLineAsync("220 Ready to start TLS");
                    // Mono's SmtpClient offers only TLS 1.0, which OpenSSL 3 accepts only at security level 0, as AllowNoEncryption sets.
                    var tls = new SslStream(stream, false, null, null, EncryptionPolicy.AllowNoEncryption);
                    await tls.AuthenticateAsServerAsync(certificate);
                    stream = tls;
                    reader = new StreamReader(stream, Encoding.Latin1);
                    writer = new StreamWriter(stream, Encoding.Latin1) { NewLine = "\r\n", AutoFlush = true };
                    break;
                // DATA is accepted even if no MAIL or RCPT came before it, where a real SMTP
                // server answers 503.
                case "DATA":
                    await writer.WriteLineAsync("354 End data with <CR><LF>.<CR><LF>");
                    var message = new StringBuilder();
                    while ((line = await reader.ReadLineAsync()) is not null and not ".")
                        message.Append(line.StartsWith('.') ? line[1..] : line).Append("\r\n");
                    File.WriteAllText(Path.Combine(folder, $"{DateTime.Now:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.eml"), message.ToString(), Encoding.Latin1);
                    await writer.WriteLineAsync("250 OK");
                    break;
                case "QUIT":
                    await writer.WriteLineAsync("221 Bye");
                    return;
                // MAIL, RCPT, RSET and any unknown command all get 250 OK here, unlike a real SMTP
                // server, which answers 500 or 502 to unknown commands.
                default:
                    await writer.WriteLineAsync("250 OK");
                    break;
            }
        }
    }
}
