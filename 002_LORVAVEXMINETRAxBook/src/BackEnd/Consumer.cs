/*
 * ConsumeWS writes the request as JSON with DataContractJsonSerializer, posts it to
 * GLOBAL.CONFIG.CFDIServiceUrl and reads the JSON answer into the Response field, which
 * GetResponse returns. GetResponse gives null until a ConsumeWS call has finished, and each call
 * overwrites the earlier answer.
 */
using System.IO;
using System.Net;
using System.Runtime.Serialization.Json;
using System.Threading.Tasks;
using LORVAVEX.PROCNASA;
using LORVAVEX.MINETRA.BackEndCore.EntityObjects;
namespace LORVAVEX.MINETRA.BackEnd
{
    /// <summary>
    /// Cliente del servicio web de CFDI (GLOBAL.CONFIG.CFDIServiceUrl): envía la consulta en JSON y guarda la respuesta para GetResponse.
    /// </summary>
    public class Consumer
    {
        private ResponseCFDIWS Response;

        public async Task ConsumeWS(RequestCFDIWS Request)
        {
            var Body = new MemoryStream();
            new DataContractJsonSerializer(typeof(RequestCFDIWS)).WriteObject(Body, Request);
            using (var Client = new WebClient())
            {
                Client.Headers[HttpRequestHeader.ContentType] = "application/json";
                // WebClient uploads with POST by default; an HTTP error status throws
                // WebException, and Response keeps its old value.
                byte[] Answer = await Client.UploadDataTaskAsync(GLOBAL.CONFIG.CFDIServiceUrl, Body.ToArray());
                Response = (ResponseCFDIWS)new DataContractJsonSerializer(typeof(ResponseCFDIWS)).ReadObject(new MemoryStream(Answer));
            }
        }

        public ResponseCFDIWS GetResponse()
        {
            return Response;
        }
    }
}
