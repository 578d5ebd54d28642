namespace LORVAVEX.MINETRA.BackEndCore.EntityObjects
{
    /// <summary>
    /// Consulta al servicio web de CFDI: la serie del comprobante, el tipo de respuesta y la versión de CFDI.
    /// </summary>
    public class RequestCFDIWS
    {
        public string Serie { get; set; }
        public string Tipoc { get; set; }
        public string VERSION { get; set; }
    }

    /// <summary>
    /// Respuesta del servicio web de CFDI: estado, sello y XML del comprobante.
    /// </summary>
    public class ResponseCFDIWS
    {
        public string status { get; set; }
        public string sello { get; set; }
        public string xmlresp { get; set; }
    }
}
