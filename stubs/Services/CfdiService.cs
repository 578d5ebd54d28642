// Stand-in for the CFDI web service (http://127.0.0.1:5091): it looks the requested Serie up among the CFDI XML files in cfdi/ beside this file and answers status, seal and XML.
// A CFDI in a subfolder of cfdi/ has that folder's name as its status (cfdi/ELIMINADO/ holds deleted ones); the others are "Vigente".
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;
using System.Text.Json;
using System.Threading.Tasks;
using System.Xml.Linq;

static class CfdiService
{
    static string Source([CallerFilePath] string path = "") => path;

    public static async Task Run()
    {
        var folder = Path.Combine(Path.GetDirectoryName(Source()), "cfdi");
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:5091/");
        listener.Start();
        while (true)
        {
            var context = await listener.GetContextAsync();
            var serie = (await JsonSerializer.DeserializeAsync<JsonElement>(context.Request.InputStream)).GetProperty("Serie").GetString();
            var (file, cfdi) = Directory.GetFiles(folder, "*.xml", SearchOption.AllDirectories).Select(f => (f, XDocument.Load(f).Root)).FirstOrDefault(c => (string)c.Root.Attribute("Serie") == serie);
            var answer = cfdi == null
                ? new { status = "NO ENCONTRADO", sello = "", xmlresp = "" }
                : new { status = Path.GetDirectoryName(file) == folder ? "Vigente" : Path.GetFileName(Path.GetDirectoryName(file)), sello = (string)cfdi.Attribute("Sello"), xmlresp = cfdi.ToString() };
            await JsonSerializer.SerializeAsync(context.Response.OutputStream, answer);
            context.Response.Close();
        }
    }
}
