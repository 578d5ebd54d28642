// Stand-in for the Gmail API client library (Google.Apis.Gmail.v1, not served): only the members the project calls; Send stores the raw message as a .eml under $MINETRA_OUT/gmail.
using System;
using System.IO;
using Google.Apis.Services;

namespace Google.Apis.Gmail.v1
{
    /// <summary>
    /// Only Users.Messages.Send(...).Execute is modelled, and it writes the decoded message to a
    /// local file instead of sending it.
    /// </summary>
    public class GmailService
    {
        public GmailService(BaseClientService.Initializer initializer)
        {
            Users = new UsersResource(initializer);
        }

        public UsersResource Users { get; }

        public static class Scope
        {
            public const string GmailSend = "https://www.googleapis.com/auth/gmail.send";
        }
    }

    public class UsersResource
    {
        public UsersResource(BaseClientService.Initializer initializer)
        {
            Messages = new MessagesResource(initializer);
        }

        public MessagesResource Messages { get; }

        public class MessagesResource
        {
            readonly BaseClientService.Initializer initializer;

            public MessagesResource(BaseClientService.Initializer initializer)
            {
                this.initializer = initializer;
            }

            /// <summary>
            /// userId is ignored here; the real library puts it in the request path.
            /// </summary>
            public SendRequest Send(Data.Message body, string userId) => new SendRequest(initializer, body);

            public class SendRequest
            {
                readonly BaseClientService.Initializer initializer;
                readonly Data.Message body;

                public SendRequest(BaseClientService.Initializer initializer, Data.Message body)
                {
                    this.initializer = initializer;
                    this.body = body;
                }

                public Data.Message Execute()
                {
                    if (initializer.HttpClientInitializer == null) throw new InvalidOperationException("Request had invalid authentication credentials.");
                    var raw = body.Raw.Replace('-', '+').Replace('_', '/');
                    var folder = Path.Combine(Environment.GetEnvironmentVariable("MINETRA_OUT") ?? "/tmp/minetra/out", "gmail");
                    Directory.CreateDirectory(folder);
                    File.WriteAllBytes(Path.Combine(folder, $"{DateTime.Now:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.eml"), Convert.FromBase64String(raw.PadRight(raw.Length + (4 - raw.Length % 4) % 4, '=')));
                    return body;
                }
            }
        }
    }
}

namespace Google.Apis.Gmail.v1.Data
{
    public class Message
    {
        public string Raw { get; set; }
    }
}
