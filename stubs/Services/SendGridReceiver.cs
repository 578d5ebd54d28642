// Stand-in for the SendGrid Web API (http://127.0.0.1:5090): POST /v3/mail/send with a Bearer key stores the JSON body under $MINETRA_OUT/sendgrid and answers 202.
using System.Net;

static class SendGridReceiver
{
    public static async Task Run()
    {
        var folder = Path.Combine(Environment.GetEnvironmentVariable("MINETRA_OUT") ?? "/tmp/minetra/out", "sendgrid");
        Directory.CreateDirectory(folder);
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:5090/");
        listener.Start();
        while (true)
        {
            var context = await listener.GetContextAsync();
            var request = context.Request;
            if (request.HttpMethod != "POST" || request.Url!.AbsolutePath != "/v3/mail/send")
                context.Response.StatusCode = 404;
            else if (request.Headers["Authorization"]?.StartsWith("Bearer ") != true)
                context.Response.StatusCode = 401;
            else
            {
                // Any key after "Bearer " is accepted and the body is stored without checking it,
                // unlike SendGrid, which rejects unknown keys and malformed payloads.
                using (var file = File.Create(Path.Combine(folder, $"{DateTime.Now:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.json")))
                    await request.InputStream.CopyToAsync(file);
                context.Response.StatusCode = 202;
            }
            context.Response.Close();
        }
    }
}
