using System;
using System.Windows.Forms;
using System.Linq;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.VisualBasic;
using System.Collections;
using System.Data.SqlClient;
using System.Xml.Linq;

using LORVAVEX.MINETRA.BackEndCore.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks;

using LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.DefaultBooks;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL;
using LORVAVEX.MINETRA.WinForms.eBook;

using LORVAVEX.MINETRA.BackEnd;
 

namespace LORVAVEX.MINETRA.xBook
{
    public partial class xBook
    {
        /// <summary>
        /// Book vtas renta variable, vigente de sociedad de inversión
        /// </summary>
        private static bool GSM_VentasRentaVariable_PeriodoMoneda(dynamic Book, dynamic sender)
        {

            try
            {
                if (Book.BookHeaderXtraUserControlPrincipal.objDocumentUI != null)
                {

                    string Periodo = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("FrecuenciaClcul").ToString().Trim();
                    string Moneda = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue("Moneda").ToString().Trim();

                    // The master book is taken as two parents up from the sender; the period and
                    // currency are copied into its header.
                    dynamic book_master = sender.Parent.Parent;
                    if (book_master != null)
                    {
                        book_master.objDocumentUI.WriteinHeaderField("PeriodoVentas", ref Periodo);//agrego la variable de sesión al objdocumentui;
                        book_master.objDocumentUI.WriteinHeaderField("MonedaDeVentas", ref Moneda);
                    }

                }

                // This always returns false, even after the copy succeeds.
                return false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("GSM_VentasRentaVariable_PeriodoMoneda: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book globales. Habilita o deshabilita campos según el estado del checkbox.
        /// </summary>
        private static bool HabilitarDeshabilitarCampos(dynamic book, dynamic sender)
        {
            try
            {
                if (sender != null && sender.Field != null && !String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters))
                {
                    string[] param = sender.Field.FunctionInParameters.Split(new string[] { ";" }, StringSplitOptions.RemoveEmptyEntries);

                    //Habilitar/Deshabilitar controles si son checkbox
                    if (sender.GetType().Name == "CTRL_CheckBox" && sender.Editor != null && sender.Editor.GetType().Name == "CheckEdit")
                    {
                        foreach (string field in param)
                        {
                            bool Habilitar = true;
                            // Names are upper-cased here, so EnableField receives them in upper
                            // case.
                            string Campo = field.Trim().ToUpper();
                            // A leading '!' inverts the field: with the box checked it is
                            // disabled, with the box unchecked it is enabled. e.g. "A;!B" checked
                            // enables A and disables B.
                            if (Campo.Contains("!"))
                            {
                                Habilitar = false;
                                Campo = Campo.Replace("!", "");
                            }

                            if (sender.Editor.Checked)
                            {
                                book.objDocumentUI.EnableField(ref Campo, ref Habilitar);
                            }
                            else
                            {
                                book.objDocumentUI.EnableField(ref Campo, !Habilitar);
                            }
                        }
                    }
                }

                // This returns true even when the sender is not a checkbox or has no parameters.
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("HabilitarDeshabilitarCampos: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
        }

        /// <summary>
        /// Field globales campo folio, vigente. la validacion debe estar completa.
        /// </summary>
        private static bool Regex_(dynamic sender)
        {
            try
            {
                if (sender != null && sender.Field != null && !String.IsNullOrWhiteSpace(sender.Field.FunctionInParameters))
                {
                    string expression = sender.Field.FunctionInParameters.Trim();
                    string input = sender.Editor.Text.Trim();

                    // An empty or blank field always passes; only a typed value is checked.
                    if (!String.IsNullOrWhiteSpace(input))
                    {
                        string msg = string.Empty;

                        Match m = Regex.Match(expression, @"\[msg=(.*)\]", System.Text.RegularExpressions.RegexOptions.Singleline);
                        if (m != null && m.Success)
                        {
                            // "[msg=" is 5 characters and "]" is 1, so Substring(5, Length - 6)
                            // keeps only the text between them, e.g. "[msg=Bad]" gives "Bad". The
                            // greedy ".*" runs up to the last ']' in the parameter string.
                            msg = m.Value.Trim().Substring(5, m.Length - 6);
                            // The message block is removed so that only the pattern is left for
                            // IsMatch.
                            expression = expression.Replace(m.Value, "");
                        }
                        else
                        {
                            msg = String.Format("El valor del campo no es válido. No cumple con el patrón especificado: {0}", expression);
                        }

                        bool valida = true;

                        try
                        {
                            // The pattern comes from field configuration, so a malformed one is
                            // reported apart from a failed match and also blocks the field.
                            valida = Regex.IsMatch(input, expression);
                        }
                        catch (Exception ex)
                        {
                            Interaction.MsgBox(String.Format("Error en el patrón de validación: {0}", ex.Message), MsgBoxStyle.OkOnly);
                            return false;
                        }


                        if (!valida)
                        {
                            Interaction.MsgBox(msg, MsgBoxStyle.OkOnly);
                            // Focus goes back to the field so the user corrects it before moving
                            // on.
                            sender.Focus();
                            return false;
                        }

                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Regex: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Method to consume CurrenXML Resolution_01 de garberex method web service.
        /// </summary>
        /// <returns>Boolean</returns>
        private async static Task<bool> GarberexConsultSF(dynamic Book, dynamic Sender)
        {
            try
            {
                string strArchivo = Sender.Field.FunctionInParameters.Split(';')[0] + "_20.xml";
                string strTipo = Sender.Field.FunctionInParameters.Split(';')[1];
                // Each call splits FunctionInParameters on ';' again and reads slots 0, 1 and 2 as
                // file-name stem, book type and the header field that holds the series, so the
                // parameter string must carry at least three entries or this throws and the catch
                // shows the message.
                string strNumserie = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue(Sender.Field.FunctionInParameters.Split(';')[2]).ToString().Trim();
                string xmlResponse = string.Empty;
                Consumer consumer = new Consumer();
               
                //trae info del emisor para verificar si pone version 4.0
                BackEndGeneric backEndGeneric = new BackEndGeneric(FwGlobals.g_objAppManager);
                DataTable dttemisor = backEndGeneric.GetCatalogData("eClient", "EsEmiFact=1");
                // Only the first row is read, so the catalog must hold at least one client with
                // EsEmiFact=1 or Rows[0] throws; a '-' in its regime key selects version 4.0,
                // anything else 3.3.
                if (dttemisor.Rows[0]["CveSATRegimenFiscal"].ToString().Contains('-'))
                {
                    await consumer.ConsumeWS(new RequestCFDIWS { Serie = strNumserie, Tipoc = "xml", VERSION = "4.0" });
                }
                else
                {
                    await consumer.ConsumeWS(new RequestCFDIWS { Serie = strNumserie, Tipoc = "xml", VERSION = "3.3" });
                }// fin  trae info del emisor para verificar si pone vesion 4.0
                
                string validacion = string.Empty;
                var serviceResponse = consumer.GetResponse();
                // Any of these status codes ends the fetch as "error", whether or not a seal came
                // back.
                if ((serviceResponse.status.IndexOf("MULTIPLE") >= 0 || ((serviceResponse.status.IndexOf("TICK-10008") >= 0 || serviceResponse.status.IndexOf("TICK-10001") >= 0) || (serviceResponse.status.IndexOf("TICK-10005") >= 0 || serviceResponse.status.IndexOf("TICK-10003") >= 0))) || (serviceResponse.status.IndexOf("TICK-10010") >= 0 || serviceResponse.status.IndexOf("TICK-10015") >= 0))
                {
                    MessageBox.Show($"Comunicarse a LORVAVEX MINETRA al ext 310 para verificar el status del error. \n\n STATUS={serviceResponse.status}");
                    xmlResponse = "error";
                }
                else
                {
                    if (!string.IsNullOrEmpty(serviceResponse.sello))
                    {
                        validacion = serviceResponse.status;
                        // validacion takes the status, so a seal whose status is empty, still
                        // running, pending or false is "error"; otherwise the XML is kept unless
                        // the CFDI was deleted.
                        if (validacion == string.Empty || validacion.Contains("En Curso") || validacion.Contains("Pendiente de ejecutar") || validacion.Contains("False"))
                        {
                            xmlResponse = "error";
                        }
                        else
                        {
                            if (validacion.Contains("ELIMINADO"))
                            {
                                xmlResponse = "error";
                            }
                            else
                            {
                                xmlResponse = serviceResponse.xmlresp;
                            }
                        }

                    }
                }
                string strRuta = "";
                // Unknown types fall back to the receptor sales folder, the same as "V".
                switch (strTipo)
                {
                    case "V":
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasReceptor");
                        break;
                    case "C":
                        strRuta = Book.ParameterGeneralValue("ARCHBookCompras");
                        break;
                    case "E":
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasEmisor");
                        break;
                    default:
                        strRuta = Book.ParameterGeneralValue("ARCHBookVentasReceptor");
                        break;
                }
                // The target folder is created if missing, so a new parameter path works the first
                // time it is used.
                if (!Directory.Exists(strRuta))
                    Directory.CreateDirectory(strRuta);

                // On "error" or an empty response, nothing is written and the files from any
                // earlier fetch are removed, so no stale XML stays beside the document.
                if (!(string.IsNullOrWhiteSpace(xmlResponse) || xmlResponse == "error"))
                {
                    var file = System.IO.Path.Combine(strRuta, strArchivo);
                        // The XML declaration is written first and the raw response is appended
                        // after it, so the response is expected without its own declaration.
                        File.WriteAllText(file, "<?xml version=" + @"""1.0"" encoding=""UTF-8""?>" + System.Environment.NewLine);
                        // Save the raw response
                        File.AppendAllText(file, xmlResponse);
                    

                }
                else
                {
                    // Both "20.xml" and "_20.xml" names are removed because the stamp file name
                    // may or may not already end in an underscore.
                    string nombreSello = Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.RawFieldsHeader["IdComprobanteSF"].Field.Stamp.FileName;
                    string archivoXml =
                       System.IO.Path.Combine(strRuta, nombreSello + "20.xml");
                    string archivoXmlConGuion =
                       System.IO.Path.Combine(strRuta, nombreSello + "_20.xml");
                    if (System.IO.File.Exists(archivoXml))
                        System.IO.File.Delete(archivoXml);
                    if (System.IO.File.Exists(archivoXmlConGuion))
                        System.IO.File.Delete(archivoXmlConGuion);
                    return true;
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Graba Cliente desde la venta de eBook
        /// </summary>
        static void grabaCliente(dynamic Book)
        {
            try
            {
                string rfcCliente = Book.objDocumentUI.GetFieldValue("RFC").ToString().Trim();
                Client objCliente = new Client();
                // A client whose RFC already exists is left untouched, so the ledger account is
                // only created once.
                if (objCliente.ClientExists(rfcCliente))
                {
                    return;
                }

                CLS_ClientInfo objInfo = new CLS_ClientInfo();
                objInfo.Id = 0;
                objInfo.CveCtaContable = "";
                objInfo.RFC = Book.objDocumentUI.GetFieldValue("RFC").ToString().Trim();
                objInfo.RazonSocial = Book.objDocumentUI.GetFieldValue("RazonSocial").ToString().Trim();
                objInfo.NombreComercial = Book.objDocumentUI.GetFieldValue("NombreComercial").ToString().Trim();
                objInfo.Calle = Book.objDocumentUI.GetFieldValue("Calle").ToString().Trim();
                objInfo.NoInterior = Book.objDocumentUI.GetFieldValue("NoInterior").ToString().Trim();
                objInfo.NoExterior = Book.objDocumentUI.GetFieldValue("NoExterior").ToString().Trim();
                objInfo.Colonia = Book.objDocumentUI.GetFieldValue("Colonia").ToString().Trim();
                objInfo.Municipio = Book.objDocumentUI.GetFieldValue("Municipio").ToString().Trim();
                objInfo.Estado = Book.objDocumentUI.GetFieldValue("Estado").ToString().Trim();
                objInfo.Pais = Book.objDocumentUI.GetFieldValue("Pais").ToString().Trim();
                objInfo.CodigoPostal = Book.objDocumentUI.GetFieldValue("CodigoPostal").ToString().Trim();
                objInfo.NumRegIdTrib = "";
                objInfo.UsoCFDI = "G03";
                objInfo.RegimenFiscalReceptor = Book.objDocumentUI.GetFieldValue("RegimenFiscalReceptor").ToString().Trim();
                // The first save must come before the account is created, because the new Id
                // becomes the num_doc that the eClient dataset is filtered on.
                objInfo.Id = objCliente.Save(objInfo);

                // CveCtaContable was set to "" above, so this block always runs for a new client.
                if (string.IsNullOrEmpty(objInfo.CveCtaContable))
                {
                    string strCuentaContableDeudoresClientesMN = "";

                    CLS_Book_Document objDocs = new CLS_Book_Document(new CLS_Book().GetBook("eConfigGral"));
                    // The general settings live in document 1 of eConfigGral; without it the major
                    // account for clients is unknown and the whole step stops.
                    objDocs.SetNumDocto(1);
                    if (objDocs.dtEnc == null || objDocs.dtEnc.Rows.Count <= 0)
                        throw new Exception("No encontré el documento [1] en el book eConfigGral");


                    string strBook = "";
                    string strConcepto = "";
                    string strConcepto2 = "";
                    string strTemporal = "N";
                    string strCtaPrefijoCliente = "105.01";

                    string strCveCtaMayorClientes = objDocs.dtEnc.Rows[0]["CveCtaMayorClientes"].ToString().Trim();

                    if (string.IsNullOrEmpty(strCveCtaMayorClientes))
                        throw new Exception("CveCtaMayorClientes, vacía en Configuracion General CxC.");

                    strCuentaContableDeudoresClientesMN = strCveCtaMayorClientes;
                    strBook = "eClient";
                    strConcepto = "NombreComercial";
                    strConcepto2 = "RazonSocial";
                    // These values overwrite the defaults declared just above, so only
                    // strCtaPrefijoCliente "105.01" keeps its first value.
                    strTemporal = "C";

                    CLS_CuentaContableBAL objBAL = new CLS_CuentaContableBAL();
                    CLS_CuentaContableInfo objCtaInfo = objBAL.GetCuentaInfo(strCuentaContableDeudoresClientesMN);
                    if (objCtaInfo == null)
                        throw new Exception(String.Format("Clave de cuenta mayor {0} configurada no existe en catálogo de cuentas", strCuentaContableDeudoresClientesMN.Trim()));

                    // The full account list is loaded into the helper table before the automatic
                    // creation, which reads it.
                    objBAL.HelperDataTable = objBAL.GetCuentasContablesExt("CveCtaContable", "");

                    CLS_BookDataset objBookDs = new CLS_BookDataset(strBook, string.Format("num_doc>0 and num_doc = {0}", objInfo.Id));
                    string _newCta = objBAL.AltaCuenta_Automatica(ref objBookDs, objCtaInfo, objInfo.Id, strConcepto, strConcepto2, strTemporal, strCtaPrefijoCliente);

                    if (_newCta == null)
                    {
                        throw new Exception(String.Format("La Cuenta no pudo ser dada de alta; favor de dar de alta manual en el Catálogo de Cuentas."));
                    }
                    objInfo.CveCtaContable = _newCta;

                    // The second save stores the new account key on the client already created; if
                    // it fails, the client stays saved without an account.
                    objCliente.Save(objInfo);
                }
            }
            catch (Exception ex)
            {
                // Every failure, including the configuration checks, is only shown to the user,
                // and the caller is not told.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Book globales. Función de prueba: muestra que se llegó a la extensión.
        /// </summary>
        private static bool General_FuncionPrueba1()
        {
            MessageBox.Show("Función de prueba 1");
            return true;
        }

        /// <summary>
        /// Field globales. Función de prueba de un campo: muestra su nombre y el texto de su editor.
        /// </summary>
        private static bool General_FuncionPrueba2(dynamic sender)
        {
            try
            {
                MessageBox.Show(String.Format("Campo: {0}\nTexto: {1}", sender.Field.FieldName, sender.Editor.Text));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("General_FuncionPrueba2: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book eventos. Escribe las horas entre el inicio y el fin del evento. Parámetros: inicio;fin;duración.
        /// </summary>
        private static bool DuracionEvento(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                double? horas = Horas(Book, parametros[0], parametros[1]);
                if (horas == null)
                    return false;
                Escribe(Book, parametros[2], horas.Value.ToString("0.##"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("DuracionEvento: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book eventos. Renta del salón: su precio en el catálogo de productos por las horas. Parámetros: salón;horas;importe.
        /// </summary>
        private static bool RentaSalon(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string clave = Valor(Book, parametros[0]);
                CLS_ProductInfo salon = new CLS_ProductDAO().GetEntityObject(clave);
                if (salon == null)
                {
                    MessageBox.Show(String.Format("El salón {0} no está en el catálogo de productos.", clave));
                    return false;
                }
                Escribe(Book, parametros[2], (salon.Price * Numero(Book, parametros[1])).ToString("0.00"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("RentaSalon: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book eventos. Precio del evento: horas entre el inicio y el fin por el precio por hora. Parámetros: inicio;fin;precio por hora;importe.
        /// </summary>
        private static bool EventoDuracPrecio(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                double? horas = Horas(Book, parametros[0], parametros[1]);
                if (horas == null)
                    return false;
                Escribe(Book, parametros[3], ((decimal)horas.Value * Numero(Book, parametros[2])).ToString("0.00"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("EventoDuracPrecio: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book eventos Tecm. Precio del evento, como EventoDuracPrecio.
        /// </summary>
        private static bool TecmEventoDuracPrecio(dynamic Book, dynamic sender)
        {
            return EventoDuracPrecio(Book, sender);
        }

        /// <summary>
        /// Book eventos CamBanq. Precio del evento, como EventoDuracPrecio.
        /// </summary>
        private static bool CamBanqEventoDuracPrecio(dynamic Book, dynamic sender)
        {
            return EventoDuracPrecio(Book, sender);
        }

        /// <summary>
        /// Book eventos VillBanq. Precio del evento, como EventoDuracPrecio.
        /// </summary>
        private static bool VillBanqEventoDuracPrecio(dynamic Book, dynamic sender)
        {
            return EventoDuracPrecio(Book, sender);
        }

        /// <summary>
        /// Field globales. Convierte a mayúsculas el texto del editor del campo.
        /// </summary>
        private static bool ConvierteAMayusculas(dynamic sender)
        {
            try
            {
                sender.Editor.Text = sender.Editor.Text.ToUpper();
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("ConvierteAMayusculas: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book globales. Escribe en el último campo la suma de los demás. Parámetros: importes…;total.
        /// </summary>
        private static bool Totales(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                decimal total = 0;
                for (int indice = 0; indice < parametros.Length - 1; indice++)
                    total += Numero(Book, parametros[indice]);
                Escribe(Book, parametros[parametros.Length - 1], total.ToString("0.00"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Totales: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book ventas Aldevia. Detiene el documento marcado para no facturarse (1, S o true). Parámetros: marca.
        /// </summary>
        private static bool Aldevia_NoFacturar(dynamic Book, dynamic sender)
        {
            try
            {
                string marca = Valor(Book, Parametros(sender)[0]).ToUpper();
                if (marca == "1" || marca == "S" || marca == "TRUE")
                {
                    MessageBox.Show("El documento está marcado para no facturarse.");
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Aldevia_NoFacturar: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book ZenreVik. Revisa que los campos obligatorios tengan valor. Parámetros: campos obligatorios….
        /// </summary>
        private static bool ZenreVik(dynamic Book, dynamic sender)
        {
            try
            {
                foreach (string campo in Parametros(sender))
                {
                    if (Valor(Book, campo) == "")
                    {
                        MessageBox.Show(String.Format("El campo {0} es obligatorio.", campo));
                        return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("ZenreVik: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book facturas. Escribe el total como en la factura: en letras, PESOS y centavos NN/100 M.N. Parámetros: total;letras.
        /// </summary>
        private static bool TotalAPagarALetra(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                decimal total = Math.Round(Numero(Book, parametros[0]), 2, MidpointRounding.AwayFromZero);
                long pesos = (long)Math.Truncate(total);
                string letras = Un(Letras(pesos));
                string preposicion = "";
                if (letras.EndsWith("MILLON") || letras.EndsWith("MILLONES"))
                {
                    preposicion = "DE ";
                }
                string moneda = "PESOS";
                if (pesos == 1)
                {
                    moneda = "PESO";
                }
                Escribe(Book, parametros[1], String.Format("{0} {1}{2} {3:00}/100 M.N.", letras, preposicion, moneda, (total - pesos) * 100));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("TotalAPagarALetra: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book globales. Escribe en letras (mayúsculas) la parte entera del número. Parámetros: número;letras.
        /// </summary>
        private static bool NumeroALetra(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                Escribe(Book, parametros[1], Letras((long)Math.Truncate(Numero(Book, parametros[0]))));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("NumeroALetra: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book ventas NorvoVia. Copia Pais y Estado de la prefactura en los mismos campos. Parámetros: book de prefacturas;campo del folio.
        /// </summary>
        private static bool ObtenPaisEstadoDePrefactura(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow prefactura = Renglon(Book, parametros[0], parametros[1]);
                if (prefactura == null)
                    return false;
                Copia(Book, prefactura, "Pais", "Estado");
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("ObtenPaisEstadoDePrefactura: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book SINF. Escribe, separadas por comas, las claves de las cuentas contables bajo la cuenta. Parámetros: cuenta;destino.
        /// </summary>
        private static bool ObtenerCuentasReferenciadas(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string cuenta = Valor(Book, parametros[0]);
                string cuentas = "";
                if (cuenta != "")
                {
                    DataTable tablaCuentas = new CLS_CuentaContableBAL().GetCuentasContablesExt("CveCtaMayor", cuenta);
                    cuentas = Lista(tablaCuentas, "CveCtaContable");
                }
                Escribe(Book, parametros[1], cuentas);
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("ObtenerCuentasReferenciadas: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book proyectos. Escribe la descripción de la orden de proyecto. Parámetros: book de órdenes;campo del folio;descripción.
        /// </summary>
        private static bool GetProjectOrderDescription(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow orden = Renglon(Book, parametros[0], parametros[1]);
                if (orden == null)
                    return false;
                Escribe(Book, parametros[2], orden["Descripcion"].ToString().Trim());
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("GetProjectOrderDescription: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book cxc. Escribe los folios de las facturas vivas del cliente; avisa cuando no tiene. Parámetros: book de facturas;campo del cliente;destino.
        /// </summary>
        private static bool cxcObtenerFacturasDelCliente(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string cliente = Valor(Book, parametros[1]);
                DataTable facturas = new BackEndGeneric(FwGlobals.g_objAppManager).GetCatalogData(parametros[0], parametros[1] + " = @Cliente", new SqlParameter("@Cliente", cliente));
                if (facturas.Rows.Count == 0)
                    MessageBox.Show(String.Format("El cliente {0} no tiene facturas.", cliente));
                Escribe(Book, parametros[2], Lista(facturas, "NUM_DOC"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("cxcObtenerFacturasDelCliente: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book matrículas MINETRA. Con el campo vacío, escribe la matrícula siguiente a la última asignada en el book. Parámetros: book;campo.
        /// </summary>
        private static bool MinetraMatricula(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                if (Valor(Book, parametros[1]) != "")
                    return true;
                object ultima = SQLFunctions.GetLastAssignedKey(Functions.GetHeaderTableName(parametros[0], Mod_Global.gConfig.SystemConnectionString), parametros[1], "num_doc > 0", Mod_Global.gConfig.SystemConnectionString);
                if (ultima == null)
                {
                    MessageBox.Show(String.Format("No pude leer la última matrícula del book {0}.", parametros[0]));
                    return false;
                }
                long matriculaSiguiente = 1;
                if (ultima != DBNull.Value)
                {
                    matriculaSiguiente = Convert.ToInt64(ultima) + 1;
                }
                Escribe(Book, parametros[1], matriculaSiguiente.ToString());
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("MinetraMatricula: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book inventarios, entrada por traspaso. El traspaso que nombra debe existir y estar vivo. Parámetros: book de traspasos;campo del folio.
        /// </summary>
        private static bool Inventarios_ValidaEntradaTraspaso(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                return Renglon(Book, parametros[0], parametros[1]) != null;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Inventarios_ValidaEntradaTraspaso: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book SINF. Escribe la categoría de la cuenta contable. Parámetros: cuenta;categoría.
        /// </summary>
        private static bool SINF_CategoriaCuenta(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string cuenta = Valor(Book, parametros[0]);
                CLS_CuentaContableInfo info = new CLS_CuentaContableBAL().GetCuentaInfo(cuenta);
                if (info == null)
                {
                    MessageBox.Show(String.Format("La cuenta {0} no existe en el catálogo de cuentas.", cuenta));
                    return false;
                }
                Escribe(Book, parametros[1], info.Categoria);
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("SINF_CategoriaCuenta: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book SINF. Escribe la segunda clave de búsqueda: los valores de los campos, sin espacios a los lados y en mayúsculas, unidos. Parámetros: campos…;clave.
        /// </summary>
        private static bool SINF_CveBusqueda2(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string clave = "";
                for (int indice = 0; indice < parametros.Length - 1; indice++)
                    clave += Valor(Book, parametros[indice]).ToUpper();
                Escribe(Book, parametros[parametros.Length - 1], clave);
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("SINF_CveBusqueda2: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book SINF facturas. Muestra los pagos aplicados a la factura (fecha, importe) y su suma. Parámetros: book de pagos;campo del folio de la factura.
        /// </summary>
        private static bool SINF_MuestraPagosAfacturas(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string folio = Valor(Book, parametros[1]);
                string texto = String.Format("Pagos aplicados a la factura {0}:", folio);
                decimal suma = 0;
                DataTable pagos = new BackEndGeneric(FwGlobals.g_objAppManager).GetCatalogData(parametros[0], parametros[1] + " = @Folio", new SqlParameter("@Folio", folio));
                foreach (DataRow pago in pagos.Rows)
                {
                    texto += String.Format("\n{0:d}   {1:N2}", pago["Fecha"], pago["Importe"]);
                    suma += Convert.ToDecimal(pago["Importe"]);
                }
                MessageBox.Show(texto + String.Format("\nTotal: {0:N2}", suma));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("SINF_MuestraPagosAfacturas: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica. Escribe el precio del producto en la lista 1-4. Parámetros: producto;lista;precio.
        /// </summary>
        private static bool Clinica_ListaDePrecio(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                return PrecioDeLista(Book, Valor(Book, parametros[0]), Valor(Book, parametros[1]), parametros[2]);
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_ListaDePrecio: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica. Escribe el precio del producto en la lista de precios de la póliza del paciente. Parámetros: book de pólizas;campo de la póliza;producto;precio.
        /// </summary>
        private static bool Clinica_ListaDePrecio_Polizas(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow poliza = Renglon(Book, parametros[0], parametros[1]);
                if (poliza == null)
                    return false;
                return PrecioDeLista(Book, Valor(Book, parametros[2]), poliza["ListaDePrecio"].ToString(), parametros[3]);
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_ListaDePrecio_Polizas: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica. El dependiente debe estar registrado bajo el titular en el book de beneficiarios. Parámetros: book de beneficiarios;campo del titular;campo del dependiente.
        /// </summary>
        private static bool Clinica_DependienteBeneficiario(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string titular = Valor(Book, parametros[1]);
                string dependiente = Valor(Book, parametros[2]);
                DataTable beneficiarios = new BackEndGeneric(FwGlobals.g_objAppManager).GetCatalogData(parametros[0], parametros[1] + " = @Titular and " + parametros[2] + " = @Dependiente", new SqlParameter("@Titular", titular), new SqlParameter("@Dependiente", dependiente));
                if (beneficiarios.Rows.Count == 0)
                {
                    MessageBox.Show(String.Format("{0} no está registrado como dependiente de {1}.", dependiente, titular));
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_DependienteBeneficiario: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica. Escribe la edad en años cumplidos a hoy. Parámetros: fecha de nacimiento;edad.
        /// </summary>
        private static bool Clinica_CalcularEdad(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DateTime nacimiento = DateTime.Parse(Valor(Book, parametros[0]));
                int edad = DateTime.Today.Year - nacimiento.Year;
                if (nacimiento.Date > DateTime.Today.AddYears(-edad))
                    edad--;
                Escribe(Book, parametros[1], edad.ToString());
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_CalcularEdad: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica SINF. Escribe el atributo NumAutorizacion del XML. Parámetros: ruta del XML;autorización.
        /// </summary>
        private static bool Clinica_SINF_ExtraerNumAutorizacionXML(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string archivo = Valor(Book, parametros[0]);
                XAttribute autorizacion = null;
                if (File.Exists(archivo))
                {
                    XDocument documentoXML = XDocument.Load(archivo);
                    autorizacion = documentoXML.Descendants().Attributes("NumAutorizacion").FirstOrDefault();
                }
                if (autorizacion == null)
                {
                    MessageBox.Show(String.Format("El archivo {0} no existe o no tiene el atributo NumAutorizacion.", archivo));
                    return false;
                }
                Escribe(Book, parametros[1], autorizacion.Value);
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_SINF_ExtraerNumAutorizacionXML: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica pólizas de pacientes. Copia la lista de precios de la póliza en el campo del encabezado. Parámetros: book de pólizas;campo de la póliza;campo de la lista.
        /// </summary>
        private static bool Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow poliza = Renglon(Book, parametros[0], parametros[1]);
                if (poliza == null)
                    return false;
                Escribe(Book, parametros[2], poliza["ListaDePrecio"].ToString());
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_PolizasPacientes_CampoEncabezado_ListaDePrecio: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica. Abre el registro de la póliza (el elemento del book de pólizas con su NUM_DOC). Parámetros: book de pólizas;campo de la póliza.
        /// </summary>
        private static bool Clinica_AccesoDirectoPoliza(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow poliza = Renglon(Book, parametros[0], parametros[1]);
                if (poliza == null)
                    return false;
                new CLS_eBookElement().ExecuteBook(new CLS_Book().GetId(parametros[0]), new Hashtable { { "NUM_DOC", poliza["NUM_DOC"] } });
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_AccesoDirectoPoliza: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book clínica cxc retenciones. Copia RFC, Total, UUID y Fecha de la factura en los mismos campos. Parámetros: book de facturas;campo del folio.
        /// </summary>
        private static bool Clinica_cxcRetencion_DatosFactura(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                DataRow factura = Renglon(Book, parametros[0], parametros[1]);
                if (factura == null)
                    return false;
                Copia(Book, factura, "RFC", "Total", "UUID", "Fecha");
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Clinica_cxcRetencion_DatosFactura: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book ventas Ecuador. Revisa el número de la factura manual: establecimiento y punto de emisión de 3 dígitos, secuencial de hasta 9 (se escribe con 9). Parámetros: establecimiento;punto de emisión;secuencial.
        /// </summary>
        private static bool Ecuador_DatosFacturaManual(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string secuencial = Valor(Book, parametros[2]);
                if (!Regex.IsMatch(Valor(Book, parametros[0]), "^[0-9]{3}$") || !Regex.IsMatch(Valor(Book, parametros[1]), "^[0-9]{3}$") || !Regex.IsMatch(secuencial, "^[0-9]{1,9}$"))
                {
                    MessageBox.Show("El número de la factura manual no es válido: establecimiento y punto de emisión de 3 dígitos, secuencial de hasta 9 dígitos.");
                    return false;
                }
                Escribe(Book, parametros[2], secuencial.PadLeft(9, '0'));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Ecuador_DatosFacturaManual: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book GSM contratos. Habilita los campos del tipo de renta del contrato (FIJA o VARIABLE) y deshabilita los otros. Parámetros: tipo;campos de renta fija…;|;campos de renta variable….
        /// </summary>
        private static bool GSM_Contratos_TipoDeRenta(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                string tipo = Valor(Book, parametros[0]).ToUpper();
                string renta = "FIJA";
                for (int indice = 1; indice < parametros.Length; indice++)
                {
                    if (parametros[indice] == "|")
                    {
                        renta = "VARIABLE";
                        continue;
                    }
                    string Campo = parametros[indice];
                    bool Habilitar = tipo == renta;
                    Book.objDocumentUI.EnableField(ref Campo, ref Habilitar);
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("GSM_Contratos_TipoDeRenta: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book GSM contratos de rentas. Escribe el importe: capital × tasa anual / 100 × días / 360, a centavos. Parámetros: capital;tasa anual;días;importe.
        /// </summary>
        private static bool GSM_ContratosRentas_CalculaImporte(dynamic Book, dynamic sender)
        {
            try
            {
                string[] parametros = Parametros(sender);
                Escribe(Book, parametros[3], (Numero(Book, parametros[0]) * Numero(Book, parametros[1]) / 100 * Numero(Book, parametros[2]) / 360).ToString("0.00"));
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("GSM_ContratosRentas_CalculaImporte: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Book SINF. Pone el cursor en el campo de la cuenta contable (el del parámetro; CveCtaContable cuando no hay).
        /// </summary>
        private static bool ApuntarFocoCveContable(dynamic Book, dynamic sender)
        {
            try
            {
                string campo = sender.Field.FunctionInParameters;
                if (String.IsNullOrWhiteSpace(campo))
                {
                    campo = "CveCtaContable";
                }
                else
                {
                    campo = campo.Trim();
                }
                Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.RawFieldsHeader[campo].Focus();
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("ApuntarFocoCveContable: {0}", ex.Message));
                return false;
            }
        }

        /// <summary>
        /// Los nombres de campo de FunctionInParameters, separados por ';'.
        /// </summary>
        private static string[] Parametros(dynamic sender)
        {
            return ((string)sender.Field.FunctionInParameters).Split(';').Select(parametro => parametro.Trim()).ToArray();
        }

        /// <summary>
        /// El valor del campo del encabezado, sin espacios a los lados.
        /// </summary>
        private static string Valor(dynamic Book, string campo)
        {
            return Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.GetFieldValue(campo).ToString().Trim();
        }

        /// <summary>
        /// El valor numérico del campo; 0 cuando está vacío.
        /// </summary>
        private static decimal Numero(dynamic Book, string campo)
        {
            string valor = Valor(Book, campo);
            if (valor == "")
            {
                return 0;
            }
            return decimal.Parse(valor);
        }

        /// <summary>
        /// Escribe el valor en el campo del encabezado.
        /// </summary>
        private static void Escribe(dynamic Book, string campo, string valor)
        {
            Book.BookHeaderXtraUserControlPrincipal.objDocumentUI.WriteinHeaderField(campo, ref valor);
        }

        /// <summary>
        /// Copia las columnas del renglón en los campos del encabezado del mismo nombre.
        /// </summary>
        private static void Copia(dynamic Book, DataRow renglon, params string[] campos)
        {
            foreach (string campo in campos)
                Escribe(Book, campo, renglon[campo].ToString().Trim());
        }

        /// <summary>
        /// Los valores de la columna, separados por comas.
        /// </summary>
        private static string Lista(DataTable tabla, string columna)
        {
            return String.Join(",", tabla.Rows.Cast<DataRow>().Select(renglon => renglon[columna].ToString().Trim()));
        }

        /// <summary>
        /// El documento vivo del book cuyo NUM_DOC es el folio del campo; null, con un aviso, cuando no existe.
        /// </summary>
        private static DataRow Renglon(dynamic Book, string libro, string campoFolio)
        {
            string valor = Valor(Book, campoFolio);
            int folio;
            DataRow renglon = null;
            if (int.TryParse(valor, out folio))
            {
                DataTable documentos = new BackEndGeneric(FwGlobals.g_objAppManager).GetCatalogData(libro, "NUM_DOC = @Folio", new SqlParameter("@Folio", folio));
                renglon = documentos.Rows.Cast<DataRow>().FirstOrDefault();
            }
            if (renglon == null)
                MessageBox.Show(String.Format("No existe el documento {0} en el book {1}.", valor, libro));
            return renglon;
        }

        /// <summary>
        /// Horas entre las fechas de los campos de inicio y fin; null, con un aviso, cuando falta una o el fin es anterior al inicio.
        /// </summary>
        private static double? Horas(dynamic Book, string inicio, string fin)
        {
            string valorInicio = Valor(Book, inicio);
            string valorFin = Valor(Book, fin);
            DateTime desde;
            DateTime hasta;
            if (!DateTime.TryParse(valorInicio, out desde) || !DateTime.TryParse(valorFin, out hasta))
            {
                MessageBox.Show("Falta la fecha de inicio o la de fin del evento.");
                return null;
            }
            if (hasta < desde)
            {
                MessageBox.Show("La fecha de fin del evento es anterior a la de inicio.");
                return null;
            }
            return (hasta - desde).TotalHours;
        }

        /// <summary>
        /// Escribe en el campo el precio del producto en la lista 1-4 (ValorUnitario, PrecioDeVenta2..4); false, con un aviso, cuando no existen.
        /// </summary>
        private static bool PrecioDeLista(dynamic Book, string clave, string lista, string campoPrecio)
        {
            CLS_ProductInfo producto = new CLS_ProductDAO().GetEntityObject(clave);
            int numeroLista;
            if (producto == null || !int.TryParse(lista, out numeroLista) || numeroLista < 1 || numeroLista > 4)
            {
                MessageBox.Show(String.Format("El producto {0} no está en el catálogo o la lista de precios {1} no existe (1 a 4).", clave, lista));
                return false;
            }
            decimal precio = 0;
            switch (numeroLista)
            {
                case 1:
                    precio = producto.Price;
                    break;
                case 2:
                    precio = producto.Price2;
                    break;
                case 3:
                    precio = producto.Price3;
                    break;
                case 4:
                    precio = producto.Price4;
                    break;
            }
            Escribe(Book, campoPrecio, precio.ToString("0.00"));
            return true;
        }

        private static readonly string[] Unidades = "CERO,UNO,DOS,TRES,CUATRO,CINCO,SEIS,SIETE,OCHO,NUEVE,DIEZ,ONCE,DOCE,TRECE,CATORCE,QUINCE,DIECISEIS,DIECISIETE,DIECIOCHO,DIECINUEVE,VEINTE,VEINTIUNO,VEINTIDOS,VEINTITRES,VEINTICUATRO,VEINTICINCO,VEINTISEIS,VEINTISIETE,VEINTIOCHO,VEINTINUEVE".Split(',');
        private static readonly string[] Decenas = ",,,TREINTA,CUARENTA,CINCUENTA,SESENTA,SETENTA,OCHENTA,NOVENTA".Split(',');
        private static readonly string[] Centenas = ",CIENTO,DOSCIENTOS,TRESCIENTOS,CUATROCIENTOS,QUINIENTOS,SEISCIENTOS,SETECIENTOS,OCHOCIENTOS,NOVECIENTOS".Split(',');

        /// <summary>
        /// El número en letras, en mayúsculas (1521: MIL QUINIENTOS VEINTIUNO).
        /// </summary>
        private static string Letras(long numero)
        {
            string letras = "";
            if (numero >= 1000000)
            {
                if (numero < 2000000)
                {
                    letras = "UN MILLON";
                }
                else
                {
                    letras = Un(Letras(numero / 1000000)) + " MILLONES";
                }
                return letras + Resto(numero % 1000000);
            }
            if (numero >= 1000)
            {
                if (numero < 2000)
                {
                    letras = "MIL";
                }
                else
                {
                    letras = Un(Letras(numero / 1000)) + " MIL";
                }
                return letras + Resto(numero % 1000);
            }
            if (numero >= 100)
            {
                if (numero == 100)
                {
                    return "CIEN";
                }
                return Centenas[numero / 100] + Resto(numero % 100);
            }
            if (numero >= 30)
            {
                letras = Decenas[numero / 10];
                if (numero % 10 > 0)
                {
                    letras = letras + " Y " + Unidades[numero % 10];
                }
                return letras;
            }
            return Unidades[numero];
        }

        /// <summary>
        /// Lo que sigue a los millones, los miles o las centenas: un espacio y el resto en letras; nada cuando es 0.
        /// </summary>
        private static string Resto(long numero)
        {
            if (numero > 0)
            {
                return " " + Letras(numero);
            }
            return "";
        }

        /// <summary>
        /// UNO se acorta a UN delante de MIL, MILLONES y PESOS.
        /// </summary>
        private static string Un(string letras)
        {
            if (letras.EndsWith("UNO"))
            {
                return letras.Substring(0, letras.Length - 1);
            }
            return letras;
        }
    }
}
