// Stand-in for the licence service (http://127.0.0.1:5092): it refuses every request, always, with 403 Forbidden.
using System.Net;
using System.Threading.Tasks;

static class LicenseService
{
    public static async Task Run()
    {
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:5092/");
        listener.Start();
        while (true)
        {
            var context = await listener.GetContextAsync();
            context.Response.StatusCode = 403;
            context.Response.Close();
        }
    }
}
