// Stand-in for Outlook's automation object (ProgId Outlook.Application, found by CreateObject in the program's folder): a mail item's Send stores the message under $MINETRA_OUT/outlook.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace Outlook
{
    /// <summary>
    /// CreateItem ignores its item type and returns a MailItem, unlike Outlook, and Attachments.Add
    /// only records the path.
    /// </summary>
    [ProgId("Outlook.Application")]
    public class Application
    {
        public MailItem CreateItem(int itemType) => new MailItem();
    }

    public class MailItem
    {
        public string To { get; set; }
        public string CC { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public Attachments Attachments { get; } = new Attachments();

        public void Send()
        {
            var folder = Path.Combine(Environment.GetEnvironmentVariable("MINETRA_OUT") ?? "/tmp/minetra/out", "outlook");
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, $"{DateTime.Now:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.txt"),
                $"To: {To}\r\nCC: {CC}\r\nSubject: {Subject}\r\nAttachments: {string.Join("; ", Attachments.Files)}\r\n\r\n{Body}");
        }
    }

    public class Attachments
    {
        public List<string> Files { get; } = new List<string>();

        public void Add(string source)
        {
            if (!File.Exists(source)) throw new FileNotFoundException("Cannot find this file.", source);
            Files.Add(source);
        }
    }
}
